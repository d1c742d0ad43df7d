' Exposes web methods that read purchase debit-note lines, a credit-note user table and
' credit-note document lines from one SQL Server database reached through
' KLKPOS_ConnectionStringSAP, and one method that deletes from a debit-note user table. The two
' debit-note readers share one path: a parameterized query fills a raw DataSet, each row is copied
' into a fixed-schema table named HDR, and that DataSet is serialized to a JSON string. The
' remaining methods return the raw DataSet or a status string. Every method builds, uses and
' closes its own connection in local variables, so calls share no state and can come in any order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports System.EnterpriseServices
Imports System.Data.OracleClient
Imports System.Web.Mail
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns the lines of the single debit note whose DocEntry is given, reshaped into the HDR
    ''' table and serialized as JSON.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las facturas de proveedores SAP B1 - generico")>
    Public Function GetNotaDebitoProveedorPorCompraGenerico(ByVal CodAlm As String, ByVal DocEntry As String) As String
        Dim conect As New SqlClient.SqlConnection
        Dim comand As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        ' dts2 holds the output. Rows.Add below fills columns by position, so the order of these
        ' column definitions must stay in step with the order of values in every Rows.Add call.
        Dim dts2 As New DataSet
        Dim dts3 As New DataSet
        Dim dts4 As New DataSet
        dts2.Tables.Add("HDR")
        dts2.Tables(0).Columns.Add("ObjType", GetType(String))
        dts2.Tables(0).Columns.Add("DocNum", GetType(String))
        dts2.Tables(0).Columns.Add("DocDate", GetType(String))
        dts2.Tables(0).Columns.Add("ItemCode", GetType(String))
        dts2.Tables(0).Columns.Add("Dscription", GetType(String))
        dts2.Tables(0).Columns.Add("InQty", GetType(String))
        dts2.Tables(0).Columns.Add("OuQty", GetType(String))
        dts2.Tables(0).Columns.Add("Balance", GetType(String))
        dts2.Tables(0).Columns.Add("WhsCode", GetType(String))
        dts2.Tables(0).Columns.Add("bplid", GetType(String))
        dts2.Tables(0).Columns.Add("bplname", GetType(String))
        dts2.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dts2.Tables(0).Columns.Add("DocTime", GetType(String))
        dts2.Tables(0).Columns.Add("CodCaja", GetType(String))
        dts2.Tables(0).Columns.Add("CodApertura", GetType(String))
        dts2.Tables(0).Columns.Add("TipoDoc", GetType(String))
        ' LineNum is the only integer column. All the other columns are strings, so numeric
        ' quantities and dates are stored in their string form when a row is added.
        dts2.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dts2.Tables(0).Columns.Add("Comments", GetType(String))
        dts2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dts2.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        ' Fill opens the connection itself when it finds it closed and closes it again afterwards,
        ' which is why no explicit Open precedes the query.
        conect.ConnectionString = KLKPOS_ConnectionStringSAP
        comand.Connection = conect
        ' DocEntry travels as an NVarChar parameter rather than being concatenated into the SQL
        ' text, and SQL Server compares it against the document key.
        comand.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry

        ' The nested join binds PCH1, OITM and OITB first, and the trailing ON then links that
        ' group to OPCH. Only rows with DocSubType 'dm' are kept. LineNum is among the grouping
        ' columns, so each document line stays its own row, and Quantity is the sum within that
        ' group.
        comand.CommandText = "SELECT OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType, PCH1.ItemCode,PCH1.Dscription," &
                             "sum((PCH1.Quantity)) Quantity,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,PCH1.uomcode,OPCH.Canceled,PCH1.NumPerMsr,PCH1.LineNum,OPCH.Comments FROM OPCH INNER JOIN PCH1 inner join oitm on PCH1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OPCH.DocEntry = PCH1.DocEntry where OPCH.DocEntry = @DocEntry AND OPCH.DocSubType='dm' group by OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType,PCH1.LineNum,PCH1.uomcode," &
                             " PCH1.ItemCode,PCH1.Dscription,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,OPCH.Canceled,PCH1.NumPerMsr,OPCH.Comments"

        comand.CommandType = CommandType.Text
        adp.SelectCommand = comand
        adp.Fill(dts)
        ' When the query returns no rows the loop body never runs, and the JSON carries an empty
        ' HDR table.
        For i As Integer = 0 To dts.Tables(0).Rows.Count - 1 Step 1
            If dts.Tables(0).Rows.Count > 0 Then
                ' A canceled document ("C") puts the converted quantity in OuQty with TipoDoc
                ' ANUND. Any other puts it in InQty with TipoDoc ND. In both cases Balance is 0,
                ' CodCaja and CodApertura are empty, and WhsCode is copied into WhsCode,
                ' WhsCodeOrigen and WhsCodeDestino.
                If dts.Tables(0).Rows(i)("CANCELED") = "C" Then
                    ' The PZA/Manual test chooses between two Rows.Add calls that pass identical
                    ' values, so the unit code does not change the resulting row.
                    If dts.Tables(0).Rows(i)("UomCode") = "PZA" Or dts.Tables(0).Rows(i)("UomCode") = "Manual" Then
                        ' The quantity is the late-bound product of Quantity and NumPerMsr. For
                        ' example, Quantity 3 with NumPerMsr 12 stores "36" in OuQty and 0 in
                        ' InQty. DocDate passes through FormatoCadena before it is stored.
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), 0, dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ANUND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    Else
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), 0, dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ANUND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    End If

                Else
                    If dts.Tables(0).Rows(i)("UomCode") = "PZA" Or dts.Tables(0).Rows(i)("UomCode") = "Manual" Then
                        ' Same layout as the canceled case, except the product moves to InQty. For
                        ' example, Quantity 2 with NumPerMsr 6 gives InQty "12", OuQty "0" and
                        ' TipoDoc ND.
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    Else
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    End If
                End If

            End If
        Next
        ' Fill has already left the connection closed, so these calls only release it. If Fill
        ' throws, execution never reaches this point.
        comand.Connection.Close()
        comand.Connection.Dispose()
        Dim jsonResult As String
        ' SerializeObject writes a DataSet as an object keyed by table name, so callers receive
        ' {"HDR":[...]} with one JSON object per row.
        jsonResult = JsonConvert.SerializeObject(dts2)
        Return jsonResult
    End Function

    ''' <summary>
    ''' Deletes the row whose code equals DocEntry from the debit-note user table and reports
    ''' through a string whether any row was removed.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function BorrarNDPIntegrador(ByVal DocEntry As String) As String
        Dim conect As New SqlClient.SqlConnection
        Dim comand As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        conect.ConnectionString = KLKPOS_ConnectionStringSAP
        comand.Connection = conect
        comand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        comand.CommandText = "delete from [@NORVALOR_NDEVPROVEEDOR] where code = @Entrada"
        comand.CommandType = CommandType.Text
        ' The connection is opened explicitly because ExecuteNonQuery, unlike Fill, requires an
        ' already open connection.
        comand.Connection.Open()
        Dim salida As Integer
        Try
            ' ExecuteNonQuery returns the number of rows deleted, so a code that matches nothing
            ' yields 0.
            salida = comand.ExecuteNonQuery
        Catch
            ' On a database error the connection is disposed and the original exception is
            ' rethrown to the caller, so no status string is returned in that case.
            comand.Connection.Dispose()
            Throw
        End Try
        ' Any count above zero means success. For example, one deleted row returns SUCCESSFULL,
        ' while an absent code returns UNSUCCESSFULL. Both paths clear the parameters and release
        ' the connection before returning.
        If salida > 0 Then
            comand.Parameters.Clear()
            comand.Connection.Close()
            comand.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            comand.Parameters.Clear()
            comand.Connection.Close()
            comand.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
    End Function

    ''' <summary>
    ''' Returns debit-note lines for every warehouse listed in CodAlm as JSON of the HDR table,
    ''' using the same canceled/ND row mapping as GetNotaDebitoProveedorPorCompraGenerico.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las notas de debito de proveedores SAP B1 - integrador")>
    Public Function GetNotaDebitoProveedorPorCompraIntegrador(ByVal CodAlm As String) As String
        Dim conect As New SqlClient.SqlConnection
        Dim comand As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        Dim dts2 As New DataSet
        Dim dts3 As New DataSet
        Dim dts4 As New DataSet
        dts2.Tables.Add("HDR")
        dts2.Tables(0).Columns.Add("ObjType", GetType(String))
        dts2.Tables(0).Columns.Add("DocNum", GetType(String))
        dts2.Tables(0).Columns.Add("DocDate", GetType(String))
        dts2.Tables(0).Columns.Add("ItemCode", GetType(String))
        dts2.Tables(0).Columns.Add("Dscription", GetType(String))
        dts2.Tables(0).Columns.Add("InQty", GetType(String))
        dts2.Tables(0).Columns.Add("OuQty", GetType(String))
        dts2.Tables(0).Columns.Add("Balance", GetType(String))
        dts2.Tables(0).Columns.Add("WhsCode", GetType(String))
        dts2.Tables(0).Columns.Add("bplid", GetType(String))
        dts2.Tables(0).Columns.Add("bplname", GetType(String))
        dts2.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dts2.Tables(0).Columns.Add("DocTime", GetType(String))
        dts2.Tables(0).Columns.Add("CodCaja", GetType(String))
        dts2.Tables(0).Columns.Add("CodApertura", GetType(String))
        dts2.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dts2.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dts2.Tables(0).Columns.Add("Comments", GetType(String))
        dts2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dts2.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        conect.ConnectionString = KLKPOS_ConnectionStringSAP
        comand.Connection = conect

        ' CodAlm is a comma-separated list, and each entry becomes its own parameter so the IN
        ' list stays parameterized. For example, "'01', '02'" splits into "'01'" and " '02'",
        ' which yields @Alm0='01', @Alm1='02' and IN (@Alm0,@Alm1). An empty CodAlm still produces
        ' one parameter with an empty value.
        Dim almacenes() As String = CodAlm.Split(","c)
        Dim nombresAlm As New List(Of String)
        For j As Integer = 0 To almacenes.Length - 1
            ' Outer spaces are trimmed before the quotes, so "' 01'" becomes " 01" and keeps the
            ' space inside the quotes.
            comand.Parameters.Add("@Alm" & j, SqlDbType.NVarChar).Value = almacenes(j).Trim().Trim("'"c)
            nombresAlm.Add("@Alm" & j)
        Next

        ' This query differs from the generic one in three ways. It filters by the parameterized
        ' warehouse list instead of by DocEntry. It keeps only lines whose BaseType is -1, 18 or
        ' 22. It keeps only items flagged 'Y' for both SellItem and InvntItem. Grouping again
        ' keeps each document line separate.
        comand.CommandText = "SELECT OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType, PCH1.ItemCode,PCH1.Dscription," &
                             "sum((PCH1.Quantity)) Quantity,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,PCH1.uomcode,OPCH.Canceled,PCH1.NumPerMsr,PCH1.LineNum,OPCH.Comments FROM OPCH INNER JOIN PCH1 inner join oitm on PCH1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OPCH.DocEntry = PCH1.DocEntry where PCH1.Whscode in (" & String.Join(",", nombresAlm) & ")  AND OPCH.DocSubType='dm' and (pch1.BaseType=-1 or pch1.BaseType=18 or pch1.BaseType=22) AND OITM.SellItem='Y' AND OITM.InvntItem='Y' group by OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType,PCH1.LineNum,PCH1.uomcode," &
                             " PCH1.ItemCode,PCH1.Dscription,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,OPCH.Canceled,PCH1.NumPerMsr,OPCH.Comments"

        comand.CommandType = CommandType.Text
        adp.SelectCommand = comand
        adp.Fill(dts)
        For i As Integer = 0 To dts.Tables(0).Rows.Count - 1 Step 1
            If dts.Tables(0).Rows.Count > 0 Then
                ' Rows are mapped exactly as in the generic method: canceled documents put the
                ' quantity in OuQty with ANUND, all others put it in InQty with ND.
                If dts.Tables(0).Rows(i)("CANCELED") = "C" Then
                    If dts.Tables(0).Rows(i)("UomCode") = "PZA" Or dts.Tables(0).Rows(i)("UomCode") = "Manual" Then
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), 0, dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ANUND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    Else
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), 0, dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ANUND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    End If

                Else
                    If dts.Tables(0).Rows(i)("UomCode") = "PZA" Or dts.Tables(0).Rows(i)("UomCode") = "Manual" Then
                        ' For a non-canceled line, Quantity 4 with NumPerMsr 1 gives InQty "4" and
                        ' OuQty "0".
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    Else
                        dts2.Tables(0).Rows.Add(dts.Tables(0).Rows(i)("ObjType"), dts.Tables(0).Rows(i)("DocNum"), FormatoCadena(dts.Tables(0).Rows(i)("DocDate")),
                                                    dts.Tables(0).Rows(i)("ItemCode"), dts.Tables(0).Rows(i)("Dscription"), dts.Tables(0).Rows(i)("Quantity") * dts.Tables(0).Rows(i)("NumPerMsr"), 0, 0, dts.Tables(0).Rows(i)("WhsCode"),
                                                    dts.Tables(0).Rows(i)("bplid"), dts.Tables(0).Rows(i)("bplname"), dts.Tables(0).Rows(i)("ItmsGrpNam"), dts.Tables(0).Rows(i)("DocTime"), "", "", "ND",
                                                    dts.Tables(0).Rows(i)("LineNum"), dts.Tables(0).Rows(i)("Comments"), dts.Tables(0).Rows(i)("WhsCode"), dts.Tables(0).Rows(i)("WhsCode"))
                    End If
                End If

            End If
        Next
        ' Fill has already closed the connection, so these calls only release it before the result
        ' is serialized.
        comand.Connection.Close()
        comand.Connection.Dispose()
        Dim jsonResult As String
        jsonResult = JsonConvert.SerializeObject(dts2)
        Return jsonResult
    End Function

    ''' <summary>
    ''' Returns Code and Name from the credit-note user table for one branch by matching U_SUCURSAL
    ''' to BplID. The DataSet is returned unchanged, with the adapter's default table name.
    ''' </summary>
    <WebMethod(Description:="Carga las notas de credito proveedor")>
    Public Function GetNCPIntegrador(ByVal BplID As String) As DataSet
        Dim conect As New SqlClient.SqlConnection
        Dim comand As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        conect.ConnectionString = KLKPOS_ConnectionStringSAP
        comand.Connection = conect
        comand.Parameters.Add("@BplID", SqlDbType.NVarChar).Value = BplID
        comand.CommandText = "select Code, Name from [@NORVALOR_NCP] where U_SUCURSAL=@BplID"
        comand.CommandType = CommandType.Text
        adp.SelectCommand = comand
        adp.Fill(dts)
        comand.Connection.Close()
        comand.Connection.Dispose()
        Return (dts)
    End Function
    ''' <summary>
    ''' Returns the item, warehouse, quantity and line number of each line of the credit-note
    ''' document DocEntry, read from RPC1, as a raw DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetExistenciaSAPDevolucionNCPSucursal(ByVal DocEntry As String) As DataSet
        Dim conect As New SqlClient.SqlConnection
        Dim comand As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        conect.ConnectionString = KLKPOS_ConnectionStringSAP
        comand.Connection = conect
        comand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        ' isnull replaces a null itemcode, whscode or Quantity with 0, so callers can see 0 even
        ' in the text fields. LineNum is returned as stored.
        comand.CommandText = "select isnull(itemcode,0) itemcode, isnull(RPC1.whscode,0) whscode, isnull(Quantity,0) Quantity,LineNum from RPC1 Where Docentry = @Entrada"
        comand.CommandType = CommandType.Text
        adp.SelectCommand = comand
        adp.Fill(dts)
        comand.Connection.Close()
        comand.Connection.Dispose()
        ' An unknown DocEntry returns a DataSet whose single table has the columns but no rows.
        Return (dts)
    End Function

End Class
