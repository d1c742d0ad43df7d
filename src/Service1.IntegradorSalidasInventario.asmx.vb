' Exposes web methods that move inventory issue and transfer data between the SAP Business One
' database and the point-of-sale back-office database. The read methods run parameterized SQL
' against SAP document tables. The two builder methods flatten document lines into a fixed
' 20-column HDR table, scale each quantity by a per-line pieces-per-unit lookup, and return the
' table as JSON. The sync method writes quantities into the back office with one stored-procedure
' call per row, and the delete method clears processed entries from the user table. Each web
' method creates its own connection from a connection string member and closes it before returning
' or rethrowing.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Xml
Imports System.Web.HttpContext
Imports System.Math
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Json
Imports TSHAK.Components
Imports Newtonsoft
Imports System.Data.OracleClient
Imports System.Drawing.Image
Imports System.Configuration.ConfigurationSettings
Imports System.Data
Imports Newtonsoft.Json
Imports System.Net.Mail
Partial Public Class Service1
    Inherits System.Web.Services.WebService
#Region "METODOS SALIDA E ENTRADA DE INVENTARIO"
    '---------------METODOS DE ENTRADA Y SALIDA DE INVENTARIO---------------'
#Region "DOCUMENTOS INTEGRADOR"
#Region "SalidadeInventario"
    ''' <summary>
    ''' Runs the stored procedure once per row of the first table, passing that row's itemcode,
    ''' whscode and Quantity columns, so every row must carry them. With no tables or no rows it
    ''' opens nothing and still returns SUCCESSFULL. No transaction spans the loop, so rows already
    ''' sent are not rolled back by this method when a later row fails. The error is rethrown after
    ''' the connection is closed.
    ''' </summary>
    <WebMethod(Description:="Sincroniza la existencia en  POS con la Salida de inventario")>
    Public Function SincronizarExistenciaSAPB1IntegradorSalidaInv(ByVal Datos As System.Data.DataSet) As String
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        ''ESTOS PARAMETROS ENTRAN A MEDIO DE UN ARCHIVO XML/DATASET
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                ' Writes go to the back-office database, while the reads below use the SAP
                ' connection string.
                Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                ComandoSQL.Connection = Conexion
                ComandoSQL.Connection.Open()
                Try
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' Parameters are rebuilt for every row and cleared after execution, so each
                    ' call carries only the current row's values. Without the Clear, every
                    ' parameter name would be added again on the next pass.
                    ComandoSQL.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("itemcode")
                    ComandoSQL.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("whscode")
                    ComandoSQL.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(CInt(i))("Quantity")
                    ' Both dates get today's date, and SqlDbType.Date sends no time part.
                    ComandoSQL.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    ComandoSQL.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    ComandoSQL.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ComandoSQL.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorSalidaInv"
                    ComandoSQL.CommandType = CommandType.StoredProcedure
                    ComandoSQL.ExecuteNonQuery()
                    ComandoSQL.Parameters.Clear()
                Next
                Catch
                    ComandoSQL.Connection.Close()
                    ComandoSQL.Connection.Dispose()
                    Throw
                End Try
            End If
        End If
        ' This is also reached when no connection was opened, and closing a connection that never
        ' opened has no effect.
        Conexion.Close()
        Conexion.Dispose()
        Return "SUCCESSFULL"
    End Function
    ''' <summary>
    ''' Deletes the user-table row whose code equals DocEntry. It returns SUCCESSFULL when at least
    ''' one row was deleted and UNSUCCESSFULL when none matched, such as an entry an earlier call
    ''' already removed. Database errors close the connection and are rethrown.
    ''' </summary>
    <WebMethod(Description:="Elimina las devoluciones de la tabla de usuario NORVALOR_SALIDAINV")>
    Public Function BorrarSalidaInvIntegrador(ByVal DocEntry As String) As String
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ComandoSQL.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        ComandoSQL.CommandText = "delete from [@NORVALOR_SALIDAINV] where code = @Entrada"
        ComandoSQL.CommandType = CommandType.Text
        ComandoSQL.Connection.Open()
        Try
        If ComandoSQL.ExecuteNonQuery > 0 Then
            ComandoSQL.Parameters.Clear()
            ComandoSQL.Connection.Close()
            ComandoSQL.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            ComandoSQL.Parameters.Clear()
            ComandoSQL.Connection.Close()
            ComandoSQL.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Catch
            ComandoSQL.Connection.Close()
            ComandoSQL.Connection.Dispose()
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads NumPerMsr, the factor the builders multiply line quantities by to get pieces, for
    ''' every line of the document that carries the item. An item on two lines yields two rows, and
    ''' callers read only the first. The adapter opens and closes the connection itself because the
    ''' connection starts closed.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")>
    Public Function GetPiezasPorUnidadSalidaInvSAPB1(ByVal CodArticulo As String, ByVal DocEntry As String) As System.Data.DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ComandoSQL.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
        ComandoSQL.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
        ComandoSQL.CommandText = "SELECT NumPerMsr from IGE1 where IGE1.ItemCode = @Articulo and IGE1.DocEntry= @DocEntry"
        ComandoSQL.CommandType = CommandType.Text
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Builds the HDR table of issue lines for the warehouses in CodAlm and returns it as JSON.
    ''' Rows are added by position, so the column order below must match the value order in each
    ''' Rows.Add. Json.NET writes the DataSet as an object keyed by table name, here HDR, holding an
    ''' array of row objects.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las salidas de inventario de SAP B1")>
    Public Function GetSalidasInventarioSAPB1(ByVal CodAlm As String) As String
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim dsHDR As New DataSet
        Dim dsPiezas As New DataSet
        ' Every column except LineNum is String, so quantities reach the JSON as text.
        dsHDR.Tables.Add("HDR")
        dsHDR.Tables(0).Columns.Add("ObjType", GetType(String))
        dsHDR.Tables(0).Columns.Add("DocNum", GetType(String))
        dsHDR.Tables(0).Columns.Add("DocDate", GetType(String))
        dsHDR.Tables(0).Columns.Add("ItemCode", GetType(String))
        dsHDR.Tables(0).Columns.Add("Dscription", GetType(String))
        dsHDR.Tables(0).Columns.Add("InQty", GetType(String))
        dsHDR.Tables(0).Columns.Add("OuQty", GetType(String))
        dsHDR.Tables(0).Columns.Add("Balance", GetType(String))

        dsHDR.Tables(0).Columns.Add("WhsCode", GetType(String))
        dsHDR.Tables(0).Columns.Add("bplid", GetType(String))
        dsHDR.Tables(0).Columns.Add("bplname", GetType(String))
        dsHDR.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dsHDR.Tables(0).Columns.Add("DocTime", GetType(String))
        dsHDR.Tables(0).Columns.Add("CodCaja", GetType(String))
        dsHDR.Tables(0).Columns.Add("CodApertura", GetType(String))
        dsHDR.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dsHDR.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dsHDR.Tables(0).Columns.Add("Comments", GetType(String))
        dsHDR.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dsHDR.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ' Turns the comma list into @Alm0, @Alm1 and so on as parameters. An empty or all-blank
        ' list leaves the IN clause empty, and the query then fails with a syntax error.
        Dim NombresAlmacen As String = AgregarParametrosListaAlm(ComandoSQL, CodAlm)
        ' Quantities are summed per document line. LineNum is part of the grouping, so each line
        ' stays a separate row and the same item on two lines appears twice.
        ComandoSQL.CommandText = "SELECT OIGE.DocEntry,OIGE.DocNum,OIGE.DocDate, OIGE.bplid,OIGE.bplname,OIGE.ObjType, IGE1.ItemCode,IGE1.Dscription,sum((IGE1.Quantity)) Quantity,IGE1.WhsCode,OITB.ItmsGrpNam,OIGE.DocTime,IGE1.UomCode,IGE1.LineNum,OIGE.Comments FROM OIGE INNER JOIN IGE1 inner join oitm on IGE1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OIGE.DocEntry = IGE1.DocEntry where IGE1.Whscode in (" & NombresAlmacen & ")group by OIGE.DocEntry,OIGE.DocNum,OIGE.DocDate, OIGE.bplid,OIGE.bplname,OIGE.ObjType,IGE1.LineNum,IGE1.UomCode, IGE1.ItemCode,IGE1.Dscription,IGE1.WhsCode,OITB.ItmsGrpNam,OIGE.DocTime,OIGE.Comments"
        ComandoSQL.CommandType = CommandType.Text
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then
                ' Each line costs one extra query and connection for the pieces factor. That
                ' lookup must return a row, since only the first cell of its first row is read.
                dsPiezas = GetPiezasPorUnidadSalidaInvSAPB1(ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("DocEntry"))
                ' The outgoing quantity is the line quantity times pieces, so 3 units with
                ' NumPerMsr 12 give OuQty 36. InQty and Balance are 0, TipoDoc is SPI, CodCaja and
                ' CodApertura are blank, and the line's warehouse fills WhsCode, WhsCodeOrigen and
                ' WhsCodeDestino.
                If ds.Tables(0).Rows(i)("UomCode") = "PZA" Or ds.Tables(0).Rows(i)("UomCode") = "Manual" Then
                    dsHDR.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("Dscription"), 0, ds.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("bplid"), ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "SPI", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("WhsCode"))
                Else
                    dsHDR.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("Dscription"), 0, ds.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("bplid"), ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "SPI", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("WhsCode"))
                End If
            End If
        Next
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Dim ObjJson As String = JsonConvert.SerializeObject(dsHDR)
        Return ObjJson
    End Function
    Private Function AgregarParametrosListaAlm(ByVal Comando As SqlClient.SqlCommand, ByVal Lista As String) As String
        Dim Nombres As New List(Of String)
        If Lista Is Nothing Then Lista = ""
        For Each Parte As String In Lista.Split(","c)
            Dim Valor As String = Parte.Trim()
            If Valor.Length = 0 Then Continue For
            If Valor.Length >= 2 AndAlso Valor.StartsWith("'") AndAlso Valor.EndsWith("'") Then
                Valor = Valor.Substring(1, Valor.Length - 2).Replace("''", "'")
            End If
            ' Names are numbered by the count of kept entries, so skipped blanks leave no gaps in
            ' the numbering.
            Dim Nombre As String = "@Alm" & Nombres.Count.ToString()
            Comando.Parameters.Add(Nombre, SqlDbType.NVarChar).Value = Valor
            Nombres.Add(Nombre)
        Next
        ' Nothing or an all-blank list returns an empty string and adds no parameters.
        Return String.Join(",", Nombres)
    End Function
    ''' <summary>
    ''' Takes no arguments, so it checks every entry of the user table. The result is one table with
    ''' DocEntry and WhsCode columns.
    ''' </summary>
    <WebMethod(Description:="Carga las salidas de inventario NO correspondiente a ninguna tienda de sap")>
    Public Function GetSalidaInventarioIntegradorNOCorespondientes() As System.Data.DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ' Picks issues listed in @NORVALOR_SALIDAINV whose lines have a blank or null U_IP_POS, or
        ' no warehouse. The left joins keep lines with no matching warehouse or branch row, so
        ' they still reach the where clause. The grouping returns each document and warehouse pair
        ' once.
        ComandoSQL.CommandText = "select DocEntry, IGE1.WhsCode from IGE1 inner join [dbo].[@NORVALOR_SALIDAINV] on DocEntry=[dbo].[@NORVALOR_SALIDAINV].Code 
                                Left Join Owhs on Owhs.WhsCode = IGE1.WhsCode 
                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid 
                                where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_SALIDAINV].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_SALIDAINV].Code) or (IGE1.WhsCode is null and DocEntry=[dbo].[@NORVALOR_SALIDAINV].Code)
                                group by DocEntry,IGE1.WhsCode"
        ComandoSQL.CommandType = CommandType.Text
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Return ds
    End Function
#End Region
#Region "Transferencia de Mercancias"
#Region "Orden de transferencia"
    ''' <summary>
    ''' Lists Code and Name from the transfer user table for one branch, matched on U_SUCURSAL. The
    ''' connection is opened and closed by Fill.
    ''' </summary>
    <WebMethod(Description:="Devuelve las transferencias de sap")>
    Public Function GetTransferenciaIntegrador(ByVal BplID As String) As System.Data.DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ComandoSQL.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = BplID
        ComandoSQL.CommandText = "select Code, Name from [@NORVALOR_TRANSFERENCIA] where U_SUCURSAL=@Sucursal"
        ComandoSQL.CommandType = CommandType.Text
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Returns the lines of one transfer: item, destination warehouse (whscode), origin warehouse
    ''' (FromWhsCod), quantity and line number, as the builder below maps those two warehouse
    ''' columns.
    ''' </summary>
    <WebMethod(Description:="Devuelve los almacenes productos de las transferencias")>
    Public Function GetExistenciaSAPTransferenciaSucursal(ByVal DocEntry As String) As System.Data.DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ComandoSQL.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        ComandoSQL.CommandText = "select itemcode, wtr1.whscode,FromWhsCod,Quantity,LineNum from wtr1 Where Docentry = @Entrada"
        ComandoSQL.CommandType = CommandType.Text
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Runs a select stored procedure on the back-office database with the origin and destination
    ''' codes exactly as given, with no trimming or null check.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los almacene Origen y Destino segun transferencia")>
    Public Function GetAlmacenIntegradorSelectRow(ByVal AlmacenOrigen As String, ByVal AlmacenDestino As String) As System.Data.DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        ComandoSQL.Connection = Conexion
        ComandoSQL.Parameters.Add("@AlmacenOrigen", SqlDbType.NVarChar).Value = AlmacenOrigen
        ComandoSQL.Parameters.Add("@AlmacenDestino", SqlDbType.NVarChar).Value = AlmacenDestino
        ComandoSQL.CommandText = "NORVALOR_SAP_ALMACEN_INTEGRADOR_SelectRow"
        ComandoSQL.CommandType = CommandType.StoredProcedure
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Builds the HDR table for the lines of one transfer that leave warehouse CodAlm, and returns
    ''' it as JSON in the same 20-column layout as the issue builder. The DocNum argument is matched
    ''' against OWTR.DocEntry and is also passed to the pieces lookup, so callers must pass the
    ''' document's entry key.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por compra de SAP B1 - generico")>
    Public Function GetTransferenciaRestaOrigen(ByVal CodAlm As String, ByVal DocNum As String) As String
        Dim Conexion As New SqlClient.SqlConnection
        Dim ComandoSQL As New SqlClient.SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        ' Using As New with several names creates a separate empty DataSet for each one.
        Dim ds, dsHDR, dsPiezas, dsTransferenciaREstaOrigen As New DataSet
        dsHDR.Tables.Add("HDR")
        dsHDR.Tables(0).Columns.Add("ObjType", GetType(String))
        dsHDR.Tables(0).Columns.Add("DocNum", GetType(String))
        dsHDR.Tables(0).Columns.Add("DocDate", GetType(String))
        dsHDR.Tables(0).Columns.Add("ItemCode", GetType(String))
        dsHDR.Tables(0).Columns.Add("Dscription", GetType(String))
        dsHDR.Tables(0).Columns.Add("InQty", GetType(String))
        dsHDR.Tables(0).Columns.Add("OuQty", GetType(String))
        dsHDR.Tables(0).Columns.Add("Balance", GetType(String))

        dsHDR.Tables(0).Columns.Add("WhsCode", GetType(String))
        dsHDR.Tables(0).Columns.Add("bplid", GetType(String))
        dsHDR.Tables(0).Columns.Add("bplname", GetType(String))
        dsHDR.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dsHDR.Tables(0).Columns.Add("DocTime", GetType(String))
        dsHDR.Tables(0).Columns.Add("CodCaja", GetType(String))
        dsHDR.Tables(0).Columns.Add("CodApertura", GetType(String))
        dsHDR.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dsHDR.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dsHDR.Tables(0).Columns.Add("Comments", GetType(String))
        dsHDR.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dsHDR.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))
        Conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        ComandoSQL.Connection = Conexion
        ComandoSQL.Parameters.Add("@CodAlm", SqlDbType.NVarChar).Value = CodAlm
        ComandoSQL.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum
        ' The grouping includes LineNum and CANCELED, so each transfer line gives its own row with
        ' its summed quantity. A CodAlm that matches no line's origin gives an empty HDR table.
        ComandoSQL.CommandText = "SELECT OWTR.DocNum,OWTR.DocDate, OWTR.bplid,OWTR.CANCELED,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,sum(WTR1.Quantity) Quantity,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.DocTime,WTR1.UomCode,WTR1.LineNum,OWTR.Comments FROM OWTR INNER JOIN WTR1 inner join oitm on WTR1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OWTR.DocEntry = WTR1.DocEntry where WTR1.FromWhsCod = @CodAlm and OWTR.DocEntry = @DocNum group by OWTR.DocNum, OWTR.DocDate,OWTR.bplid,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.CANCELED,OWTR.DocTime,WTR1.LineNum,WTR1.UomCode,OWTR.Comments"
        ComandoSQL.CommandType = CommandType.Text
        Adapter.SelectCommand = ComandoSQL
        Adapter.Fill(ds)
        ' The pieces lookup must return at least one row for every line, because only its first
        ' cell is used as the factor.
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then
                dsPiezas = GetPiezasPorUnidadTrasladoSAPB1(ds.Tables(0).Rows(i)("ItemCode"), DocNum)
                ' The sign picks the row kind. A negative line quantity becomes incoming with
                ' TipoDoc ANUT, so -2 units at 6 pieces give InQty 12 and OuQty 0. A zero or
                ' positive quantity becomes outgoing with TipoDoc TM, so 5 units at 6 pieces give
                ' OuQty 30 and InQty 0.
                If ds.Tables(0).Rows(i)("Quantity") < 0 Then
                    If ds.Tables(0).Rows(i)("UomCode") = "PZA" Or ds.Tables(0).Rows(i)("UomCode") = "Manual" Then
                        ' Here WhsCode and WhsCodeOrigen both take FromWhsCod, and WhsCodeDestino
                        ' takes the line's own WhsCode.
                        dsHDR.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("Dscription"), ((ds.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0)) * -1), 0, 0, ds.Tables(0).Rows(i)("FromWhsCod"), _
                                          ds.Tables(0).Rows(i)("bplid"), ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("FromWhsCod"), ds.Tables(0).Rows(i)("WhsCode"))
                    Else
                        dsHDR.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("Dscription"), ((ds.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0)) * -1), 0, 0, ds.Tables(0).Rows(i)("FromWhsCod"), _
                                           ds.Tables(0).Rows(i)("bplid"), ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("FromWhsCod"), ds.Tables(0).Rows(i)("WhsCode"))
                    End If
                Else
                    If ds.Tables(0).Rows(i)("UomCode") = "PZA" Or ds.Tables(0).Rows(i)("UomCode") = "Manual" Then
                        dsHDR.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("Dscription"), 0, ds.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(i)("FromWhsCod"), ds.Tables(0).Rows(i)("bplid"), _
              ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "TM", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("FromWhsCod"), ds.Tables(0).Rows(i)("WhsCode"))
                    Else
                        dsHDR.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("Dscription"), 0, ds.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(i)("FromWhsCod"), ds.Tables(0).Rows(i)("bplid"), _
            ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "TM", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("FromWhsCod"), ds.Tables(0).Rows(i)("WhsCode"))
                    End If
                End If
            End If
        Next
        ' Fill already opened and closed the connection, and these calls release it before the
        ' JSON is produced.
        ComandoSQL.Connection.Close()
        ComandoSQL.Connection.Dispose()
        Dim ObjJson As String = JsonConvert.SerializeObject(dsHDR)
        Return ObjJson
    End Function
#End Region

#End Region
#End Region
#End Region
End Class
