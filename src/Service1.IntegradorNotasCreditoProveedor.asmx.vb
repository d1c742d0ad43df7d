' Exposes SQL Server queries over the ORPC document headers and RPC1 document lines, and over
' several custom tables, as ASMX web methods; two further methods write stock quantities to a
' second database through stored procedures. The two listing methods read document lines, then
' call GetPiezasPorUnidadNotaCreditoProvSAPB1 once per line to scale its quantity by the line's
' NumPerMsr. They reshape each line into a fixed twenty-column table named HDR and return it
' serialized as JSON. Each web method builds its own connection from KLKPOS_ConnectionStringSAP or
' NORVALOR_BACKOFICE_ConnectionString, so no connection or command is shared between calls. The
' two Sincronizar methods take a DataSet with the itemcode, whscode and Quantity columns that
' GetContabilizacionSAP returns and send each of its rows to a stored procedure.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.EnterpriseServices.CompensatingResourceManager
Imports System.Security.Cryptography
Imports System.Web.Script
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Collections.Generic

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function BorrarNCPIntegrador(DocEntry As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn

        cm.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        cm.CommandText = "delete from [@NORVALOR_NCP] where code = @Entrada"
        cm.CommandType = CommandType.Text

        ' ExecuteNonQuery needs an open connection, unlike the adapter-based methods below, so the
        ' connection is opened by hand here.
        cm.Connection.Open()
        Dim modificaciones As Integer
        Try
            modificaciones = cm.ExecuteNonQuery
        Catch
            cm.Connection.Dispose()
            Throw
        End Try
        If modificaciones > 0 Then
            cm.Parameters.Clear()
            cm.Connection.Close()
            cm.Connection.Dispose()

            Return "SUCCESSFULL"
        Else

            cm.Parameters.Clear()
            cm.Connection.Close()
            cm.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If

    End Function

    ''' <summary>
    ''' Returns one document's lines as HDR JSON, filtered by DocEntry; CodAlm is accepted but not
    ''' used by the query. A null DocEntry becomes an empty string, which matches no document and
    ''' yields {"HDR":[]}.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Devoluciones en compra de SAP B1")> _
    Public Function GetNotaCreditoProveedorAuditoriaIntegrador(CodAlm As String, ByVal DocEntry As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet
        Dim dsPiezasUnidad As New DataSet
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        cm.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, "")
        ' The nested join is completed by the final ON, which ties ORPC to RPC1; OITM and OITB
        ' only add the item group name. LineNum is in the GROUP BY, so each result row stands for
        ' one line of the document, and the SUM keeps that line's own quantity.
        cm.CommandText = "SELECT ORPC.DocNum,ORPC.DocDate, ORPC.bplid,ORPC.bplname,ORPC.ObjType, RPC1.ItemCode,RPC1.Dscription,sum((RPC1.Quantity)) Quantity,RPC1.WhsCode,OITB.ItmsGrpNam,ORPC.DocTime,RPC1.uomcode,ORPC.Canceled,RPC1.LineNum,ORPC.Comments FROM ORPC INNER JOIN RPC1 inner join oitm on RPC1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON ORPC.DocEntry = RPC1.DocEntry where ORPC.DocEntry = @DocEntry group by ORPC.DocNum,ORPC.DocDate, ORPC.bplid,ORPC.bplname,ORPC.ObjType,RPC1.LineNum,RPC1.uomcode, RPC1.ItemCode,RPC1.Dscription,RPC1.WhsCode,OITB.ItmsGrpNam,ORPC.DocTime,ORPC.Canceled,ORPC.Comments"
        cm.CommandType = CommandType.Text

        ' The output table is built column by column, so the positional values passed to Rows.Add
        ' later must follow exactly this order: twenty values, with LineNum typed Integer and the
        ' rest String.
        Dim objetos As New DataSet
        objetos.Tables.Add("HDR")

        objetos.Tables(0).Columns.Add("ObjType", GetType(String))
        objetos.Tables(0).Columns.Add("DocNum", GetType(String))
        objetos.Tables(0).Columns.Add("DocDate", GetType(String))
        objetos.Tables(0).Columns.Add("ItemCode", GetType(String))
        objetos.Tables(0).Columns.Add("Dscription", GetType(String))
        objetos.Tables(0).Columns.Add("InQty", GetType(String))
        objetos.Tables(0).Columns.Add("OuQty", GetType(String))
        objetos.Tables(0).Columns.Add("Balance", GetType(String))
        objetos.Tables(0).Columns.Add("WhsCode", GetType(String))
        objetos.Tables(0).Columns.Add("bplid", GetType(String))
        objetos.Tables(0).Columns.Add("bplname", GetType(String))
        objetos.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        objetos.Tables(0).Columns.Add("DocTime", GetType(String))
        objetos.Tables(0).Columns.Add("CodCaja", GetType(String))
        objetos.Tables(0).Columns.Add("CodApertura", GetType(String))
        objetos.Tables(0).Columns.Add("TipoDoc", GetType(String))
        objetos.Tables(0).Columns.Add("LineNum", GetType(Integer))
        objetos.Tables(0).Columns.Add("Comments", GetType(String))
        objetos.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        objetos.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        adap.SelectCommand = cm
        ' Fill opens the closed connection itself and closes it again afterwards.
        adap.Fill(ds)

        Dim Cadena As String
        For I = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then
                ' Each line triggers a separate query on its own connection, so a document with N
                ' lines costs N+1 round trips. The first matching RPC1 row supplies NumPerMsr; an
                ' item repeated on several lines of the same document therefore always uses the
                ' factor of its first line.
                dsPiezasUnidad = GetPiezasPorUnidadNotaCreditoProvSAPB1(ds.Tables(0).Rows(I).Item("ItemCode"), DocEntry)
                ' Canceled documents ("C") put the scaled quantity in InQty and tag the row
                ' "CNCP"; other documents put it in OuQty and tag the row "NCP". In both cases
                ' Balance is 0, CodCaja and CodApertura are empty, and both WhsCodeOrigen and
                ' WhsCodeDestino repeat WhsCode.
                If ds.Tables(0).Rows(I).Item("CANCELED") = "C" Then
                    ' Both arms of this unit test add identical rows, so the unit code has no
                    ' effect on the output. The comparison uses Visual Basic's Or, which evaluates
                    ' both sides.
                    If ds.Tables(0).Rows(I).Item("UomCode") = "PZA" Or ds.Tables(0).Rows(I).Item("UomCode") = "Manual" Then
                        ' The scaled quantity equals Quantity times NumPerMsr; for example, a line
                        ' of 3 units with NumPerMsr 12 gives InQty 36. The product is converted to
                        ' String by the column type.
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "CNCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    Else
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "CNCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    End If
                Else
                    If ds.Tables(0).Rows(I).Item("UomCode") = "PZA" Or ds.Tables(0).Rows(I).Item("UomCode") = "Manual" Then
                        ' Same row shape as the canceled case, but the value positions are
                        ' swapped: InQty is 0 and the scaled quantity lands in OuQty.
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), 0, ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "NCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    Else
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), 0, ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "NCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    End If
                End If

            End If
        Next

        cm.Connection.Close()
        cm.Connection.Dispose()

        ' Newtonsoft serializes a DataSet as an object keyed by table name, so callers receive
        ' {"HDR":[{...}, ...]}.
        Cadena = JsonConvert.SerializeObject(objetos)

        Return Cadena

    End Function

    ''' <summary>
    ''' Returns NumPerMsr for every RPC1 line of the given document that carries the given item.
    ''' Callers read only Tables(0).Rows(0), and the item they pass always comes from that same
    ''' document, so at least one row is returned.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")> _
    Public Function GetPiezasPorUnidadNotaCreditoProvSAPB1(CodArticulo As String, DocEntry As String) As DataSet
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet


        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn

        cm.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
        cm.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, "")
        cm.CommandText = "SELECT NumPerMsr from RPC1 where RPC1.ItemCode = @Articulo and RPC1.DocEntry=  @DocEntry "
        cm.CommandType = CommandType.Text

        adap.SelectCommand = cm
        adap.Fill(ds)


        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Lists document lines for one or more warehouses as HDR JSON, using the same row mapping as
    ''' GetNotaCreditoProveedorAuditoriaIntegrador. Unlike that method, it covers every document
    ''' that has a line in the requested warehouses, and ORPC.DocEntry is added to the SELECT and
    ''' GROUP BY so each line can be matched back to its own document.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Devoluciones en compra de SAP B1")> _
    Public Function GetNotaCreditoProveedorSAPB1(CodAlm As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet
        Dim dsPiezasUnidad As New DataSet
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        ' ParametrosListaAlmacenes runs while this text is built: it adds @CodAlm0, @CodAlm1 and
        ' so on to cm and returns their names, so the IN list holds parameter names and no
        ' warehouse code is written into the SQL text.
        cm.CommandText = "SELECT ORPC.DocEntry,ORPC.DocNum,ORPC.DocDate, ORPC.bplid,ORPC.bplname,ORPC.ObjType, RPC1.ItemCode,RPC1.Dscription,sum((RPC1.Quantity)) Quantity,RPC1.WhsCode,OITB.ItmsGrpNam,ORPC.DocTime,RPC1.uomcode,ORPC.Canceled,RPC1.LineNum,ORPC.Comments FROM ORPC INNER JOIN RPC1 inner join oitm on RPC1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON ORPC.DocEntry = RPC1.DocEntry where RPC1.Whscode in (" & ParametrosListaAlmacenes(cm, CodAlm) & ")group by ORPC.DocEntry,ORPC.DocNum,ORPC.DocDate, ORPC.bplid,ORPC.bplname,ORPC.ObjType,RPC1.LineNum,RPC1.uomcode, RPC1.ItemCode,RPC1.Dscription,RPC1.WhsCode,OITB.ItmsGrpNam,ORPC.DocTime,ORPC.Canceled,ORPC.Comments"
        cm.CommandType = CommandType.Text

        Dim objetos As New DataSet
        objetos.Tables.Add("HDR")

        objetos.Tables(0).Columns.Add("ObjType", GetType(String))
        objetos.Tables(0).Columns.Add("DocNum", GetType(String))
        objetos.Tables(0).Columns.Add("DocDate", GetType(String))
        objetos.Tables(0).Columns.Add("ItemCode", GetType(String))
        objetos.Tables(0).Columns.Add("Dscription", GetType(String))
        objetos.Tables(0).Columns.Add("InQty", GetType(String))
        objetos.Tables(0).Columns.Add("OuQty", GetType(String))
        objetos.Tables(0).Columns.Add("Balance", GetType(String))
        objetos.Tables(0).Columns.Add("WhsCode", GetType(String))
        objetos.Tables(0).Columns.Add("bplid", GetType(String))
        objetos.Tables(0).Columns.Add("bplname", GetType(String))
        objetos.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        objetos.Tables(0).Columns.Add("DocTime", GetType(String))
        objetos.Tables(0).Columns.Add("CodCaja", GetType(String))
        objetos.Tables(0).Columns.Add("CodApertura", GetType(String))
        objetos.Tables(0).Columns.Add("TipoDoc", GetType(String))
        objetos.Tables(0).Columns.Add("LineNum", GetType(Integer))
        objetos.Tables(0).Columns.Add("Comments", GetType(String))
        objetos.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        objetos.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        adap.SelectCommand = cm
        adap.Fill(ds)

        Dim Cadena As String
        For I = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then
                ' The per-line factor lookup uses the line's own DocEntry, because this result
                ' mixes lines from many documents.
                dsPiezasUnidad = GetPiezasPorUnidadNotaCreditoProvSAPB1(ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("DocEntry"))
                If ds.Tables(0).Rows(I).Item("CANCELED") = "C" Then
                    If ds.Tables(0).Rows(I).Item("UomCode") = "PZA" Or ds.Tables(0).Rows(I).Item("UomCode") = "Manual" Then
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "CNCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    Else
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "CNCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    End If
                Else
                    If ds.Tables(0).Rows(I).Item("UomCode") = "PZA" Or ds.Tables(0).Rows(I).Item("UomCode") = "Manual" Then
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), 0, ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "NCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    Else
                        objetos.Tables(0).Rows.Add(ds.Tables(0).Rows(I).Item("ObjType"), ds.Tables(0).Rows(I).Item("DocNum"), FormatoCadena(ds.Tables(0).Rows(I).Item("DocDate")), ds.Tables(0).Rows(I).Item("ItemCode"), ds.Tables(0).Rows(I).Item("Dscription"), 0, ds.Tables(0).Rows(I).Item("Quantity") * dsPiezasUnidad.Tables(0).Rows(0).Item(0), 0, ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("bplid"), ds.Tables(0).Rows(I).Item("bplname"), ds.Tables(0).Rows(I).Item("ItmsGrpNam"), ds.Tables(0).Rows(I).Item("DocTime"), "", "", "NCP", ds.Tables(0).Rows(I).Item("LineNum"), ds.Tables(0).Rows(I).Item("Comments"), ds.Tables(0).Rows(I).Item("WhsCode"), ds.Tables(0).Rows(I).Item("WhsCode"))
                    End If
                End If

            End If
        Next

        cm.Connection.Close()
        cm.Connection.Dispose()

        Cadena = JsonConvert.SerializeObject(objetos)

        Return Cadena

    End Function

    Private Function ParametrosListaAlmacenes(cm As SqlCommand, CodAlm As String) As String
        Dim nombres As New List(Of String)
        Dim partes As String() = If(CodAlm, "").Split(","c)
        For J As Integer = 0 To partes.Length - 1
            Dim valor As String = partes(J).Trim()
            ' Only a value both opened and closed by a single quote is unquoted, and doubled
            ' quotes inside it are collapsed: "'A''B'" becomes A'B. Unquoted values pass through
            ' unchanged after trimming.
            If valor.Length >= 2 AndAlso valor.StartsWith("'") AndAlso valor.EndsWith("'") Then
                valor = valor.Substring(1, valor.Length - 2).Replace("''", "'")
            End If
            ' The index J keeps parameter names unique within the command, so the same command
            ' must not receive a second list.
            Dim nombre As String = "@CodAlm" & J.ToString()
            cm.Parameters.Add(nombre, SqlDbType.NVarChar).Value = valor
            nombres.Add(nombre)
        Next
        Return String.Join(",", nombres)
    End Function

    <WebMethod(Description:="Carga las notas de credito proveedor NO correspondiente a ninguna tienda de sap")> _
    Public Function GetNCPIntegradorNOCorespondientes() As DataSet
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        ' isnull replaces a null warehouse with 0. The GROUP BY collapses several lines of one
        ' document in the same warehouse into a single row.
        cm.CommandText = "select Docentry, isnull(RPC1.whscode,0) whscode from RPC1 inner join [dbo].[@NORVALOR_NCP] on DocEntry=[dbo].[@NORVALOR_NCP].Code " & vbCrLf &
                         "                                Left Join Owhs on Owhs.WhsCode = RPC1.whscode " & vbCrLf &
                         "                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid " & vbCrLf &
                         "                                Where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_NCP].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_NCP].Code) or (RPC1.whscode is null and DocEntry=[dbo].[@NORVALOR_NCP].Code) " & vbCrLf &
                         "                                group by DocEntry,RPC1.whscode "
        cm.CommandType = CommandType.Text

        adap.SelectCommand = cm
        adap.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds


    End Function

    <WebMethod(Description:="Devuelve las entradas por inventario de sap")> _
    Public Function GetEntradaContIntegrador(BplID As String) As DataSet
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet


        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn

        cm.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = If(BplID, "")
        cm.CommandText = "select Code, Name from [@NORVALOR_CONTABILIZACION] where U_SUCURSAL=@Sucursal"
        cm.CommandType = CommandType.Text

        adap.SelectCommand = cm
        adap.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns the IQR1 lines of one document, with DocLineNum renamed to LineNum. The columns
    ''' itemcode, whscode and Quantity are the ones the Sincronizar methods read from their input.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function GetContabilizacionSAP(DocEntry As String) As DataSet
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet


        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn

        cm.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(DocEntry, "")
        cm.CommandText = "select itemcode, IQR1.whscode, Quantity,(IQR1.DocLineNum)LineNum from IQR1 Left Join Owhs on Owhs.WhsCode = IQR1.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid Where Docentry = @Entrada "
        cm.CommandType = CommandType.Text

        adap.SelectCommand = cm
        adap.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function


    ''' <summary>
    ''' Sends each row of Datos.Tables(0) to NORVALOR_POS_InsertOrUpdateExistenciaIntegradorEM on
    ''' one shared open connection. An input with no tables or no rows touches no database and still
    ''' returns "SUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias de SAP B1 con el POS")> _
    Public Function SincronizarExistenciaSAPB1IntegradorContabilizacion(Datos As DataSet) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                ' The connection is opened only once the input has at least one row.
                cm.Connection.Open()

                Try
                For I = 0 To Datos.Tables(0).Rows.Count - 1
                    ' The same command is reused for every row, so its parameters are cleared
                    ' first; otherwise Add would repeat parameter names already present from the
                    ' previous row.
                    cm.Parameters.Clear()
                    cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("itemcode")
                    cm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("whscode")
                    cm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("Quantity")
                    ' SqlDbType.Date stores only the day, so rows synchronized on the same day
                    ' carry identical creation and modification dates.
                    cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorEM"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()

                Next
                Catch
                    ' No transaction wraps the loop, so rows already sent before a failing row
                    ' stay written when the exception is rethrown.
                    cm.Connection.Dispose()
                    Throw
                End Try
            End If
        End If

        ' cm.Connection stays Nothing when the input was empty, because it is assigned only inside
        ' the row checks; this test skips closing a connection that was never set.
        If cm.Connection IsNot Nothing Then
            cm.Connection.Close()
            cm.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function


    ''' <summary>
    ''' Same row-by-row loop as SincronizarExistenciaSAPB1IntegradorContabilizacion, but each row
    ''' goes to NORVALOR_POS_InsertOrUpdateExistenciaIntegradorResta. The input needs the same
    ''' itemcode, whscode and Quantity columns, and an empty input again returns "SUCCESSFULL"
    ''' without touching the database.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias en las trasnferencias")> _
    Public Function SincronizarExistenciaSAPB1IntegradorContabilizacionResta(Datos As DataSet) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                cm.Connection.Open()

                Try
                For I = 0 To Datos.Tables(0).Rows.Count - 1
                    cm.Parameters.Clear()
                    cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("itemcode")
                    cm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("whscode")
                    cm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("Quantity")
                    cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorResta"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()
                Next
                Catch
                    ' A failure disposes the connection and rethrows; rows sent before the failing
                    ' one remain applied.
                    cm.Connection.Dispose()
                    Throw
                End Try
            End If
        End If

        ' The connection is still Nothing for an empty input, so close and dispose run only when a
        ' connection was assigned.
        If cm.Connection IsNot Nothing Then
            cm.Connection.Close()
            cm.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function
End Class
