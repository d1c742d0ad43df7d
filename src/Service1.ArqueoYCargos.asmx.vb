#Region "Imports"
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services
Imports System.Web
Imports System.Data.SqlClient
Imports System.Math
Imports System.Threading.Thread
Imports System.Security.Cryptography
Imports System.Web.Configuration
Imports System.Web.Mail
Imports Newtonsoft.Json
Imports System.Security.AccessControl
Imports System.Data.Linq
Imports System.Security.Permissions
Imports WSPOS.Informe

#End Region

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Reporte de Ventas"
    ''' <summary>
    ''' Runs sp_NORVALOR_SUB_REPORTE1_IOD for the given date range and returns every result set it
    ''' produces in one DataSet. The tables keep the adapter's default names (Table, Table1, ...)
    ''' because none are renamed here. No Try block surrounds the call, so a database error reaches
    ''' the client as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla del Sub reporte IOD, Recibe como Parametro Fecha desde - hasta")> _
    Public Function GetListadoSubReporte1IOD(ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_SUB_REPORTE1_IOD"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        adp.SelectCommand = cmd
        ' Fill opens the connection itself when it is closed and closes it again afterwards, so no
        ' explicit Open is needed. The Close and Dispose calls below only release the connection
        ' object.
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Reads payments grouped by payment method for one cash register and one branch over a date
    ''' range. The caller receives two tables named by this method, the header and the
    ''' payment-method breakdown.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha" & _
                              " por sucursales")> _
    Public Function ConsultarPagosFormaPagoSucursal(ByVal CodCaja As String, ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime, ByVal Idsucursal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        ' Uses the branch connection string from Globales, not the back-office one that every
        ' other method in this class uses.
        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PA_LISTADO_COBRO_FORMA_PAGO_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        cmd.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = Idsucursal

        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' Naming the tables lets clients read them as ds.Tables("Encabezado") and
        ' ds.Tables("FormaPago"). The procedure must return at least two result sets; with fewer,
        ' the index lookup throws and the call fails as a SOAP fault.
        ds.Tables(0).TableName = "Encabezado"
        ds.Tables(1).TableName = "FormaPago"
        Return ds
    End Function

    ''' <summary>
    ''' Thin wrapper that exposes Informe.ConsultaVenta.ConsultarVentasGeneralesSucursal as a web
    ''' method. It passes the date range, register code and branch id through unchanged and returns
    ''' that method's DataSet as it is.
    ''' </summary>
    <WebMethod(Description:="Consultar listado de ventas generales")> _
    Public Function ConsultarVentasGeneralesSucursales(ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime, ByVal CodigoCaja As String,
                                          ByVal IDSucursal As String) As DataSet
        Return Informe.ConsultaVenta.ConsultarVentasGeneralesSucursal(FechaDesde, FechaHasta, CodigoCaja, IDSucursal)
    End Function

    ''' <summary>
    ''' Returns per-customer invoice data from NORVALOR_FACTURAS_POR_CLIENTE_LINE1. All five inputs
    ''' are sent as parameters without any checks, and the result sets keep their default table
    ''' names.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte con el Top de ventas, Recibe como Parametro Fecha desde - hasta - rango")> _
    Public Function GetListadoReporteVentasPorClienteLine1(ByVal NumFactura As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_FACTURAS_POR_CLIENTE_LINE1"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura


        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


#End Region

#Region "Ajuste POS&Caja"

    ''' <summary>
    ''' Asks NORVALOR_ARQUEOCAJA_VerifyAddUser about one register opening. The Boolean values are
    ''' converted to the String return type, so the caller gets "False" when the first result set
    ''' has at least one row. It gets "True" when that set is empty or no set is returned. On any
    ''' exception it gets the exception message, which callers must tell apart from those two words.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")> _
    Public Function ArqueoCaja_VerifyAddUser(ByVal CodApertura As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet
        Try
            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            'Set SqlConnection/SqlCommand
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_ARQUEOCAJA_VerifyAddUser"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.CommandType = CommandType.StoredProcedure
            'Carga DataAdapter con el SqlCommand
            adp.SelectCommand = cmd
            'DataAdapter va traer el dataset
            adp.Fill(ds)
            ' A procedure that returns no result set leaves ds.Tables empty, and one that returns
            ' an empty set leaves a table with zero rows. Both cases give "True".
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the salesperson assigned to a register opening. ExecuteNonQuery reports
    ''' the affected rows. A count above zero gives "SUCCESSFULL". Zero, or the -1 that SQL Server
    ''' reports when row counting is turned off inside the procedure, gives "UNSUCCESSFULL". An
    ''' exception gives its message.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una usuario en la apertura de caja")> _
    Public Function CreateUpdateAperturaCajaUser(ByVal CodApertura As String, ByVal CodigoVendedorPOS As String, ByVal NombreVendedorPOS As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim Result As Integer
        Try
            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            'Set SqlConnection/SqlCommand
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateAperturaCajaUser"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            cmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar).Value = NombreVendedorPOS
            ' Execute the command
            cmd.Connection.Open()
            Result = cmd.ExecuteNonQuery()
            ' Check Result 
            If Result > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Finally runs after the Return in either the Try or the Catch, so the connection is
            ' closed and disposed on every path.
            cnn.Close()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes a register opening together with its salesperson through
    ''' NORVALOR_APERTURACAJA_Delete. The row count is not checked, so any run without an exception
    ''' returns "SUCCESSFULL", even when no row matched.
    ''' </summary>
    <WebMethod(Description:="Elimina la caja y su vendedor")> _
    Public Function AperturaCaja_Delete(ByVal CodApertura As String, ByVal CodigoVendedorPOS As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim Result As Integer
        Try
            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            'Set SqlConnection/SqlCommand
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_APERTURACAJA_Delete"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            ' Execute the command
            cmd.Connection.Open()
            Result = cmd.ExecuteNonQuery()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Removes one salesperson from a register opening through NORVALOR_ARQUEOCAJA_DeleteUser. It
    ''' follows the same result rule as AperturaCaja_Delete: "SUCCESSFULL" for any call that
    ''' completes, otherwise the exception message.
    ''' </summary>
    <WebMethod(Description:="Elimina vendedor de la caja")> _
    Public Function ArqueoCaja_DeleteUser(ByVal CodApertura As String, ByVal CodigoVendedorPOS As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim Result As Integer
        Try
            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            'Set SqlConnection/SqlCommand
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_ARQUEOCAJA_DeleteUser"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            ' Execute the command
            cmd.Connection.Open()
            Result = cmd.ExecuteNonQuery()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the invoiced totals for one salesperson within a register opening, selected by the
    ''' Orden value passed in. A VB Function with no access modifier is Public, so this one is
    ''' exposed like the others. Fill opens and closes the connection, and errors propagate to the
    ''' client.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo por vendedor")> _
    Function GetTotalFacturadoPorCaja(ByVal CodApertura As String, ByVal CodigoVendedorPOS As String, ByVal Orden As Integer) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_Get_TotalfacturasporCaja"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        cmd.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)

        Return ds
    End Function

    ''' <summary>
    ''' Returns status and totals for the registers for one day. The parameter is SqlDbType.Date, so
    ''' only the date part of Fecha is sent. For example, 10:30 on a day and midnight of that same
    ''' day produce the same query.
    ''' </summary>
    <WebMethod(Description:="Obtiene el estatus y totales por caja")> _
    Function GetCajas_TotalesyEstatus(ByVal Fecha As Date) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_Cajas_TotalesyEstatus"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = Fecha
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)

        Return ds
    End Function

    ''' <summary>
    ''' Returns the amounts for counting one register opening as three tables named Montos, Egresos
    ''' and NCreditos. The renaming assumes the procedure returns at least three result sets in that
    ''' order. With fewer, an index error reaches the client uncaught.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo por caja")> _
    Function GetArqueoCaja_Montosporcaja(ByVal CodApertura As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_MontosTotales"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)

        ds.Tables(0).TableName = "Montos"
        ds.Tables(1).TableName = "Egresos"
        ds.Tables(2).TableName = "NCreditos"

        Return ds
    End Function
    'MÉTODO PARA REGISTRAR LOS EGRESOS POR ARQUEO
    <WebMethod(Description:="Se realiza arqueo de caja")> _
    Function CreateUpdateArqueoCaja_Egresos(ByVal CodApertura As String, ByVal CodCaja As String,
                                            ByVal CodigoVendedorPOS As String, ByVal Orden As Integer,
                                            ByVal CodEgreso As Integer, ByVal CodTipoEgreso As String,
                                            ByVal TipoEgreso As String, ByVal Monto As Decimal, ByVal Id_Usuario As String,
                                            ByVal NombreUsuario As String, ByVal Comentario As String) As String
        ' Passes all eleven arguments straight through as parameters of
        ' NORVALOR_INSERTAR_ARQUEOCAJA_EGRESOS. The affected-row count is not inspected, so any
        ' run without an exception returns "SUCCESSFULL".
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_INSERTAR_ARQUEOCAJA_EGRESOS"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            cmd.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
            cmd.Parameters.Add("@CodEgreso", SqlDbType.Int).Value = CodEgreso
            cmd.Parameters.Add("@CodTipoEgreso", SqlDbType.NVarChar).Value = CodTipoEgreso
            cmd.Parameters.Add("@TipoEgreso", SqlDbType.NVarChar).Value = TipoEgreso
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto
            cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
            cmd.Parameters.Add("@NombreUsuario", SqlDbType.NVarChar).Value = NombreUsuario
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Comentario

            cmd.Connection.Open()
            cmd.ExecuteNonQuery()

            ' The connection is also closed and disposed in Finally. Closing or disposing a
            ' SqlConnection that is already closed raises no error, so the second release is
            ' harmless.
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Reads the stored amounts of a salesperson count that has already been made. It is keyed by
    ''' opening, salesperson and Orden, the same three values GetTotalFacturadoPorCaja takes, and
    ''' the result sets keep their default table names.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo por vendedor ya arqueado")> _
    Function GetArqueoCaja_MontosSelectrow(ByVal CodApertura As String, ByVal CodigoVendedorPOS As String, ByVal Orden As Integer) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GetArqueodecaja_MontosSelectrow"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        cmd.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)

        Return ds
    End Function

    ''' <summary>
    ''' Lists the invoices of one register that NORVALOR_FACTURAHDR_en_Retencion_SelectAll returns,
    ''' with no paging and no renaming. UpdateFacturaComprobante below writes to invoices of a
    ''' register through a procedure that is also named for retention.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP B1")> _
    Public Function GetfacturasRet(ByVal Caja As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_FACTURAHDR_en_Retencion_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja

        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Stores a comprobante value on one invoice of a register through
    ''' NORVALOR_UpdateFacturaRetencion. It returns "SUCCESSFULL" only when at least one affected
    ''' row is reported. A count of zero or -1 gives "UNSUCCESSFULL", and an exception gives its
    ''' message.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateFacturaComprobante(ByVal NumFactura As String, ByVal Comprobante As String, ByVal Caja As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim Result As Integer
        Try
            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UpdateFacturaRetencion"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@Comprobante", SqlDbType.NVarChar).Value = Comprobante
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja

            ' Execute the command
            cmd.Connection.Open()
            Result = cmd.ExecuteNonQuery()

            ' Check Result 
            If Result > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function
#End Region

#Region "CreateUpdate Modulo Servicios"

    ''' <summary>
    ''' Lists service movements between two dates. Both parameters are SqlDbType.Date, so times are
    ''' dropped: a FechaFin of 23:59 on a day is sent as just that day's date.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el listado de servicios en el rango de fecha especificado")> _
    Public Function GetListadoMovimientosServicios(ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GetListadoMovimientosServicios"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin

        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

#End Region

#Region "Agrupación Artículos"
    ''' <summary>
    ''' Parameterless read of NORVALOR_GRUPO_ARTICULO_SelectAllBusqueda. The whole result is
    ''' returned in one DataSet with default table names.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
   Public Function GetGrupoArticuloTodosBusqueda() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GRUPO_ARTICULO_SelectAllBusqueda"
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Parameterless read of sp_NORVALOR_CARGOS_SelectAll. Like the other readers here, it catches
    ''' no errors, so failures reach the client as SOAP faults.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Id_Cargo ,Cargo de la Tabla Maestra Cargos")> _
    Public Function GetCargosAll() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_CARGOS_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Parameterless read of NORVALOR_GRUPO_ARTICULO_CARGO_SelectAllBusqueda, built and released
    ''' the same way as the other readers in this region.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el grupo de articulos base para calculo de comisiones")> _
   Public Function GetGrupoArticuloCargosTodosBusqueda() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim adp As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GRUPO_ARTICULO_CARGO_SelectAllBusqueda"
        cmd.CommandType = CommandType.StoredProcedure

        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Replaces the whole group list of one cargo inside a single transaction. It first deletes
    ''' every NORVALOR_GRUPOARTICULO_CARGOS row for Id_Cargo. It then calls the insert-or-update
    ''' procedure once per row of the DatosServicio table, and commits only after every row
    ''' succeeds. ActivarComision and PorcComision are sent unchanged with every group row.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro de grupo de articulos por cargos")> _
    Public Function CreateUpdateGrupoCargos(ByVal Id_Cargo As String, ByVal Cargo As String, ByVal DatosServicio As DataSet,
                                            ByVal ActivarComision As Boolean, ByVal PorcComision As Decimal) As String
        Dim Result As Integer
        Try
            Dim cnn As New SqlConnection
            Dim cmd As New SqlCommand
            Dim tran As SqlTransaction = Nothing

            'DB conn
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            'Set SqlConnection/SqlCommand


            Try

                cmd.Connection = cnn
                cmd.Connection.Open()
                ' The transaction is attached to cmd here and stays on it through the loop below.
                ' As a result, the delete and all the inserts commit or roll back together.
                tran = cnn.BeginTransaction()
                cmd.Transaction = tran
                cmd.CommandText = "DELETE NORVALOR_GRUPOARTICULO_CARGOS WHERE Id_Cargo = @Id_Cargo"
                cmd.CommandType = System.Data.CommandType.Text
                ' A Nothing Id_Cargo becomes an empty string for the delete only. The insert loop
                ' passes Id_Cargo exactly as received.
                cmd.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = If(Id_Cargo, String.Empty)

                Result = cmd.ExecuteNonQuery()

            Catch ex As Exception
                ' Disposing the connection while the transaction is still open rolls it back, so a
                ' failed delete leaves the old rows in place.
                cmd.Connection.Dispose()
                Return ex.Message
            End Try

            ' Assigns the same connection object again, so cmd.Transaction still matches it and
            ' the loop runs inside the open transaction.
            cmd.Connection = cnn
            Try
                ' The input DataSet must contain a table named exactly "DatosServicio" with
                ' CodigoGrupo and NombreGrupo columns. If that table is missing, Tables returns
                ' Nothing, and the resulting exception is caught below, which rolls back the
                ' delete. With zero rows the loop does not run, and the commit keeps only the
                ' delete.
                For i = 0 To DatosServicio.Tables("DatosServicio").Rows.Count - 1

                    ' Clearing removes the delete's @Id_Cargo and the previous row's values, so
                    ' the parameters do not pile up from one iteration to the next.
                    cmd.Parameters.Clear()
                    cmd.CommandText = "sp_NORVALOR_GRUPO_CARGOS_InsertOrUpdateCargos"
                    cmd.CommandType = CommandType.StoredProcedure

                    cmd.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
                    cmd.Parameters.Add("@Cargo", SqlDbType.NVarChar).Value = Cargo
                    cmd.Parameters.Add("@CodigoGrupo", SqlDbType.NVarChar).Value = DatosServicio.Tables("DatosServicio").Rows(i).Item("CodigoGrupo")
                    cmd.Parameters.Add("@NombreGrupo", SqlDbType.NVarChar).Value = DatosServicio.Tables("DatosServicio").Rows(i).Item("NombreGrupo")


                    cmd.Parameters.Add("@ActivarComision", SqlDbType.Bit).Value = ActivarComision
                    cmd.Parameters.Add("@PorcComision", SqlDbType.Decimal).Value = PorcComision

                    ' Result keeps only the count from the last call. For three rows that each
                    ' report 1, it ends as 1. With no rows it still holds the delete's count, so
                    ' deleting 2 old rows and adding none still reports "SUCCESSFULL".
                    Result = cmd.ExecuteNonQuery()

                Next
                tran.Commit()

            Catch ex As Exception
                ' Reached when any row fails. Disposing the connection before Commit discards the
                ' delete and every insert done so far, so the cargo's earlier groups remain
                ' unchanged.
                cmd.Connection.Dispose()
                Return ex.Message
            End Try

            ' Check Result 
            If Result > 0 Then
                ' This point is reached only after Commit. A final count of zero or -1 therefore
                ' reports "UNSUCCESSFULL" even though the changes are already saved.
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Catches failures outside the two inner blocks, such as an error raised while closing
            ' or disposing the connection, and returns the exception message.
            Return ex.Message
        End Try

    End Function

#End Region

End Class
