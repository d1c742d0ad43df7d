' Exposes ASMX web methods on Service1 that read and delete rows in a SAP Business One database:
' return documents (ORPD/RPD1), transfer lines (WTR1), and the user tables
' @NORVALOR_TRANSFERENCIA, @NORVALOR_DEVOLUCIONES and @NORVALOR_ENTREGA. Each method builds its
' own connection, command and adapter from KLKPOS_ConnectionStringSAP and shares no other state
' with the others. Most query methods return the raw DataSet to the SOAP caller. The two
' return-listing methods are different: they reshape each return line into a fixed "HDR" table,
' call GetPiezasPorUnidadDevolucionSAPB1 per line to turn document quantities into pieces, and
' return that table serialized by Json.NET. The two delete methods report their outcome as the
' literal strings "SUCCESSFULL" or "UNSUCCESSFULL".
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Imports System.Security.Cryptography.X509Certificates 'libreria para pedir certificado
Imports System.Math
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Elimina las transferencias de la tabla NORVALOR_TRANSFERENCIA")>
    Public Function BorrarTransferenciaIntegrador(ByVal DocEntry As String) As String
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        ' DocEntry is bound as an NVarChar parameter and compared with the user table's code
        ' column, so the caller's text is never spliced into the SQL.
        SQL_Command.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        SQL_Command.CommandText = "delete from [@NORVALOR_TRANSFERENCIA] where code = @Entrada"
        SQL_Command.CommandType = CommandType.Text
        ' The connection is opened by hand because ExecuteNonQuery, unlike SqlDataAdapter.Fill,
        ' does not open a closed connection on its own.
        SQL_Command.Connection.Open()
        Try

        ' ExecuteNonQuery returns the number of deleted rows. A code that is absent or was already
        ' removed gives 0, which takes the "UNSUCCESSFULL" branch rather than raising an error.
        If SQL_Command.ExecuteNonQuery > 0 Then
            SQL_Command.Parameters.Clear()
            SQL_Command.Connection.Close()
            SQL_Command.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            SQL_Command.Parameters.Clear()
            SQL_Command.Connection.Close()
            SQL_Command.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Finally
            ' Finally also runs after either Return, so the connection is released as well when
            ' ExecuteNonQuery throws; the exception then reaches the SOAP caller.
            SQL_Command.Connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the NumPerMsr factor of one item on one transfer document from WTR1. A null DocEntry
    ''' is sent as an empty string. The result holds one row per matching line, so it is empty when
    ''' the item is not on that document.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")>
    Public Function GetPiezasPorUnidadTrasladoSAPB1(ByVal CodArticulo As String, ByVal DocEntry As String) As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        SQL_Command.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
        SQL_Command.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(DocEntry, String.Empty)
        SQL_Command.CommandText = "SELECT NumPerMsr from WTR1 where WTR1.ItemCode = @Articulo and WTR1.DocEntry=  @Entrada "
        SQL_Command.CommandType = CommandType.Text
        SQL_Adapter.SelectCommand = SQL_Command
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed here.
        SQL_Adapter.Fill(DS)

        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS

    End Function

    <WebMethod(Description:="Devuelve las transferencias NO correspondiente a ninguna tienda de sap")>
    Public Function GetTransferenciaIntegradorNOCorespondientes() As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        ' ''----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        ' The inner join keeps only documents present in the user table. The left joins to OWHS
        ' and OBPL keep a line even when no warehouse or branch row matches. A row qualifies when
        ' U_IP_POS is '' or NULL, or the line has no warehouse. GROUP BY collapses repeated lines
        ' into one row per document, destination and origin combination.
        SQL_Command.CommandText = "select Docentry, wtr1.whscode,FromWhsCod from wtr1 inner join [dbo].[@NORVALOR_TRANSFERENCIA] on DocEntry=[dbo].[@NORVALOR_TRANSFERENCIA].Code 
                                Left Join Owhs on Owhs.WhsCode = wtr1.whscode 
                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid 
                                Where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_TRANSFERENCIA].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_TRANSFERENCIA].Code) or (wtr1.whscode is null and DocEntry=[dbo].[@NORVALOR_TRANSFERENCIA].Code) 
                                group by DocEntry,wtr1.whscode,FromWhsCod"
        SQL_Command.CommandType = CommandType.Text


        SQL_Adapter.SelectCommand = SQL_Command
        SQL_Adapter.Fill(DS)
        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS

    End Function

    <WebMethod(Description:="Carga las devoluciones")>
    Public Function GetDevolucionIntegrador(ByVal BplID As String) As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        SQL_Command.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = If(BplID, String.Empty)
        SQL_Command.CommandText = "select Code, Name from [@NORVALOR_DEVOLUCIONES] where U_SUCURSAL=@Sucursal"
        SQL_Command.CommandType = CommandType.Text

        SQL_Adapter.SelectCommand = SQL_Command

        SQL_Adapter.Fill(DS)
        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS
    End Function

    ''' <summary>
    ''' Returns the raw lines of one return document from RPD1: item, warehouse, quantity and line
    ''' number. Quantities are left in the document's unit of measure, with no piece conversion.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetExistenciaSAPDevolucionSucursal(ByVal DocEntry As String) As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '-----se procede a la conexion

        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        SQL_Command.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        SQL_Command.CommandText = "select itemcode, RPD1.whscode, Quantity,LineNum from RPD1 Where Docentry = @Entrada"
        SQL_Command.CommandType = CommandType.Text
        SQL_Adapter.SelectCommand = SQL_Command

        SQL_Adapter.Fill(DS)
        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS

    End Function

    ''' <summary>
    ''' Builds the JSON line list for a single return document identified by DocNum. The CodAlm
    ''' argument plays no part in the query.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Devoluciones en compra de SAP B1")>
    Public Function GetDevolucionesCompraIntegrador(ByVal CodAlm As String, ByVal DocNum As String) As String
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet
        Dim JsonDSPostPiezas As DataSet = New DataSet
        Dim DSPiezas As DataSet = New DataSet
        ' The "HDR" schema is identical to the one in GetDevolucionesCompraSAPB1. Rows.Add below
        ' fills it by position, so column order here must match the argument order there. Only
        ' LineNum is typed Integer; every quantity is stored as a string.
        JsonDSPostPiezas.Tables.Add("HDR")
        JsonDSPostPiezas.Tables(0).Columns.Add("ObjType", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("DocNum", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("DocDate", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("ItemCode", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("Dscription", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("InQty", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("OuQty", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("Balance", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("WhsCode", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("bplid", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("bplname", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("DocTime", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("CodCaja", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("CodApertura", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("TipoDoc", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("LineNum", GetType(Integer))
        JsonDSPostPiezas.Tables(0).Columns.Add("Comments", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))


        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection

        ' DocNum is compared with ORPD.DocEntry, not ORPD.DocNum. Null becomes '', which matches
        ' no document and yields an empty HDR table.
        SQL_Command.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = If(DocNum, String.Empty)
        ' The nested join attaches OITM and OITB to RPD1 before joining to ORPD, so lines whose
        ' item or item group is missing are dropped. Because LineNum is in the GROUP BY, each
        ' document line stays its own row and the sum covers just that line.
        SQL_Command.CommandText = "SELECT ORPD.DocNum,ORPD.DocDate, ORPD.bplid,ORPD.bplname,ORPD.ObjType, RPD1.ItemCode,RPD1.Dscription,sum((RPD1.Quantity)) Quantity,RPD1.WhsCode,OITB.ItmsGrpNam,ORPD.DocTime,rpd1.uomcode,ORPD.Canceled,RPD1.LineNum,ORPD.Comments FROM ORPD INNER JOIN RPD1 inner join oitm on RPD1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON ORPD.DocEntry = RPD1.DocEntry where ORPD.DocEntry = @Documento group by ORPD.DocNum,ORPD.DocDate, ORPD.bplid,ORPD.bplname,ORPD.ObjType,RPD1.LineNum,rpd1.uomcode, RPD1.ItemCode,RPD1.Dscription,RPD1.WhsCode,OITB.ItmsGrpNam,ORPD.DocTime,ORPD.Canceled,ORPD.Comments"
        SQL_Command.CommandType = CommandType.Text
        SQL_Adapter.SelectCommand = SQL_Command


        '-----se rellena el adaptador 
        SQL_Adapter.Fill(DS)

        Dim Tamano1 As Integer

        ' With no rows, Tamano1 is -1, the loop body never runs, and the method returns an HDR
        ' table with no rows.
        Tamano1 = DS.Tables(0).Rows.Count() - 1

        For i = 0 To Tamano1
            If DS.Tables(0).Rows.Count > 0 Then

                ' DocNum is reused as the document key for the per-unit lookup. That lookup
                ' matches it against RPD1.DocEntry, the same key the main query used.
                DSPiezas = GetPiezasPorUnidadDevolucionSAPB1(DS.Tables(0).Rows(i).Item("ItemCode"), DocNum)

                ' DataTable column lookup falls back to a case-insensitive match, so "CANCELED"
                ' and "UomCode" find the query's Canceled and uomcode columns. A Canceled value of
                ' "C" routes the line to TipoDoc "CDVC" with the converted quantity in InQty.
                If DS.Tables(0).Rows(i).Item("CANCELED") = "C" Then
                    If DS.Tables(0).Rows(i).Item("UomCode") = "PZA" Or DS.Tables(0).Rows(i).Item("UomCode") = "Manual" Then
                        ' Converted quantity is Quantity times the first NumPerMsr row of the
                        ' lookup. For example, Quantity 2 with NumPerMsr 6 gives InQty 12, OuQty 0
                        ' and Balance 0. Rows(0) requires the lookup to return at least one row.
                        ' CodCaja and CodApertura are left empty, and the line's WhsCode is also
                        ' written as both origin and destination.
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "CDVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    Else
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "CDVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    End If
                Else
                    If DS.Tables(0).Rows(i).Item("UomCode") = "PZA" Or DS.Tables(0).Rows(i).Item("UomCode") = "Manual" Then
                        ' A line not marked "C" gets TipoDoc "DVC". Its converted quantity goes to
                        ' OuQty, with InQty and Balance at 0; with the same 2 × 6 example, OuQty
                        ' becomes 12.
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), 0, DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "DVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    Else
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), 0, DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "DVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    End If
                End If

            End If

        Next

        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        ' Json.NET writes the DataSet as an object keyed by table name, so the caller receives
        ' {"HDR":[{...row...},...]}, with one object per line added above.
        GetDevolucionesCompraIntegrador = JsonConvert.SerializeObject(JsonDSPostPiezas)

    End Function


    ''' <summary>
    ''' Same contract as BorrarTransferenciaIntegrador, applied to NORVALOR_DEVOLUCIONES.
    ''' </summary>
    <WebMethod(Description:="Elimina las devoluciones de la tabla de usuario NORVALOR_DEVOLUCIONES")>
    Public Function BorrarDevolucionIntegrador(ByVal DocEntry As String) As String
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        SQL_Command.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        ' Only the queue row in @NORVALOR_DEVOLUCIONES is removed; the SAP return in ORPD/RPD1
        ' stays as it is.
        SQL_Command.CommandText = "delete from [@NORVALOR_DEVOLUCIONES] where code = @Entrada"
        SQL_Command.CommandType = CommandType.Text
        SQL_Command.Connection.Open()
        Try

        If SQL_Command.ExecuteNonQuery > 0 Then
            SQL_Command.Parameters.Clear()
            SQL_Command.Connection.Close()
            SQL_Command.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            SQL_Command.Parameters.Clear()
            SQL_Command.Connection.Close()
            SQL_Command.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Finally
            SQL_Command.Connection.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Reads the NumPerMsr factor of one item on one return document from RPD1. Both JSON builders
    ''' read only Rows(0)(0) from this result. So if the item appears on several lines of the same
    ''' document, the first row returned supplies the factor for all of them.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")>
    Public Function GetPiezasPorUnidadDevolucionSAPB1(ByVal CodArticulo As String, ByVal DocEntry As String) As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        SQL_Command.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
        SQL_Command.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(DocEntry, String.Empty)
        SQL_Command.CommandText = "SELECT NumPerMsr from RPD1 where RPD1.ItemCode = @Articulo and RPD1.DocEntry=  @Entrada "
        SQL_Command.CommandType = CommandType.Text
        SQL_Adapter.SelectCommand = SQL_Command
        SQL_Adapter.Fill(DS)

        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS

    End Function

    ''' <summary>
    ''' Builds the same HDR JSON as GetDevolucionesCompraIntegrador, but for every return line whose
    ''' warehouse is in the CodAlm list, across all documents.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Devoluciones en compra de SAP B1")>
    Public Function GetDevolucionesCompraSAPB1(ByVal CodAlm As String) As String
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet
        Dim JsonDSPostPiezas As DataSet = New DataSet
        Dim DSPiezas As DataSet = New DataSet
        JsonDSPostPiezas.Tables.Add("HDR")
        JsonDSPostPiezas.Tables(0).Columns.Add("ObjType", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("DocNum", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("DocDate", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("ItemCode", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("Dscription", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("InQty", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("OuQty", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("Balance", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("WhsCode", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("bplid", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("bplname", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("DocTime", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("CodCaja", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("CodApertura", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("TipoDoc", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("LineNum", GetType(Integer))
        JsonDSPostPiezas.Tables(0).Columns.Add("Comments", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        JsonDSPostPiezas.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))


        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection

        Dim ListaAlmacenes As String = ""
        Dim ContadorAlmacenes As Integer = 0
        ' CodAlm is split into warehouse codes by a regex. It accepts single-quoted values,
        ' optionally prefixed by N, in which '' stands for one quote; it also accepts bare runs
        ' without commas, spaces or quotes. For example, "'01',N'A''B', 03" yields 01, A'B and 03.
        ' A null CodAlm is treated as an empty string.
        For Each Coincidencia As Match In Regex.Matches(If(CodAlm, String.Empty), "N?'((?:[^']|'')*)'|([^,\s']+)")
            Dim NombreParametro As String = "@Almacen" & ContadorAlmacenes
            ' Group 1 succeeds only for the quoted form, so its doubled quotes are collapsed. A
            ' bare token comes through group 2 unchanged.
            Dim ValorAlmacen As String = If(Coincidencia.Groups(1).Success, Coincidencia.Groups(1).Value.Replace("''", "'"), Coincidencia.Groups(2).Value)
            ' Each code becomes its own numbered parameter, @Almacen0, @Almacen1 and so on, so no
            ' warehouse text enters the SQL string.
            SQL_Command.Parameters.Add(NombreParametro, SqlDbType.NVarChar).Value = ValorAlmacen
            If ContadorAlmacenes > 0 Then
                ListaAlmacenes &= ","
            End If
            ' ListaAlmacenes accumulates only parameter names. With the three codes from the
            ' example above, it becomes "@Almacen0,@Almacen1,@Almacen2".
            ListaAlmacenes &= NombreParametro
            ContadorAlmacenes += 1
        Next

        ' Same query shape as the single-document version, but it filters on RPD1.WhsCode and also
        ' selects and groups by DocEntry. That gives one row per line of each matching document
        ' and supplies the key for the per-line piece lookup.
        SQL_Command.CommandText = "SELECT ORPD.DocEntry,ORPD.DocNum,ORPD.DocDate, ORPD.bplid,ORPD.bplname,ORPD.ObjType, RPD1.ItemCode,RPD1.Dscription,sum((RPD1.Quantity)) Quantity,RPD1.WhsCode,OITB.ItmsGrpNam,ORPD.DocTime,rpd1.uomcode,ORPD.Canceled,RPD1.LineNum,ORPD.Comments FROM ORPD INNER JOIN RPD1 inner join oitm on RPD1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON ORPD.DocEntry = RPD1.DocEntry where RPD1.Whscode in (" & ListaAlmacenes & ")group by ORPD.DocEntry,ORPD.DocNum,ORPD.DocDate, ORPD.bplid,ORPD.bplname,ORPD.ObjType,RPD1.LineNum,rpd1.uomcode, RPD1.ItemCode,RPD1.Dscription,RPD1.WhsCode,OITB.ItmsGrpNam,ORPD.DocTime,ORPD.Canceled,ORPD.Comments"
        SQL_Command.CommandType = CommandType.Text
        SQL_Adapter.SelectCommand = SQL_Command


        '-----se rellena el adaptador 
        SQL_Adapter.Fill(DS)

        Dim Tamano1 As Integer

        Tamano1 = DS.Tables(0).Rows.Count() - 1

        For i = 0 To Tamano1
            If DS.Tables(0).Rows.Count > 0 Then

                ' Here the lookup uses each row's own DocEntry, since the result spans many
                ' documents.
                DSPiezas = GetPiezasPorUnidadDevolucionSAPB1(DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("DocEntry"))

                ' The same mapping applies here: "C" leads to CDVC with the converted quantity in
                ' InQty, and anything else leads to DVC with it in OuQty. Quantity is multiplied
                ' by the first NumPerMsr row for that item and document.
                If DS.Tables(0).Rows(i).Item("CANCELED") = "C" Then
                    If DS.Tables(0).Rows(i).Item("UomCode") = "PZA" Or DS.Tables(0).Rows(i).Item("UomCode") = "Manual" Then
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "CDVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    Else
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "CDVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    End If
                Else
                    If DS.Tables(0).Rows(i).Item("UomCode") = "PZA" Or DS.Tables(0).Rows(i).Item("UomCode") = "Manual" Then
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), 0, DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "DVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    Else
                        JsonDSPostPiezas.Tables(0).Rows.Add(DS.Tables(0).Rows(i).Item("ObjType"), DS.Tables(0).Rows(i).Item("DocNum"), FormatoCadena(DS.Tables(0).Rows(i).Item("DocDate")), DS.Tables(0).Rows(i).Item("ItemCode"), DS.Tables(0).Rows(i).Item("Dscription"), 0, DS.Tables(0).Rows(i).Item("Quantity") * DSPiezas.Tables(0).Rows(0)(0), 0, DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("bplid"), DS.Tables(0).Rows(i).Item("bplname"), DS.Tables(0).Rows(i).Item("ItmsGrpNam"), DS.Tables(0).Rows(i).Item("DocTime"), "", "", "DVC", DS.Tables(0).Rows(i).Item("LineNum"), DS.Tables(0).Rows(i).Item("Comments"), DS.Tables(0).Rows(i).Item("WhsCode"), DS.Tables(0).Rows(i).Item("WhsCode"))
                    End If
                End If

            End If

        Next

        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        ' The result is serialized the same way, so callers of both listing methods parse a single
        ' format.
        GetDevolucionesCompraSAPB1 = JsonConvert.SerializeObject(JsonDSPostPiezas)

    End Function

    ''' <summary>
    ''' The result has only DocEntry and the line warehouse, one row per pair. Unlike the transfer
    ''' variant, there is no origin warehouse column.
    ''' </summary>
    <WebMethod(Description:="Carga las devoluciones NO correspondiente a ninguna tienda de sap")>
    Public Function GetDevolucionIntegradorNOCorespondientes() As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        ' Same selection as the transfer query, over return lines pending in NORVALOR_DEVOLUCIONES.
        ' It yields one row per document and warehouse.
        SQL_Command.CommandText = "select Docentry, RPD1.whscode from RPD1 inner join [dbo].[@NORVALOR_DEVOLUCIONES] on DocEntry=[dbo].[@NORVALOR_DEVOLUCIONES].Code	
                                Left Join Owhs on Owhs.WhsCode = RPD1.whscode 
                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid 
                                where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_DEVOLUCIONES].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_DEVOLUCIONES].Code) or (RPD1.whscode is null and DocEntry=[dbo].[@NORVALOR_DEVOLUCIONES].Code) 
                                group by DocEntry,RPD1.whscode"
        SQL_Command.CommandType = CommandType.Text


        SQL_Adapter.SelectCommand = SQL_Command
        SQL_Adapter.Fill(DS)
        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS
    End Function

    <WebMethod(Description:="Devuelve las entradas por inventario de sap")>
    Public Function GetEntregaIntegrador() As DataSet
        Dim SQL_Conection As SqlConnection = New SqlConnection
        Dim SQL_Command As SqlCommand = New SqlCommand
        Dim SQL_Adapter As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet

        '----se procede a la conexion
        SQL_Conection.ConnectionString = KLKPOS_ConnectionStringSAP
        SQL_Command.Connection = SQL_Conection
        ' No filter: every pending row in NORVALOR_ENTREGA is returned.
        SQL_Command.CommandText = "select Code, Name from [@NORVALOR_ENTREGA]"
        SQL_Command.CommandType = CommandType.Text


        SQL_Adapter.SelectCommand = SQL_Command
        ' Fill opens and closes the connection itself, so the Close and Dispose calls that follow
        ' only release the connection object.
        SQL_Adapter.Fill(DS)
        SQL_Command.Connection.Close()
        SQL_Command.Connection.Dispose()

        Return DS
    End Function
End Class
