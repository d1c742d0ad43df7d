Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Data.OracleClient.OracleConnection
Imports System.Data.OracleClient

Imports Oracle.DataAccess.Client

Imports System.Runtime.Serialization.Json
Imports System.Web.Script.Serialization
Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Consulta las entradas de mercancias de SAP"
    ''' <summary>
    ''' Writes every row of the first table of Datos to the back-office database through the stored
    ''' procedure NORVALOR_POS_InsertOrUpdateEntradaMercanciaSAP, one call per row on a single
    ''' shared connection and command. There is no Catch, so a missing column, a conversion error or
    ''' a database error reaches the caller as a SOAP fault after the Finally closes the connection.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las entradas de mercancias de SAP al POS")>
    Public Function SincronizarEntradaMercanciaSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String

        ' Declared outside the Try so the Finally block can reach it. Closing a connection that
        ' was never opened, as happens when Datos has no rows, does nothing.
        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter

        Try
        ' An empty DataSet or an empty first table skips all work and still returns SUCCESSFULL.
        ' Only Tables(0) is read, and any further tables are ignored. If Datos is Nothing,
        ' Datos.Tables throws before any connection is opened.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                sqlComm.Connection = cn
                ' Opened once and reused for every row, so N rows cost one connection and N
                ' stored-procedure calls.
                sqlComm.Connection.Open()

                ' The Decimal counter is converted to Integer when passed to Rows(i). For 3 rows
                ' it takes the values 0, 1 and 2.
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1

                    ' The same SqlCommand is reused across rows, so the previous row's parameters
                    ' must be removed. Without this, the second call would carry two copies of
                    ' every parameter name.
                    sqlComm.Parameters.Clear()

                    ' Each Item lookup is by column name, so the incoming table must contain all
                    ' twenty columns read below. A missing one raises an exception at the first
                    ' row. DBNull cells bound directly are sent as NULL.
                    sqlComm.Parameters.Add("@ObjType", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("ObjType")
                    sqlComm.Parameters.Add("@DocNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("DocNum")
                    ' DocDate is the only value transformed before binding. It passes through
                    ' FormatoCadena, and the result must convert to DateTime when the command
                    ' executes.
                    sqlComm.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = FormatoCadena(Datos.Tables(0).Rows(i).Item("DocDate"))
                    sqlComm.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                    sqlComm.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Dscription")
                    sqlComm.Parameters.Add("@Inqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("InQty")
                    sqlComm.Parameters.Add("@Ouqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("OuQty")
                    sqlComm.Parameters.Add("@Balance", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Balance")
                    sqlComm.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCode")
                    sqlComm.Parameters.Add("@Bplid", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Bplid")
                    sqlComm.Parameters.Add("@Bplname", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Bplname")
                    sqlComm.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpNam")
                    ' The source column is DocTime but the procedure parameter is @Hora. It is
                    ' declared Int, so the cell must hold a whole number.
                    sqlComm.Parameters.Add("@Hora", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("DocTime")
                    sqlComm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodCaja")
                    sqlComm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodApertura")
                    sqlComm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("TipoDoc")
                    sqlComm.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("LineNum")
                    sqlComm.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Comments")
                    sqlComm.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCodeOrigen")
                    sqlComm.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCodeDestino")

                    ' Name and type are reassigned on every iteration with the same values.
                    ' Because it runs as a stored procedure, the parameter names above must match
                    ' the procedure's declared parameters.
                    sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateEntradaMercanciaSAP"
                    sqlComm.CommandType = CommandType.StoredProcedure
                    ' The command has no transaction, so each call stands alone. An exception at
                    ' row k leaves rows 0 to k-1 already applied.
                    sqlComm.ExecuteNonQuery()

                Next

            End If
        End If

        Finally
        ' Runs whether the loop finished or threw. Dispose after Close is harmless on an already
        ' closed connection.
        cn.Close()
        cn.Dispose()
        End Try

        ' Reached only when nothing threw, so the caller never receives any other string from this
        ' method.
        Return "SUCCESSFULL"
    End Function


    ''' <summary>
    ''' Same per-row mapping and procedure as SincronizarEntradaMercanciaSAPB1All, taking only the
    ''' DataSet. Without a WebMethod attribute it is not exposed by the service and can only be
    ''' called from server code, where its failures arrive as ordinary exceptions.
    ''' </summary>
    Public Function SincronizarEntradaMercanciaSAPB1AllGeneral(ByVal Datos As DataSet) As String

        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter

        Try
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                sqlComm.Connection = cn
                sqlComm.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1

                    sqlComm.Parameters.Clear()

                    sqlComm.Parameters.Add("@ObjType", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("ObjType")
                    sqlComm.Parameters.Add("@DocNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("DocNum")
                    sqlComm.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = FormatoCadena(Datos.Tables(0).Rows(i).Item("DocDate"))
                    sqlComm.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                    sqlComm.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Dscription")
                    sqlComm.Parameters.Add("@Inqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("InQty")
                    sqlComm.Parameters.Add("@Ouqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("OuQty")
                    sqlComm.Parameters.Add("@Balance", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Balance")
                    sqlComm.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCode")
                    sqlComm.Parameters.Add("@Bplid", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Bplid")
                    sqlComm.Parameters.Add("@Bplname", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Bplname")
                    sqlComm.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpNam")
                    sqlComm.Parameters.Add("@Hora", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("DocTime")
                    sqlComm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodCaja")
                    sqlComm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodApertura")
                    sqlComm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("TipoDoc")
                    sqlComm.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("LineNum")
                    sqlComm.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Comments")
                    sqlComm.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCodeOrigen")
                    sqlComm.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCodeDestino")

                    sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateEntradaMercanciaSAP"
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.ExecuteNonQuery()

                Next

            End If
        End If

        Finally
        cn.Close()
        cn.Dispose()
        End Try

        Return "SUCCESSFULL"
    End Function
#End Region

    ''' <summary>
    ''' Sends the same twenty-column rows as the goods-receipt methods to a different procedure,
    ''' NORVALOR_AUDITORIA_STOCK_InsertOrUpdate_Transaccion. Unlike them, it catches every exception
    ''' and returns its text, so callers must compare the result with SUCCESSFULL rather than wait
    ''' for a fault. Rows sent before a failure remain applied.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las entradas de mercancias de SAP al POS")>
    Public Function SincronizarAuditoriaStockTransaccional(ByVal Datos As DataSet) As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter

        Try
            If Datos.Tables.Count > 0 Then
                If Datos.Tables(0).Rows.Count > 0 Then
                    cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                    cmd.Connection = cn
                    cmd.Connection.Open()

                    For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@ObjType", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("ObjType")
                        cmd.Parameters.Add("@DocNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("DocNum")
                        cmd.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = FormatoCadena(Datos.Tables(0).Rows(i).Item("DocDate"))
                        cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                        cmd.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Dscription")
                        cmd.Parameters.Add("@Inqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("InQty")
                        cmd.Parameters.Add("@Ouqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("OuQty")
                        cmd.Parameters.Add("@Balance", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Balance")
                        cmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCode")
                        cmd.Parameters.Add("@Bplid", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Bplid")
                        cmd.Parameters.Add("@Bplname", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Bplname")
                        cmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpNam")
                        cmd.Parameters.Add("@Hora", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("DocTime")
                        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodCaja")
                        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodApertura")
                        cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("TipoDoc")
                        cmd.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i).Item("LineNum")
                        cmd.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Comments")
                        cmd.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCodeOrigen")
                        cmd.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("WhsCodeDestino")

                        cmd.CommandText = "NORVALOR_AUDITORIA_STOCK_InsertOrUpdate_Transaccion"
                        cmd.CommandType = CommandType.StoredProcedure
                        ' The affected-row count does not change the result. A row that the
                        ' procedure leaves untouched still counts as success.
                        If cmd.ExecuteNonQuery() > 0 Then
                        End If
                    Next
                End If
            End If
            ' Returning inside the Try still runs the Finally, so the connection is closed on the
            ' success path too.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' ex.ToString includes the exception type, message and stack trace. The Finally below
            ' still closes the connection after this value is produced.
            Return ex.ToString
        Finally
            cn.Close()
            cn.Dispose()
        End Try

    End Function

#Region "Migracion SAP Businnes One"

#Region "Valida si el articulo existe o es un articulo de venta e Inv"
    ''' <summary>
    ''' Counts OITM rows in the SAP database whose ItemCode equals the argument and whose sellitem
    ''' and InvntItem flags are both 'Y'. The result is a DataSet with one table and a single row,
    ''' column Cantidad. For example, an item with sellitem 'Y' but InvntItem 'N', or an unknown
    ''' code, gives 0.
    ''' </summary>
    <WebMethod(Description:="Devuelve si el articulo es de venta e inventario de sap")>
    Public Function GetValidaArticuloVentaInv(ByVal ItemCode As String) As DataSet
        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim cmd As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter
        Dim Tabla As New DataSet
        Dim TablaSuc As New DataSet
        Dim TablaFecha As New DataSet

        ' Uses the SAP connection string, not the back-office one used by the synchronising
        ' methods.
        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP

        cmd.Connection = cn
        ' The item code travels as a parameter, so its text is never spliced into the SQL.
        cmd.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = ItemCode

        cmd.CommandText = "select count(itemcode) Cantidad from OITM where ItemCode = @Articulo  AND sellitem='Y' AND InvntItem='Y' "

        cmd.CommandType = CommandType.Text
        sqlAdap.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again afterwards, which is why
        ' Open is never called here.
        sqlAdap.Fill(Tabla)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return Tabla

    End Function
#End Region

#Region "Sincroniza la existencia del integrador de sap al pos"
    ''' <summary>
    ''' Sends stock quantities per item and warehouse to
    ''' NORVALOR_POS_InsertOrUpdateExistenciaIntegrador, one call per row of Datos.Tables(0). It
    ''' reads the columns itemcode, whscode and Quantity. Empty input returns SUCCESSFULL without
    ''' connecting. Failures propagate after the connection is closed, and earlier rows stay
    ''' applied.
    ''' </summary>
    <WebMethod(Description:="Sincroniza la existencia de SAP B1 con el POS")>
    Public Function SincronizarExistenciaSAPB1Integrador(ByVal Datos As DataSet) As String

        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter
        Dim TransferenciasID As New DataSet

        Try
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                sqlComm.Connection = cn
                sqlComm.Connection.Open()
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    ' Required because the one command is reused for every row, as in the
                    ' goods-receipt loop.
                    sqlComm.Parameters.Clear()

                    sqlComm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("itemcode")
                    sqlComm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("whscode")
                    sqlComm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Quantity")
                    ' Both dates are the server's current day. SqlDbType.Date keeps only the day
                    ' part, so two runs on the same day send identical values.
                    sqlComm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    sqlComm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    ' The user is always the literal ADMIN here, unlike the Retorno variant, which
                    ' binds usuario.
                    sqlComm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"

                    sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegrador"
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.ExecuteNonQuery()

                Next

            End If
        End If

        Finally
        cn.Close()
        cn.Dispose()
        End Try

        Return "SUCCESSFULL"
    End Function
#End Region

#Region "Sucursales SAP"
    ''' <summary>
    ''' Looks up, in the SAP database, the branch (BPLid and BPLName) that owns the given warehouse
    ''' code, plus its U_IP_POS field as URLPos. It returns a DataSet named Sucursales with one row
    ''' per distinct branch, or no rows when the code matches no warehouse.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetSucursalesSAPAlmacen(ByVal CodAlmacen As String) As DataSet
        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter
        Dim Tabla As New DataSet


        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        sqlComm.Connection = cn

        'indica si es sucursal o no
        sqlComm.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = If(CodAlmacen, "")
        ' The WHERE on Owhs.WhsCode drops rows with no matching warehouse, so that left join
        ' behaves as an inner join. Distinct collapses the per-item OITW rows into one per branch,
        ' and ISNULL turns a missing U_IP_POS into 0. A Nothing CodAlmacen was replaced by an
        ' empty string above, so it matches only a warehouse whose code is empty.
        sqlComm.CommandText = "Select Distinct Owhs.BPLid, BPLName, ISNULL(U_IP_POS,0) URLPos From Oitw Left Join Owhs On Owhs.WhsCode = Oitw.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid where Owhs.WhsCode=@CodAlmacen"
        sqlComm.CommandType = CommandType.Text
        sqlAdap.SelectCommand = sqlComm
        sqlAdap.Fill(Tabla)
        ' DataSetName becomes the root element name when the DataSet is serialized as the web
        ' method's XML response.
        Tabla.DataSetName = "Sucursales"

        sqlComm.Connection.Close()
        sqlComm.Connection.Dispose()

        Return Tabla
    End Function
#End Region

#Region "Sincroniza la existencia del integrador de sap al pos en la devolucion De Transferencias"
    ''' <summary>
    ''' Same per-row pattern, guards and failure behaviour as SincronizarExistenciaSAPB1Integrador.
    ''' The difference is that it calls NORVALOR_POS_InsertOrUpdateExistenciaIntegradorRetorno and
    ''' records usuario as the user instead of ADMIN.
    ''' </summary>
    <WebMethod(Description:="Sincroniza la existencia en  POS con la devolucion")>
    Public Function SincronizarExistenciaSAPB1IntegradorRetorno(ByVal Datos As DataSet) As String

        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter
        Dim TransferenciasID As New DataSet

        Try
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                sqlComm.Connection = cn
                sqlComm.Connection.Open()
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    sqlComm.Parameters.Clear()

                    sqlComm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("itemcode")
                    sqlComm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("whscode")
                    sqlComm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Quantity")
                    sqlComm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    sqlComm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    ' usuario is read on each iteration, so whatever value it holds during the
                    ' call is stored for the rows of this batch.
                    sqlComm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario

                    ' A separate procedure from the non-return methods, so changes to the
                    ' parameter list must be mirrored in both procedures.
                    sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorRetorno"
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.ExecuteNonQuery()

                Next

            End If
        End If

        Finally
        cn.Close()
        cn.Dispose()
        End Try

        Return "SUCCESSFULL"
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Sends stock rows to the same NORVALOR_POS_InsertOrUpdateExistenciaIntegrador procedure as
    ''' SincronizarExistenciaSAPB1Integrador, with the fixed user ADMIN. Empty input returns
    ''' SUCCESSFULL without connecting, and failures propagate after the connection is closed.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias en las trasnferencias")>
    Public Function SincronizarExistenciaSAPB1IntegradorNoEncontrado(ByVal Datos As DataSet) As String

        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim sqlComm As New SqlCommand
        Dim sqlAdap As New SqlDataAdapter
        Dim TransferenciasID As New DataSet

        Try
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                sqlComm.Connection = cn
                sqlComm.Connection.Open()
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    sqlComm.Parameters.Clear()

                    sqlComm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("itemcode")
                    ' The only difference from SincronizarExistenciaSAPB1Integrador: the warehouse
                    ' comes from FromWhscod. A table that has whscode but no FromWhscod fails on
                    ' its first row.
                    sqlComm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("FromWhscod")
                    sqlComm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Quantity")
                    sqlComm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    sqlComm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    sqlComm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"

                    sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegrador"
                    sqlComm.CommandType = CommandType.StoredProcedure
                    sqlComm.ExecuteNonQuery()

                Next

            End If
        End If

        Finally
        cn.Close()
        cn.Dispose()
        End Try

        Return "SUCCESSFULL"
    End Function
End Class
