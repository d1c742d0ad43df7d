Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.EnterpriseServices
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Writes stock figures received from the caller into the back office, one row at a time. Each
    ''' row of the first table supplies item code, warehouse code and on-hand quantity, and each is
    ''' sent to a stored procedure together with today's date, the class-level usuario value and the
    ''' given branch code and name. The TipoConexion and UrlERP arguments are not read here. There
    ''' is no Catch block, so a failing row stops the loop and the exception reaches the caller
    ''' after the Finally block runs.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")> Public Function SincronizarExistenciaSAPB1AllConsolidado(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet, ByVal CodigoSucursal As String, ByVal Sucursal As String) As String

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()

        '-------------EN TABLAS DEL POS-------------
        Try
        ' A Nothing table set is not handled, but an empty one or an empty first table skips all
        ' work: no connection is opened and the method still returns "SUCCESSFULL".
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                ' Only this branch assigns the connection, which is why the Finally block checks
                ' command.Connection for Nothing.
                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

                command.Connection = conn
                ' The connection is opened once and shared by every per-row call.
                command.Connection.Open()

                ' The counter is a Decimal, so each row access converts it back with CInt.
                Dim I As Decimal
                For I = 0 To Datos.Tables(0).Rows.Count - 1
                    ' The same command object is reused for every row. Without clearing, the
                    ' second row would add a second @CodArticulo and the call would fail. Clearing
                    ' runs before the skip test, so a skipped row leaves an empty collection that
                    ' the next row refills.
                    command.Parameters.Clear()
                    ' This is a text comparison, so only a value that is exactly "0" is skipped. A
                    ' quantity sent as "0.00" or "0,0" does not match and is still written.
                    If Datos.Tables(0).Rows(CInt(I))("onhand") = "0" Then
                        Continue For
                    End If

                    command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(I))("itemcode")
                    command.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(I))("whscode")
                    ' Dots become commas before the text is converted to Decimal, so "12.5" is
                    ' passed as "12,5". The conversion therefore relies on the comma being read as
                    ' the decimal separator.
                    command.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(CInt(I))("onhand"), ".", ",")
                    ' Both dates are today's date with SqlDbType.Date, so no time of day reaches
                    ' the procedure, whether the row is inserted or updated.
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    command.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = CodigoSucursal
                    command.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

                    ' The procedure name and type are set again on every pass, and the procedure
                    ' runs once per remaining row.
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaConsolidado"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                Next
            End If

        End If

        Finally
        ' When the tables were empty the command was never given a connection, and this check
        ' avoids calling Close on Nothing. Otherwise the connection is closed on both the success
        ' and the exception path.
        If command.Connection IsNot Nothing Then
            command.Connection.Close()
            command.Connection.Dispose()
        End If
        End Try
        ' This line is reached only without an exception. Success is reported no matter how many
        ' rows were written or skipped.
        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Reads the payment-method table directly from the SAP database through
    ''' KLKPOS_ConnectionStringSAP, not the back-office connection. ISNULL turns a missing default
    ''' bank, branch or account into an empty string, so callers never get DBNull in those three
    ''' columns. The adapter opens the closed connection for Fill and closes it again. A query error
    ''' propagates to the caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta de las formas de pago de SAP B1")> Public Function GetFormasDePagoSAPB1() As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = KLKPOS_ConnectionStringSAP

        command.Connection = conn

        command.CommandText = "Select PayMethCod,Descript,BankTransf,Type,ISNULL(BnkDflt,'') AS Banco,ISNULL (Branch,'') AS Sucursal,ISNULL(DflAccount,'') as Cuenta,Active from OPYM"
        command.CommandType = CommandType.Text
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns whatever tables the tax stored procedure yields, unchanged, in a new DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los impuestos de SAP B1")> Public Function GetImpuestosSAPB1All() As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_IMPUESTOS_SelectAll"
        command.CommandType = CommandType.StoredProcedure
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' First passes the input to GetBarrasPOS. A non-empty result replaces the input as the item
    ''' code sent to the procedure; otherwise the input itself is used as the item code. In VB a
    ''' Nothing string also compares equal to "", so a Nothing result keeps the original value.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> Public Function GetArticuloConsultaPrecio(ByVal CodigoBarra As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet
        Dim articulo As String = GetBarrasPOS(CodigoBarra)
        If articulo <> "" Then CodigoBarra = articulo

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectRow"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodigoBarra
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Uses the same code resolution through GetBarrasPOS as GetArticuloConsultaPrecio, and also
    ''' passes the price list code so the procedure can price the item against that list.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> Public Function GetArticuloConsultaPrecioByListaPrecio(ByVal CodigoBarra As String, ByVal CodListaPrecio As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet
        Dim articulo As String = GetBarrasPOS(CodigoBarra)
        If articulo <> "" Then CodigoBarra = articulo

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectRowByListaPrecio"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodigoBarra
        command.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> Public Function GetArticuloConsultaGrupo(ByVal CodigoBarra As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectRowGrupo"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodigoBarra
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the full item list from the back-office procedure. There are no parameters, so the
    ''' whole result set is loaded into memory in one Fill.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticuloTodos() As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_SelectAll"
        command.CommandType = CommandType.StoredProcedure
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Writes a new price straight into the SAP price table through KLKPOS_ConnectionStringSAP, for
    ''' row PriceList = 1 of the given item code only. The affected-row count is ignored, so an item
    ''' code with no row on that list still returns "SUCCESSFULL". Any exception is returned as its
    ''' message text instead of being thrown, so callers must treat any other string as a failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")> Public Function UpdateListaSAP(ByVal codigo As String, ByVal precio As Decimal) As String

        Dim konn As New SqlConnection
        Dim kommand As New SqlCommand

        Try

            konn.ConnectionString = KLKPOS_ConnectionStringSAP

            kommand.Connection = konn

            kommand.CommandText = "update ITM1 set Price = @Precio where Itemcode = @Codigo and PriceList = 1"
            kommand.CommandType = CommandType.Text

            kommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = codigo
            kommand.Parameters.Add("@Precio", SqlDbType.Decimal).Value = precio

            kommand.Connection.Open()

            kommand.ExecuteNonQuery()

            ' The connection is closed here on success, and the Finally block closes and disposes
            ' it again on every path, including after an exception.
            kommand.Connection.Close()
            kommand.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return (ex.Message)
        Finally
            konn.Close()
            konn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one stock row through a stored procedure. The outcome depends on the
    ''' count from ExecuteNonQuery: any positive count means "SUCCESSFULL" and zero means
    ''' "UNSUCCESSFULL". If the procedure turns row counts off, ExecuteNonQuery reports -1, which
    ''' also gives "UNSUCCESSFULL". Exceptions come back as message text.
    ''' </summary>
    <WebMethod(Description:="Actualiza la existencia de un producto")> Public Function CreateUpdateExistenciaindividual(ByVal Codigo As String, ByVal Almacen As String, ByVal Existencia As Decimal, ByVal Fechacreacion As DateTime, ByVal FechaModificacion As DateTime, ByVal Usuario As String) As String

        Dim konn As New SqlConnection
        Dim kommand As New SqlCommand

        Try

            konn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            kommand.Connection = konn

            kommand.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIndividual"
            kommand.CommandType = CommandType.StoredProcedure

            kommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Codigo
            kommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Almacen
            kommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            ' Both dates go through as DateTime with their time of day, unlike the Date-typed
            ' values in the bulk sync and audit methods.
            kommand.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = Fechacreacion
            kommand.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            kommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

            kommand.Connection.Open()

            Dim cantidad As Integer = kommand.ExecuteNonQuery()

            If cantidad > 0 Then

                Return "SUCCESSFULL"

            Else

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            Return (ex.Message)
        Finally
            konn.Close()
            konn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Records a stock-adjustment audit entry with the item, barcode, name, quantity, warehouse,
    ''' user and approver. It uses the same positive-count test and message-on-exception pattern as
    ''' CreateUpdateExistenciaindividual.
    ''' </summary>
    <WebMethod(Description:="Actualiza la auditoria existencia de un producto")> Public Function CreateAuditoriaactualizaexistencia(ByVal Codigo As String, ByVal Codigobarra As String, ByVal NombreProducto As String, ByVal Fechacreacion As DateTime, ByVal Cantidad As Decimal, ByVal Almacen As String, ByVal Usuario As String, ByVal autorizado As String) As String

        Dim konn As New SqlConnection
        Dim kommand As New SqlCommand

        Try

            konn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            kommand.Connection = konn

            kommand.CommandText = "NORVALOR_POS_InsertOrUpdateAuditoriaExistenciaIndividual"
            kommand.CommandType = CommandType.StoredProcedure

            kommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Codigo
            kommand.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Codigobarra
            kommand.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = NombreProducto
            ' SqlDbType.Date drops the time part, so two adjustments on the same day carry the
            ' same creation date.
            kommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Fechacreacion
            kommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Cantidad
            kommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Almacen
            kommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            kommand.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar).Value = autorizado

            kommand.Connection.Open()

            Dim filas As Integer = kommand.ExecuteNonQuery()

            If filas > 0 Then

                Return "SUCCESSFULL"

            Else

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            Return (ex.Message)
        Finally
            konn.Close()
            konn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same shape as GetArticuloTodos, but it runs the search-list procedure. The result columns
    ''' depend entirely on that procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticuloTodosBusqueda() As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_SelectAllBusqueda"
        command.CommandType = CommandType.StoredProcedure
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Parameterless full-list load through a separate search procedure. Callers choose between
    ''' this one and the other search methods by procedure, since the code is otherwise identical.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticuloTodosBusquedaNew() As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_SelectAllBusquedaNew"
        command.CommandType = CommandType.StoredProcedure
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Another parameterless full-list load, backed by the general search procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticuloTodosBusquedaGeneral() As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_SelectAllBusquedaGeneral"
        command.CommandType = CommandType.StoredProcedure
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Looks up one item by its item code. No barcode resolution is done here, so the code must
    ''' already be the item code the procedure expects.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con un solo articulo")> Public Function GetArticuloBusquedaIndividual(ByVal Codproducto As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_SelectIndividual"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Codproducto
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Fetches the item lines the procedure returns for a credit note. The invoice is identified
    ''' together with the register and the opening code, so the same invoice number under a
    ''' different opening gives a different result.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticulosNC(ByVal Factura As String, ByVal Caja As String, ByVal CodApertura As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_NotaCredito"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@numfactura", SqlDbType.NVarChar).Value = Factura
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Reports whether a closing already exists for the given closing, register, opening and
    ''' branch. The answer is True only when the procedure's first result table has at least one
    ''' row; no table or no rows gives False. Column values are not inspected.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetCierreExisteConsolidado(ByVal Cierre As String, ByVal Caja As String, ByVal CodApertura As String, ByVal Sucursal As String) As Boolean

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "sp_NORVALOR_CIERRE_Existe_Consolidado"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@Cierre", SqlDbType.NVarChar).Value = Cierre
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        command.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = Sucursal
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Both bounds are passed as text, so how they compare, and whether they are inclusive, is
    ''' decided inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticulosRango(ByVal Inicio As String, ByVal Fin As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_Rango"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@Inicio", SqlDbType.NVarChar).Value = Inicio
        command.Parameters.Add("@Fin", SqlDbType.NVarChar).Value = Fin
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Despite returning a Boolean, the answer is derived from the ArtInv flag of the first row.
    ''' ArtInv = True gives False, and any other value gives True. For example, an item with ArtInv
    ''' = False returns True. An unknown code that returns no rows also yields False, the same
    ''' answer as an item with ArtInv = True.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> Public Function GetArticuloServicio(ByVal Codigo As String) As Boolean

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn

        command.CommandText = "NORVALOR_ARTICULO_Servicio"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Codigo
        dataAdapter.SelectCommand = command

        dataAdapter.Fill(ds)
        command.Connection.Close()
        command.Connection.Dispose()

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                If ds.Tables(0).Rows(0)("ArtInv") = True Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Builds a two-table DataSet for one invoice: the header rows go into table "HDR" and the line
    ''' rows into table "LINE". Callers find them by these names. Both commands share one
    ''' connection, and each Fill opens and closes it in turn because it starts closed.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de la Tabla de Facturas")> Public Function GetFacturasByCodigo(ByVal NDocumento As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim command1 As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = conn
        command.CommandText = "sp_NORVALOR_FACTURAHDR_SelectRow"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        dataAdapter.SelectCommand = command
        dataAdapter.Fill(ds, "HDR")

        command1.Connection = conn
        command1.CommandText = "sp_NORVALOR_FACTURALINE_SelectRow"
        command1.CommandType = CommandType.StoredProcedure
        command1.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        ' The adapter is reused by swapping its SelectCommand. The second Fill must come after the
        ' first, because replacing the command earlier would load the lines twice instead of the
        ' header.
        dataAdapter.SelectCommand = command1
        dataAdapter.Fill(ds, "LINE")

        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the credit invoices of one customer in the default table name ("Table"), not "HDR".
    ''' Fill opens and closes the connection itself here, and it is not closed or disposed
    ''' explicitly afterwards.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las factura de credito de un cliente")> Public Function GetFacturasCredito(ByVal CodCliente As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim command1 As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = conn
        command.CommandText = "NORVALOR_FACTURACREDITO_SelectRow"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        dataAdapter.SelectCommand = command
        dataAdapter.Fill(ds)

        Return ds

    End Function

    ''' <summary>
    ''' Lists the invoices on hold for one register, POS seller and opening, loaded into table
    ''' "HDR". No line table is loaded.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")> Public Function GetFacturasenEspera(ByVal CodCaja As String, ByVal CodigoVendedorPOS As String, ByVal CodApertura As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim command1 As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = conn
        command.CommandText = "NORVALOR_FACTURAHDR_en_Espera_SelectAll"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        dataAdapter.SelectCommand = command
        dataAdapter.Fill(ds, "HDR")

        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Loads the invoices available for reprinting at one register into table "HDR". The register
    ''' code is the only filter passed.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")> Public Function GetFacturasReimpresion(ByVal CodCaja As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim command1 As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = conn
        command.CommandText = "NORVALOR_FACTURAHDR_Reimpresion"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        dataAdapter.SelectCommand = command
        dataAdapter.Fill(ds, "HDR")

        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the fiscal documents that the reprint procedure yields for one register, under the
    ''' same "HDR" table name as GetFacturasReimpresion.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas y notas de credito posibles a reimprimir")> Public Function GetDocumentoFiscalReimpresion(ByVal CodCaja As String) As DataSet

        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim command1 As New SqlCommand
        Dim dataAdapter As New SqlDataAdapter()
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = conn
        command.CommandText = "NORVALOR_DocumentoHDR_Reimpresion"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        dataAdapter.SelectCommand = command
        dataAdapter.Fill(ds, "HDR")

        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

End Class
