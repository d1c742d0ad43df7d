' Exposes three web methods that read warehouse transfer lines from the ERP SQL Server database
' and return them as a JSON string. Each method runs one parameterized query that joins transfer
' headers, transfer lines, items and item groups. It then walks the result, gets a per-item
' multiplier from GetPiezasPorUnidadTrasladoSAPB1, and copies each line into a twenty-column table
' named HDR. A negative quantity is tagged ANUT and a zero or positive one TM, and the scaled
' amount goes into InQty or OuQty. The methods differ in which warehouse column they filter on and
' which quantity column a negative line fills.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient

Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Data.OracleClient

Imports Newtonsoft.Json

Imports System.Math
Imports Newtonsoft.Json.Linq


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns transfer lines whose source warehouse is in a comma-separated list. A negative
    ''' quantity is flipped and put in InQty, tagged ANUT; any other quantity goes to OuQty, tagged
    ''' TM. The WhsCode output column carries the source warehouse, not the destination.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por compra de SAP B1 - generico")>
    Public Function GetTransferenciaRestaOrigenTodos(ByVal CodAlm As String) As String
        Dim conexion As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Dt As New DataSet
        Dim DtPrecios As New DataSet

        ' Output table. Its column order must match the positional values passed to Rows.Add
        ' below, because Rows.Add assigns values by position. LineNum is the only non-string
        ' column, so numeric quantities are stored as text.
        Dim dtdatos As New DataSet


        dtdatos.Tables.Add("HDR")
        dtdatos.Tables(0).Columns.Add("ObjType", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocNum", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocDate", GetType(String))
        dtdatos.Tables(0).Columns.Add("ItemCode", GetType(String))
        dtdatos.Tables(0).Columns.Add("Dscription", GetType(String))
        dtdatos.Tables(0).Columns.Add("InQty", GetType(String))
        dtdatos.Tables(0).Columns.Add("OuQty", GetType(String))
        dtdatos.Tables(0).Columns.Add("Balance", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCode", GetType(String))
        dtdatos.Tables(0).Columns.Add("bplid", GetType(String))
        dtdatos.Tables(0).Columns.Add("bplname", GetType(String))
        dtdatos.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocTime", GetType(String))
        dtdatos.Tables(0).Columns.Add("CodCaja", GetType(String))
        dtdatos.Tables(0).Columns.Add("CodApertura", GetType(String))
        dtdatos.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dtdatos.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dtdatos.Tables(0).Columns.Add("Comments", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        ' The connection is not opened here. SqlDataAdapter.Fill opens a closed connection for the
        ' duration of the fill and then closes it again.
        conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection() = conexion
        Dim almacenes As New List(Of String)
        ' A null CodAlm becomes an empty string. Splitting it then yields a single empty code, so
        ' the query matches only warehouses whose code is empty.
        For Each alm As String In If(CodAlm, "").Split(","c)
            almacenes.Add("@alm" & almacenes.Count)
            ' Each code gets its own numbered parameter, with surrounding spaces and single quotes
            ' stripped. For example, "01, '02'" yields @alm0 = 01 and @alm1 = 02, and the IN list
            ' becomes (@alm0,@alm1).
            cmd.Parameters.AddWithValue(almacenes(almacenes.Count - 1), alm.Trim().Trim("'"c))
        Next
        ' The final ON clause binds OWTR to the nested join of WTR1, OITM and OITB. Because every
        ' join is INNER, lines whose item or item group has no match are dropped. LineNum is part
        ' of the GROUP BY, so lines of one document are not merged into a single sum. DocEntry is
        ' selected so it can be passed on per row.
        cmd.CommandText = "SELECT OWTR.DocEntry,OWTR.DocNum,OWTR.DocDate, OWTR.bplid,OWTR.CANCELED,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,sum(WTR1.Quantity) Quantity,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.DocTime,WTR1.UomCode,WTR1.LineNum,OWTR.Comments  FROM OWTR INNER JOIN WTR1 inner join oitm on WTR1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OWTR.DocEntry = WTR1.DocEntry where WTR1.FromWhsCod in (" & String.Join(",", almacenes) & ") " _
            & "group by OWTR.DocEntry,OWTR.DocNum, OWTR.DocDate,OWTR.bplid,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.CANCELED,OWTR.DocTime,WTR1.LineNum,WTR1.UomCode,OWTR.Comments "
        cmd.CommandType() = System.Data.CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)

        ' An empty result skips the loop, and the method returns an HDR table with no rows.
        For r As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1

            If ds.Tables(0).Rows.Count > 0 Then


                ' The multiplier is read from the first cell of the first row of the returned set.
                ' That returned set must therefore contain at least one row for every line, or the
                ' indexing below throws.
                Dt = GetPiezasPorUnidadTrasladoSAPB1(ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("DocEntry"))

                ' Quantity is compared late-bound as an Object, so a DBNull value here raises an
                ' error instead of being treated as zero.
                If ds.Tables(0).Rows(r)("Quantity") < 0 Then

                    If ds.Tables(0).Rows(r)("UomCode") = "PZA" Or ds.Tables(0).Rows(r)("UomCode") = "Manual" Then
                        ' Worked example: a Quantity of -3 with a multiplier of 12 gives -3 * 12 *
                        ' -1 = 36, stored in InQty. OuQty and Balance are 0, and CodCaja and
                        ' CodApertura are empty. The source warehouse fills both WhsCode and
                        ' WhsCodeOrigen.
                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0) * -1, 0, 0, ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    Else

                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0) * -1, 0, 0, ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    End If
                Else
                    If ds.Tables(0).Rows(r)("UomCode") = "PZA" Or ds.Tables(0).Rows(r)("UomCode") = "Manual" Then
                        ' Worked example: a Quantity of 5 with a multiplier of 12 gives 60, stored
                        ' in OuQty with InQty left at 0. Zero quantities also take this branch and
                        ' are tagged TM.
                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), 0, ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "TM", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    Else

                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), 0, ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "TM", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))
                    End If
                End If

            End If


        Next


        ' The connection is closed and disposed only after the loop, so the helper calls inside
        ' the loop do not share this connection's state.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Dim JSONString As String
        ' Json.NET writes a DataSet as an object keyed by table name, so callers receive
        ' {"HDR":[...]} with one object per transfer line.
        JSONString = JsonConvert.SerializeObject(dtdatos)

        Return JSONString
    End Function

    ''' <summary>
    ''' Returns the lines of a single transfer document that arrive at one destination warehouse. A
    ''' negative quantity is flipped into OuQty (ANUT), and any other quantity goes to InQty (TM),
    ''' the reverse of GetTransferenciaRestaOrigenTodos.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por compra de SAP B1 - generico")>
    Public Function GetTransferenciaSumaOrigen(ByVal CodAlm As String, ByVal DocNum As String) As String
        Dim conexion As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Dt As New DataSet
        Dim DtPrecios As New DataSet

        Dim dtdatos As New DataSet
        dtdatos.Tables.Add("HDR")
        dtdatos.Tables(0).Columns.Add("ObjType", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocNum", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocDate", GetType(String))
        dtdatos.Tables(0).Columns.Add("ItemCode", GetType(String))
        dtdatos.Tables(0).Columns.Add("Dscription", GetType(String))
        dtdatos.Tables(0).Columns.Add("InQty", GetType(String))
        dtdatos.Tables(0).Columns.Add("OuQty", GetType(String))
        dtdatos.Tables(0).Columns.Add("Balance", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCode", GetType(String))
        dtdatos.Tables(0).Columns.Add("bplid", GetType(String))
        dtdatos.Tables(0).Columns.Add("bplname", GetType(String))
        dtdatos.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocTime", GetType(String))
        dtdatos.Tables(0).Columns.Add("CodCaja", GetType(String))
        dtdatos.Tables(0).Columns.Add("CodApertura", GetType(String))
        dtdatos.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dtdatos.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dtdatos.Tables(0).Columns.Add("Comments", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection() = conexion
        ' Null arguments become empty strings. DocNum is bound to a comparison against
        ' OWTR.DocEntry, so callers must pass the internal entry number rather than the displayed
        ' document number.
        cmd.Parameters.AddWithValue("@CodAlm", If(CodAlm, ""))
        cmd.Parameters.AddWithValue("@DocNum", If(DocNum, ""))
        ' Unlike the list variants, this method filters on the destination column WTR1.WhsCode and
        ' on exactly one document. The GROUP BY uses DocNum, but the WHERE clause already
        ' restricts the result to one DocEntry.
        cmd.CommandText = "SELECT OWTR.DocNum,OWTR.DocDate, OWTR.bplid,OWTR.CANCELED,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,sum(WTR1.Quantity) Quantity,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.DocTime,WTR1.UomCode,WTR1.LineNum,OWTR.Comments FROM OWTR INNER JOIN WTR1 inner join oitm on WTR1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OWTR.DocEntry = WTR1.DocEntry where WTR1.WhsCode = @CodAlm and OWTR.DocEntry = @DocNum " _
            & "group by OWTR.DocNum, OWTR.DocDate,OWTR.bplid,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.CANCELED,OWTR.DocTime,WTR1.LineNum,WTR1.UomCode,OWTR.Comments"
        cmd.CommandType() = System.Data.CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)

        For r As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1

            If ds.Tables(0).Rows.Count > 0 Then


                ' The DocNum argument is passed straight to GetPiezasPorUnidadTrasladoSAPB1.
                ' Because the query filters by DocEntry, it is the same key the list variants read
                ' from the DocEntry column.
                Dt = GetPiezasPorUnidadTrasladoSAPB1(ds.Tables(0).Rows(r)("ItemCode"), DocNum)

                ' Negative lines here reduce the destination warehouse. For example, a Quantity of
                ' -2 with a multiplier of 6 yields 12 in OuQty.
                If ds.Tables(0).Rows(r)("Quantity") < 0 Then

                    If ds.Tables(0).Rows(r)("UomCode") = "PZA" Or ds.Tables(0).Rows(r)("UomCode") = "Manual" Then
                        ' WhsCode in the output is the destination warehouse. The source warehouse
                        ' is still reported separately in WhsCodeOrigen.
                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), 0, ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0) * -1, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    Else

                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), 0, ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0) * -1, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    End If
                Else
                    If ds.Tables(0).Rows(r)("UomCode") = "PZA" Or ds.Tables(0).Rows(r)("UomCode") = "Manual" Then
                        ' Positive lines add stock at the destination. For example, a Quantity of
                        ' 4 with a multiplier of 6 yields 24 in InQty.
                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "TM", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    Else

                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "TM", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))
                    End If
                End If

            End If


        Next


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Dim JSONString As String
        JSONString = JsonConvert.SerializeObject(dtdatos)

        Return JSONString
    End Function


    ''' <summary>
    ''' Same output as GetTransferenciaSumaOrigen, but across all documents whose destination
    ''' warehouse is in a comma-separated list. The multiplier lookup uses each row's own DocEntry.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por compra de SAP B1 - generico")>
    Public Function GetTransferenciaSumaOrigenTodos(ByVal CodAlm As String) As String
        Dim conexion As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Dt As New DataSet
        Dim DtPrecios As New DataSet

        Dim dtdatos As New DataSet
        dtdatos.Tables.Add("HDR")
        dtdatos.Tables(0).Columns.Add("ObjType", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocNum", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocDate", GetType(String))
        dtdatos.Tables(0).Columns.Add("ItemCode", GetType(String))
        dtdatos.Tables(0).Columns.Add("Dscription", GetType(String))
        dtdatos.Tables(0).Columns.Add("InQty", GetType(String))
        dtdatos.Tables(0).Columns.Add("OuQty", GetType(String))
        dtdatos.Tables(0).Columns.Add("Balance", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCode", GetType(String))
        dtdatos.Tables(0).Columns.Add("bplid", GetType(String))
        dtdatos.Tables(0).Columns.Add("bplname", GetType(String))
        dtdatos.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dtdatos.Tables(0).Columns.Add("DocTime", GetType(String))
        dtdatos.Tables(0).Columns.Add("CodCaja", GetType(String))
        dtdatos.Tables(0).Columns.Add("CodApertura", GetType(String))
        dtdatos.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dtdatos.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dtdatos.Tables(0).Columns.Add("Comments", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dtdatos.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        conexion.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection() = conexion
        Dim almacenes As New List(Of String)
        ' The list is parsed exactly as in GetTransferenciaRestaOrigenTodos. Here, though, the
        ' codes are matched against the destination column WTR1.WhsCode.
        For Each alm As String In If(CodAlm, "").Split(","c)
            almacenes.Add("@alm" & almacenes.Count)
            cmd.Parameters.AddWithValue(almacenes(almacenes.Count - 1), alm.Trim().Trim("'"c))
        Next
        ' The closing parenthesis runs directly into "group by" with no space, and SQL Server
        ' accepts this. DocEntry is both selected and grouped so each row can supply its own
        ' document key at the multiplier lookup.
        cmd.CommandText = "SELECT OWTR.DocEntry,OWTR.DocNum,OWTR.DocDate, OWTR.bplid,OWTR.CANCELED,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,sum(WTR1.Quantity) Quantity,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.DocTime,WTR1.UomCode,WTR1.LineNum,OWTR.Comments FROM OWTR INNER JOIN WTR1 inner join oitm on WTR1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OWTR.DocEntry = WTR1.DocEntry where WTR1.WhsCode in (" & String.Join(",", almacenes) & ")" _
            & "group by OWTR.DocEntry,OWTR.DocNum, OWTR.DocDate,OWTR.bplid,OWTR.bplname,OWTR.ObjType, WTR1.ItemCode,WTR1.Dscription,WTR1.FromWhsCod,WTR1.WhsCode,OITB.ItmsGrpNam,OWTR.CANCELED,OWTR.DocTime,WTR1.LineNum,WTR1.UomCode,OWTR.Comments"
        cmd.CommandType() = System.Data.CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)

        For r As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1

            If ds.Tables(0).Rows.Count > 0 Then


                Dt = GetPiezasPorUnidadTrasladoSAPB1(ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("DocEntry"))

                ' The sign rule mirrors GetTransferenciaSumaOrigen. Negative quantities go to
                ' OuQty as ANUT, and zero or positive quantities go to InQty as TM.
                If ds.Tables(0).Rows(r)("Quantity") < 0 Then

                    If ds.Tables(0).Rows(r)("UomCode") = "PZA" Or ds.Tables(0).Rows(r)("UomCode") = "Manual" Then
                        ' With a Quantity of -1 and a multiplier of 24, OuQty becomes 24. The
                        ' destination warehouse fills both WhsCode and WhsCodeDestino.
                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), 0, ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0) * -1, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    Else

                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), 0, ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0) * -1, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "ANUT", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    End If
                Else
                    If ds.Tables(0).Rows(r)("UomCode") = "PZA" Or ds.Tables(0).Rows(r)("UomCode") = "Manual" Then
                        ' With a Quantity of 3 and a multiplier of 24, InQty becomes 72, while
                        ' OuQty and Balance stay 0.
                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "TM", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))

                    Else

                        dtdatos.Tables(0).Rows.Add(ds.Tables(0).Rows(r)("ObjType"), ds.Tables(0).Rows(r)("DocNum"), FormatoCadena(ds.Tables(0).Rows(r)("DocDate")), ds.Tables(0).Rows(r)("ItemCode"), ds.Tables(0).Rows(r)("Dscription"), ds.Tables(0).Rows(r)("Quantity") * Dt.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(r)("WhsCode"), ds.Tables(0).Rows(r)("bplid"), ds.Tables(0).Rows(r)("bplname"), ds.Tables(0).Rows(r)("ItmsGrpNam"), ds.Tables(0).Rows(r)("DocTime"), "", "", "TM", ds.Tables(0).Rows(r)("LineNum"), ds.Tables(0).Rows(r)("Comments"), ds.Tables(0).Rows(r)("FromWhsCod"), ds.Tables(0).Rows(r)("WhsCode"))
                    End If
                End If

            End If


        Next


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Dim JSONString As String
        ' Produces the same {"HDR":[...]} shape as the other two methods, so one client parser can
        ' read all three responses.
        JSONString = JsonConvert.SerializeObject(dtdatos)

        Return JSONString
    End Function

End Class
