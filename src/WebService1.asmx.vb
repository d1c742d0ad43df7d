' Exposes SOAP web methods on the partial class Service1 that read and write data in SQL Server
' and return either a DataSet or a status string. Stored procedures are run on
' NORVALOR_BACKOFICE_ConnectionString, and plain SELECT statements against the tables OACT, ODRF
' and OINV are run on KLKPOS_ConnectionStringSAP. Write methods return "SUCCESSFULL",
' "UNSUCCESSFULL" or an exception's message. Each call creates and releases its own connection, so
' no state is shared between calls apart from those two connection strings. GetFechasFacturas and
' GetFechasNC each read a set of rows and pass them straight to LlnearFechasFacturas or
' LlnearFechaNC, which write the rows back one at a time.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Net.Mail
Imports System.Web
Imports System.Net.Mime
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OracleClient
Imports System.Data.OleDb


Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Runs sp_NORVALOR_GetDatosCobroIGTF with the four arguments as NVarChar parameters. It
    ''' returns every result set the procedure produces, each one loaded by Fill as its own
    ''' DataTable (Table, Table1, and so on).
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetDatosCobrosIGTF(ByVal NroCobro As String, ByVal CodApertura As String, ByVal CodCaja As String, ByVal NFactura As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Any exception, whether from connecting or from the procedure, goes to the empty Catch,
        ' so the method ends without reaching a Return and the caller receives Nothing instead of
        ' a SOAP fault.
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "sp_NORVALOR_GetDatosCobroIGTF"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NroCobro
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@NFactura", SqlDbType.NVarChar).Value = NFactura
            da.SelectCommand = cmd
            ' Fill opens the connection itself because it is closed, and closes it again when it
            ' finishes, so no explicit Open is needed. The Close and Dispose that follow only
            ' release the connection.
            da.Fill(ds)
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return ds

        Catch ex As Exception


        End Try

    End Function

    ''' <summary>
    ''' Runs sp_NORVALOR_ComparativoIGTF with a note's number, register and date plus an invoice's
    ''' number, register and date, and returns its result sets. As in GetDatosCobrosIGTF, any
    ''' failure ends in the empty Catch and yields Nothing.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetComparativoIGTF(ByVal NumNota As String, ByVal CodCaja As String, ByVal FechaNota As Date, ByVal NFactura As String, ByVal CodCaja1 As String, ByVal FechaFactura As Date) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "sp_NORVALOR_ComparativoIGTF"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            ' Both dates are sent as SqlDbType.Date, so their time of day is dropped; a value at
            ' 14:30 reaches the procedure as just its calendar day.
            cmd.Parameters.Add("@FechaNota", SqlDbType.Date).Value = FechaNota
            cmd.Parameters.Add("@NFactura", SqlDbType.NVarChar).Value = NFactura
            cmd.Parameters.Add("@CodCaja1", SqlDbType.NVarChar).Value = CodCaja1
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date).Value = FechaFactura
            da.SelectCommand = cmd
            da.Fill(ds)
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return ds

        Catch ex As Exception


        End Try

    End Function

    ''' <summary>
    ''' Runs NORVALOR_UpdateCierreEnviadoConsolidado with the closing, register and opening codes,
    ''' and turns the affected-row count into a status string.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateCierreEnviadoConsolidado(ByVal Cierre As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdateCierreEnviadoConsolidado"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Cierre", SqlDbType.NVarChar).Value = Cierre
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            ' The connection must be opened explicitly here, because ExecuteNonQuery does not open
            ' it the way Fill does.
            cmd.Connection.Open()
            ' ExecuteNonQuery returns the number of rows the procedure affected. Zero gives
            ' "UNSUCCESSFULL", and so does -1, which is what it returns when the procedure runs
            ' with SET NOCOUNT ON.
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' The exception text becomes the return value, so callers must treat any string other
            ' than the two status words as an error message.
            Return ex.Message
        Finally
            ' Finally disposes the connection on every path, including the Returns that leave from
            ' inside Try.
            conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Reads rows from NORVALOR_GetFacturasFechas and hands them to LlnearFechasFacturas, which
    ''' writes each one back. It then returns the rows that were read. There is no Try, so a failure
    ''' in Fill leaves as an exception, which the service reports to the client as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP B1")>
    Public Function GetFechasFacturas() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "NORVALOR_GetFacturasFechas"
        comandoSql.CommandType = CommandType.StoredProcedure
        adaptadorSql.SelectCommand = comandoSql
        ' Fill opens and closes the connection by itself, so the updates below run on a separate
        ' connection opened by LlnearFechasFacturas.
        adaptadorSql.Fill(dsResultado)

        ' LlnearFechasFacturas reads columns 0 to 3 of the first table by position, so the
        ' procedure's column order must stay number, date, opening code, register code. The call
        ' does not modify the DataSet.
        Dim mensaje As String = LlnearFechasFacturas(dsResultado)

        ' Both branches close the connection and return the same DataSet, so the result looks the
        ' same whether or not the updates succeeded.
        If mensaje = "SUCCESSFULL" Then
            comandoSql.Connection.Close()
            comandoSql.Connection.Dispose()
            Return dsResultado
        Else
            comandoSql.Connection.Close()
            comandoSql.Connection.Dispose()
            Return dsResultado
        End If

    End Function
    ''' <summary>
    ''' Runs NORVALOR_UpdateFechaFactura once for each row of the first table. It returns
    ''' "SUCCESSFULL" after the last row, or the message of the first exception. It is also a web
    ''' method in its own right, so clients can send it a DataSet directly.
    ''' </summary>
    <WebMethod(Description:="Actualiza status EnviadoASAP de la nota de credito")>
    Public Function LlnearFechasFacturas(ByVal Facturas As DataSet) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim result As String
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdateFechaFactura"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumFact", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            ' A single connection stays open for the whole loop. The four parameters are created
            ' once above, and only their values are reassigned for each row.
            cmd.Connection.Open()
            ' Only Tables(0) is read. An empty table skips the loop and still returns
            ' "SUCCESSFULL", while a DataSet with no tables throws and returns the exception
            ' message.
            For i = 0 To Facturas.Tables(0).Rows.Count - 1 Step 1
                cmd.Parameters("@CodCaja").Value = Facturas.Tables(0).Rows(i).Item(3)
                cmd.Parameters("@NumFact").Value = Facturas.Tables(0).Rows(i).Item(0)
                ' Column 2 is converted to text and passed through IncDecFunc with "SUMA" before
                ' it is sent; LlnearFechaNC sends the same column unchanged. A DBNull in column 2
                ' makes CStr throw, which ends the loop at that row.
                cmd.Parameters("@CodApertura").Value = IncDecFunc(CStr(Facturas.Tables(0).Rows(i).Item(2)), "SUMA")
                cmd.Parameters("@FechaFactura").Value = Facturas.Tables(0).Rows(i).Item(1)
                ' Each row is committed by its own call, with no enclosing transaction. If a later
                ' row fails, the earlier updates stay applied and the exception message is
                ' returned.
                cmd.ExecuteNonQuery()
            Next
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetFechasFacturas, but reads from NORVALOR_GetNCFechas and writes back through
    ''' LlnearFechaNC. As there, the DataSet is returned whatever message the writer produces.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP B1")>
    Public Function GetFechasNC() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "NORVALOR_GetNCFechas"
        comandoSql.CommandType = CommandType.StoredProcedure
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        ' LlnearFechaNC expects the same column positions as LlnearFechasFacturas: 0 number, 1
        ' date, 2 opening code, 3 register code.
        Dim mensaje As String = LlnearFechaNC(dsResultado)

        If mensaje = "SUCCESSFULL" Then
            comandoSql.Connection.Close()
            comandoSql.Connection.Dispose()
            Return dsResultado
        Else
            comandoSql.Connection.Close()
            comandoSql.Connection.Dispose()
            Return dsResultado
        End If

    End Function
    ''' <summary>
    ''' Runs NORVALOR_UpdateFechaNC once per row of the first table on one open connection. It
    ''' behaves the same on empty input, on a failing row and in its return values as
    ''' LlnearFechasFacturas.
    ''' </summary>
    <WebMethod(Description:="Actualiza status EnviadoASAP de la nota de credito")>
    Public Function LlnearFechaNC(ByVal Facturas As DataSet) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim result As String
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdateFechaNC"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumFact", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            cmd.Connection.Open()
            For i = 0 To Facturas.Tables(0).Rows.Count - 1 Step 1
                cmd.Parameters("@CodCaja").Value = Facturas.Tables(0).Rows(i).Item(3)
                cmd.Parameters("@NumFact").Value = Facturas.Tables(0).Rows(i).Item(0)
                ' CodApertura is sent exactly as read from column 2, without the IncDecFunc step
                ' applied in LlnearFechasFacturas.
                cmd.Parameters("@CodApertura").Value = Facturas.Tables(0).Rows(i).Item(2)
                cmd.Parameters("@FechaFactura").Value = Facturas.Tables(0).Rows(i).Item(1)
                cmd.ExecuteNonQuery()
            Next
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes the price-list fields to NORVALOR_POS_InsertOrUpdate_SAP_LISTAPRECIO and maps the
    ''' affected-row count to "SUCCESSFULL" or "UNSUCCESSFULL". Any exception's message is returned
    ''' instead.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza las listas de precio de SAP B1")>
    Public Function CreateUpdateListaPrecioSapB1(ByVal Numero As String, ByVal NomLista As String, ByVal Factor As Decimal, ByVal MetRedondeo As Integer, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdate_SAP_LISTAPRECIO"
            cmd.CommandType = CommandType.StoredProcedure
            ' The NVarChar parameters are added without a size, so each one takes its size from
            ' the length of the string it is given.
            cmd.Parameters.Add("@Numero", SqlDbType.NVarChar).Value = Numero
            cmd.Parameters.Add("@NomLista", SqlDbType.NVarChar).Value = NomLista
            ' The Decimal parameter has no precision or scale set, so both are taken from the
            ' value; a Factor of 1.25 is sent with scale 2.
            cmd.Parameters.Add("@Factor", SqlDbType.Decimal).Value = Factor
            cmd.Parameters.Add("@MetRedondeo", SqlDbType.Int).Value = MetRedondeo
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cmd.Connection.Open()
            ' The status depends only on the row count the procedure reports, not on whether it
            ' inserted or updated.
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes the eleven salesperson fields to NORVALOR_POS_InsertOrUpdate_SAP_VENDEDORES. The
    ''' status string follows the same rules as in CreateUpdateListaPrecioSapB1.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un vendedor de Sap B1")>
    Public Function CreateUpdateVendedorSapB1(ByVal CodVendedor As String, ByVal NomVendedor As String, ByVal Comision As Decimal, ByVal Telefono As String, ByVal Telefono1 As String, ByVal Correo As String, ByVal GrupoComision As Integer, ByVal Activo As String, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdate_SAP_VENDEDORES"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodVendedor", SqlDbType.NVarChar).Value = CodVendedor
            cmd.Parameters.Add("@NomVendedor", SqlDbType.NVarChar).Value = NomVendedor
            cmd.Parameters.Add("@Comision", SqlDbType.Decimal).Value = Comision
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            cmd.Parameters.Add("@Telefono1", SqlDbType.NVarChar).Value = Telefono1
            cmd.Parameters.Add("@Correo", SqlDbType.NVarChar).Value = Correo
            ' GrupoComision goes as Int and Comision as Decimal; all the other text fields,
            ' including Activo, are sent as NVarChar.
            cmd.Parameters.Add("@GrupoComision", SqlDbType.Int).Value = GrupoComision
            cmd.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = Activo
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes the payment-method fields to NORVALOR_POS_InsertOrUpdate_SAP_FORMAPAGO. It returns
    ''' "SUCCESSFULL" when at least one row is reported as affected, "UNSUCCESSFULL" otherwise, or
    ''' the exception text.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una forma de pago en SAP B1")>
    Public Function CreateUpdateFormaPagoSapB1(ByVal CodPago As String, ByVal Descripcion As String, ByVal MediosPago As String, ByVal ClasePago As String, ByVal Banco As String, ByVal Sucursal As String, ByVal Cuenta As String, ByVal Activo As String, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdate_SAP_FORMAPAGO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodPago", SqlDbType.NVarChar).Value = CodPago
            cmd.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            cmd.Parameters.Add("@MediosPago", SqlDbType.NVarChar).Value = MediosPago
            cmd.Parameters.Add("@ClasePago", SqlDbType.NVarChar).Value = ClasePago
            cmd.Parameters.Add("@Banco", SqlDbType.NVarChar).Value = Banco
            cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
            cmd.Parameters.Add("@Cuenta", SqlDbType.NVarChar).Value = Cuenta
            cmd.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = Activo
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Returns whatever sp_NORVALOR_SAP_VENDEDORES_SelectAll selects, with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los vendedores de SAP B1")>
    Public Function GetVendedorSapB1All() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "sp_NORVALOR_SAP_VENDEDORES_SelectAll"
        comandoSql.CommandType = CommandType.StoredProcedure
        adaptadorSql.SelectCommand = comandoSql
        ' With no Try around it, a failure here reaches the client as a SOAP fault rather than as
        ' Nothing.
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function


    ''' <summary>
    ''' Returns AcctCode and AcctName for every row of OACT, read over KLKPOS_ConnectionStringSAP.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con el plan de cuentas  de SAP B1")>
    Public Function GetCtaEfectivoSAPB1All() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = KLKPOS_ConnectionStringSAP
        comandoSql.Connection = conexionSql
        ' GetCtaContableSAPB1All and GetContrapartidaSAPB1All run this same unfiltered query, so
        ' all three methods return identical data.
        comandoSql.CommandText = "Select AcctCode,AcctName from OACT"
        comandoSql.CommandType = CommandType.Text
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function
    ''' <summary>
    ''' Returns the same AcctCode and AcctName list from OACT as GetCtaEfectivoSAPB1All.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con el plan de cuentas  de SAP B1")>
    Public Function GetCtaContableSAPB1All() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = KLKPOS_ConnectionStringSAP
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "Select AcctCode,AcctName from OACT"
        comandoSql.CommandType = CommandType.Text
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function

    ''' <summary>
    ''' Returns the same AcctCode and AcctName list from OACT as GetCtaEfectivoSAPB1All.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con el plan de cuentas  de SAP B1")>
    Public Function GetContrapartidaSAPB1All() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = KLKPOS_ConnectionStringSAP
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "Select AcctCode,AcctName from OACT"
        comandoSql.CommandType = CommandType.Text
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function


    ''' <summary>
    ''' Returns the result of sp_NORVALOR_SAP_MONEDA_SelectAll, with no parameters, from the
    ''' back-office database.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las monedas de SAP B1")>
    Public Function GetMonedasSAPB1All() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "sp_NORVALOR_SAP_MONEDA_SelectAll"
        comandoSql.CommandType = CommandType.StoredProcedure
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function


    ''' <summary>
    ''' Returns the result of sp_NORVALOR_SAP_ALMACEN_SelectAll, with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP B1")>
    Public Function GetAlmacenSAPB1All() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "sp_NORVALOR_SAP_ALMACEN_SelectAll"
        comandoSql.CommandType = CommandType.StoredProcedure
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function

    ''' <summary>
    ''' Returns the result of NORVALOR_GET_ALMACEN_TRASLADO_DESTINO; any filtering happens inside
    ''' that procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP_ALMACEN donde es tienda sea falso")>
    Public Function GetAlmacenTrasladoDestino() As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comandoSql.Connection = conexionSql
        comandoSql.CommandText = "NORVALOR_GET_ALMACEN_TRASLADO_DESTINO"
        comandoSql.CommandType = CommandType.StoredProcedure
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)

        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()

        Return dsResultado
    End Function

    ''' <summary>
    ''' Looks up Docnum in ODRF for rows whose U_NORVALOR_CAJA, U_NORVALOR_Z and U_NORVALOR_SERIAL
    ''' all equal the given register, z and serial values.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Public Function GetFacturaExistenteSAP(ByVal caja As String, ByVal z As String, ByVal serial As String) As DataSet
        Dim conexionSql As New SqlConnection
        Dim comandoSql As New SqlCommand
        Dim adaptadorSql As New SqlDataAdapter
        Dim dsResultado As New DataSet

        conexionSql.ConnectionString = KLKPOS_ConnectionStringSAP
        comandoSql.Connection = conexionSql
        ' Parameters can be added before CommandText is set, because they are matched to the @
        ' names only when the command runs.
        comandoSql.Parameters.Add("@Caja", SqlDbType.NVarChar).Value = caja
        comandoSql.Parameters.Add("@Z", SqlDbType.NVarChar).Value = z
        comandoSql.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = serial
        ' The values are bound as parameters rather than joined into the SQL text, so their
        ' content is compared literally.
        comandoSql.CommandText = "Select Docnum from ODRF Where U_NORVALOR_CAJA = @Caja and U_NORVALOR_Z = @Z and U_NORVALOR_SERIAL = @Serial"
        comandoSql.CommandType = CommandType.Text
        adaptadorSql.SelectCommand = comandoSql
        adaptadorSql.Fill(dsResultado)
        comandoSql.Connection.Close()
        comandoSql.Connection.Dispose()
        ' An empty first table means no row matched all three values; more than one row means
        ' several matched.
        Return dsResultado

    End Function
    ''' <summary>
    ''' Lists the open invoices of one customer from OINV. It adds the amount still unapplied and a
    ''' computed overdue flag, for the client to use when applying payments.
    ''' </summary>
    <WebMethod(Description:="Devuelve ArrayList con Listado de Cuentas por Cobrar de SAP B1")>
    Public Function SincronizarDocumentosPorCobrarSAPB1All(ByVal CardCode As String) As DataSet

        ' Every step is inside Try with an empty Catch, so any failure makes the method return
        ' Nothing.
        Try
            Dim conexionSql As New SqlConnection
            Dim comandoSql As New SqlCommand
            Dim adaptadorSql As New SqlDataAdapter
            Dim dsResultado As New DataSet

            conexionSql.ConnectionString = KLKPOS_ConnectionStringSAP
            comandoSql.Connection = conexionSql
            ' The status filter is passed as the parameter value "O", so only documents whose
            ' Docstatus equals it are returned.
            comandoSql.Parameters.Add("@estatus", SqlDbType.NVarChar).Value = "O"
            comandoSql.Parameters.Add("@CardCode", SqlDbType.NVarChar).Value = CardCode
            ' MontoSinAplicar is DocTotal minus PaidToDate minus the withholding not yet applied:
            ' with DocTotal 1000, PaidToDate 300, WTSum 50 and WTApplied 20 it is 1000 - 300 - 30
            ' = 670. MontoAAplicar starts at 0 as decimal(19,6) for the client to fill in. Rows
            ' must have DocSubType '--' and a non-null U_NumFacturaPOS, and they come sorted by
            ' that number.
            comandoSql.CommandText = "Select  U_NumFacturaPOS NumFactura,  DocDate FechaFactura, SlpCode CodigoVendedorSAP, DocTotal Total, (DocTotal - PaidToDate-(WTSum-WTApplied)) MontoSinAplicar, " &
            " convert(decimal(19,6),0) MontoAAplicar, U_CodCaja CodCaja, DocNum,DocEntry, DocDueDate FechaVencimiento, CardCode CodCliente,CardName NombreCliente," &
            "PaidToDate MontoAplicado,  'NO' Vencida, DATEDIFF(day,  oinv.DocDueDate,GETDATE()) DiasVencido, U_NumDocConsPOS from OINV " &
            " where Docstatus =@estatus and CardCode=@CardCode and DocSubType = '--' and U_NumFacturaPOS is not null Order By U_NumFacturaPOS Asc"
            adaptadorSql.SelectCommand = comandoSql
            adaptadorSql.Fill(dsResultado)
            ' The SQL returns the literal 'NO' in the Vencida column, and this loop overwrites it
            ' row by row from FechaVencimiento.
            For i = 0 To dsResultado.Tables(0).Rows.Count - 1 Step 1
                ' The test uses the due date (FechaVencimiento), so "SI" means the due date is
                ' before today. DiasVencido is also worked out from DocDueDate in SQL.
                If dsResultado.Tables(0).Rows(i).Item("FechaVencimiento") < Date.Today() Then
                    dsResultado.Tables(0).Rows(i).Item("Vencida") = "SI"
                Else
                    dsResultado.Tables(0).Rows(i).Item("Vencida") = "NO"

                End If
            Next
            ' AcceptChanges marks the edited rows as unchanged, so the returned DataSet carries
            ' the Vencida values as current data with no pending row changes.
            dsResultado.AcceptChanges()
            Return dsResultado

        Catch ex As Exception

        End Try
    End Function

End Class
