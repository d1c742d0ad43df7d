Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports System.Math
Imports System.Web
Imports System.EnterpriseServices

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Contabilizacion integrador"

    ''' <summary>
    ''' Deletes the registration row for one count document from the user table, matched on Code,
    ''' using the SAP database connection. Open runs before the Try, so a connection failure
    ''' propagates as a SOAP error. Errors from the delete itself also propagate, after the Finally
    ''' has disposed the connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function BorrarContabilizacionIntegrador(ByVal DocEntry As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Every method in this file reads or writes through KLKPOS_ConnectionStringSAP, not
        ' through the back-office connection the article methods use.
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' The code is bound as a parameter, so quotes inside DocEntry travel as data and cannot
        ' alter the statement text.
        cmd.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        ' Code in this table holds the count document's DocEntry, as the join in
        ' GetEntradaContIntegradorNOCorespondientes shows.
        cmd.CommandText = "delete from [@NORVALOR_CONTABILIZACION] where code = @Entrada"
        cmd.CommandType = CommandType.Text
        cmd.Connection.Open()
        Try
        ' Zero affected rows, such as an unknown or already deleted code, gives UNSUCCESSFULL. A
        ' second call with the same code therefore never reports success.
        If cmd.ExecuteNonQuery > 0 Then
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
        Finally
            cmd.Connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds JSON rows for one count document. It reads that document's grouped lines, maps each
    ''' into the fixed HDR column layout with TipoDoc CONT, and serializes the table. Nothing is
    ''' caught, so a query error or a failed conversion reaches the caller as a SOAP error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Devoluciones en compra de SAP B1")>
    Public Function GetContabilizacionIntegrador(ByVal CodAlm As String, ByVal DocNum As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet
        ' Column order here fixes the positional order that every Rows.Add below relies on. The
        ' String columns store the numbers as text, so the JSON carries InQty, OuQty and Balance
        ' as strings.
        ds2.Tables.Add("HDR")
        ds2.Tables(0).Columns.Add("ObjType", GetType(String))
        ds2.Tables(0).Columns.Add("DocNum", GetType(String))
        ds2.Tables(0).Columns.Add("DocDate", GetType(String))
        ds2.Tables(0).Columns.Add("ItemCode", GetType(String))
        ds2.Tables(0).Columns.Add("Dscription", GetType(String))
        ds2.Tables(0).Columns.Add("InQty", GetType(String))
        ds2.Tables(0).Columns.Add("OuQty", GetType(String))
        ds2.Tables(0).Columns.Add("Balance", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCode", GetType(String))
        ds2.Tables(0).Columns.Add("bplid", GetType(String))
        ds2.Tables(0).Columns.Add("bplname", GetType(String))
        ds2.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        ds2.Tables(0).Columns.Add("DocTime", GetType(String))
        ds2.Tables(0).Columns.Add("CodCaja", GetType(String))
        ds2.Tables(0).Columns.Add("CodApertura", GetType(String))
        ds2.Tables(0).Columns.Add("TipoDoc", GetType(String))
        ' LineNum is the only column typed Integer, so it serializes as a JSON number while every
        ' other field is a string.
        ds2.Tables(0).Columns.Add("LineNum", GetType(Integer))
        ds2.Tables(0).Columns.Add("Comments", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum
        ' The DocNum argument is compared with OIQR.DocEntry. The final ON belongs to the
        ' OIQR–IQR1 join, and the OITM and OITB inner joins are nested inside it, so lines whose
        ' item or item group has no match are dropped. Grouping includes the line number, so the
        ' sum only folds rows that are identical in every grouped column.
        cmd.CommandText = "SELECT OIQR.DocNum,OIQR.DocDate, OIQR.bplid,OIQR.bplname,OIQR.ObjType, 
                              IQR1.ItemCode,IQR1.ItemName,sum((IQR1.Quantity)) Quantity,IQR1.WhsCode,OITB.ItmsGrpNam,OIQR.DocTime,IQR1.uomcode,(IQR1.DocLineNum)LineNum,OIQR.Comments 
                              FROM OIQR INNER JOIN IQR1 
                              inner join oitm on IQR1.ItemCode = OITM.ItemCode 
                              inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod 
                              ON OIQR.DocEntry = IQR1.DocEntry where OIQR.DocEntry = @DocNum 
                              -- and IQR1.Whscode in ({1})
                              group by OIQR.DocNum,OIQR.DocDate, OIQR.bplid,OIQR.bplname,OIQR.ObjType,IQR1.DocLineNum,IQR1.uomcode, 
                              IQR1.ItemCode,IQR1.ItemName,IQR1.WhsCode,OITB.ItmsGrpNam,OIQR.DocTime,OIQR.Comments"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        ' Fill opens and closes the connection by itself. The Close and Dispose after the loop
        ' therefore act on a connection that is already closed.
        da.Fill(ds)
        ' One HDR row is added per grouped query row, in the order SQL Server returns them. The
        ' query does not fix that order with ORDER BY.
        For j = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then
                ' Positive totals go to InQty. Zero or negative totals go to OuQty with the sign
                ' flipped, so -5 gives InQty 0 and OuQty 5. A zero total still produces a row with
                ' both at 0. Balance is always 0.
                If ((ds.Tables(0).Rows(j)("Quantity") > 0)) Then
                    ' The unit-of-measure test chooses between two Rows.Add calls that pass
                    ' identical values, so PZA, Manual and any other unit produce the same row. No
                    ' quantity is scaled here.
                    If ds.Tables(0).Rows(j)("UomCode") = "PZA" Or ds.Tables(0).Rows(j)("UomCode") = "Manual" Then
                        ' Origin and destination warehouse both repeat the line's WhsCode, and
                        ' TipoDoc is always "CONT".
                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), ds.Tables(0).Rows(j)("Quantity"), 0, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))
                    Else
                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), ds.Tables(0).Rows(j)("Quantity"), 0, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))
                    End If

                Else
                    ' DocDate is converted with FormatoCadena in all four branches, while DocTime
                    ' is copied unchanged.
                    If ds.Tables(0).Rows(j)("UomCode") = "PZA" Or ds.Tables(0).Rows(j)("UomCode") = "Manual" Then

                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), 0, ds.Tables(0).Rows(j)("Quantity") * -1, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))

                    Else

                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), 0, ds.Tables(0).Rows(j)("Quantity") * -1, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))

                    End If
                End If
            End If
        Next j
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        ' Serialized as an object holding one "HDR" array of row objects. With no matching lines
        ' the array is empty.
        Dim Json As String = JsonConvert.SerializeObject(ds2)
        Return Json
    End Function


    ''' <summary>
    ''' Uses the same row mapping as GetContabilizacionIntegrador, but over every count document
    ''' with lines in the warehouses listed in CodAlm. A single call can therefore return many
    ''' documents mixed in one HDR array. CodAlm is a comma-separated list that the helper turns
    ''' into one parameter per code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Devoluciones en compra de SAP B1")>
    Public Function GetContabilizacionIntegradorTodos(ByVal CodAlm As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet
        ' The same 20 columns in the same order as in the single-document method give both methods
        ' JSON of one shape. Any column change must be made in all three copies of this layout in
        ' this file.
        ds2.Tables.Add("HDR")
        ds2.Tables(0).Columns.Add("ObjType", GetType(String))
        ds2.Tables(0).Columns.Add("DocNum", GetType(String))
        ds2.Tables(0).Columns.Add("DocDate", GetType(String))
        ds2.Tables(0).Columns.Add("ItemCode", GetType(String))
        ds2.Tables(0).Columns.Add("Dscription", GetType(String))
        ds2.Tables(0).Columns.Add("InQty", GetType(String))
        ds2.Tables(0).Columns.Add("OuQty", GetType(String))
        ds2.Tables(0).Columns.Add("Balance", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCode", GetType(String))
        ds2.Tables(0).Columns.Add("bplid", GetType(String))
        ds2.Tables(0).Columns.Add("bplname", GetType(String))
        ds2.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        ds2.Tables(0).Columns.Add("DocTime", GetType(String))
        ds2.Tables(0).Columns.Add("CodCaja", GetType(String))
        ds2.Tables(0).Columns.Add("CodApertura", GetType(String))
        ds2.Tables(0).Columns.Add("TipoDoc", GetType(String))
        ds2.Tables(0).Columns.Add("LineNum", GetType(Integer))
        ds2.Tables(0).Columns.Add("Comments", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' For CodAlm "01, '02'" the helper adds @CodAlm0 = 01 and @CodAlm1 = 02, and returns
        ' "@CodAlm0,@CodAlm1" for the IN list. An empty CodAlm still yields one parameter holding
        ' an empty string, and a null CodAlm makes Split throw.
        Dim listaAlmacenes As String = AgregarParametrosListaAlmacenes(cmd, "@CodAlm", CodAlm)
        ' This is the single-document query without a document filter, so it returns every count
        ' posting line in the listed warehouses. Only parameter names from the helper are spliced
        ' into the IN list.
        cmd.CommandText = "SELECT OIQR.DocNum,OIQR.DocDate, OIQR.bplid,OIQR.bplname,OIQR.ObjType, IQR1.ItemCode,IQR1.ItemName,sum((IQR1.Quantity)) Quantity,IQR1.WhsCode,OITB.ItmsGrpNam,OIQR.DocTime,IQR1.uomcode,(IQR1.DocLineNum)LineNum,OIQR.Comments FROM OIQR INNER JOIN IQR1 inner join oitm on IQR1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OIQR.DocEntry = IQR1.DocEntry where IQR1.Whscode in (" & listaAlmacenes & ") group by OIQR.DocNum,OIQR.DocDate, OIQR.bplid,OIQR.bplname,OIQR.ObjType,IQR1.DocLineNum,IQR1.uomcode, IQR1.ItemCode,IQR1.ItemName,IQR1.WhsCode,OITB.ItmsGrpNam,OIQR.DocTime,OIQR.Comments"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        ' Rows from different documents are neither separated nor sorted, so the DocNum on each
        ' row is the only way for the caller to regroup them.
        For j = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then
                If ((ds.Tables(0).Rows(j)("Quantity") > 0)) Then
                    If ds.Tables(0).Rows(j)("UomCode") = "PZA" Or ds.Tables(0).Rows(j)("UomCode") = "Manual" Then
                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), ds.Tables(0).Rows(j)("Quantity"), 0, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))
                    Else
                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), ds.Tables(0).Rows(j)("Quantity"), 0, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))
                    End If

                Else
                    If ds.Tables(0).Rows(j)("UomCode") = "PZA" Or ds.Tables(0).Rows(j)("UomCode") = "Manual" Then

                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), 0, ds.Tables(0).Rows(j)("Quantity") * -1, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))

                    Else

                        ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("ItemName"), 0, ds.Tables(0).Rows(j)("Quantity") * -1, 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "CONT", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))

                    End If
                End If
            End If
        Next j
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Dim Json As String = JsonConvert.SerializeObject(ds2)
        Return Json
    End Function


    Private Shared Function AgregarParametrosListaAlmacenes(ByVal cmd As SqlCommand, ByVal prefijo As String, ByVal lista As String) As String
        Dim nombres As New List(Of String)
        Dim i As Integer = 0
        ' Every entry counts, empty ones included. "A,,B" yields three parameters, the middle one
        ' an empty string, and a trailing comma adds one more empty value.
        For Each parte As String In lista.Split(","c)
            Dim valor As String = parte.Trim()
            ' Codes may arrive bare or as SQL literals: 'A''B' becomes A'B. The length check keeps
            ' a lone quote as the value itself. The split on commas happens before unquoting, so a
            ' comma inside a quoted code still splits it in two.
            If valor.Length >= 2 AndAlso valor.StartsWith("'") AndAlso valor.EndsWith("'") Then
                valor = valor.Substring(1, valor.Length - 2).Replace("''", "'")
            End If
            ' The index grows once per entry, so names stay unique within one call even when two
            ' entries carry the same code.
            Dim nombre As String = prefijo & i.ToString()
            cmd.Parameters.Add(nombre, SqlDbType.NVarChar).Value = valor
            nombres.Add(nombre)
            i += 1
        Next
        ' The returned text holds only the generated names, never the values. SQL Server accepts
        ' at most 2100 parameters per request, which caps how many warehouses one call can list.
        Return String.Join(",", nombres)
    End Function

    ''' <summary>
    ''' Takes no input and returns the raw DataSet. The DocEntry values it returns are codes
    ''' BorrarContabilizacionIntegrador accepts, because both work on the Code column of the same
    ''' registration table. Query errors reach the caller as a SOAP error.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas/salidas por contabilizacion de inventario NO correspondiente a ninguna tienda de sap")>
    Public Function GetEntradaContIntegradorNOCorespondientes() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' Lists each registered count document whose line warehouse is null or whose U_IP_POS is
        ' empty or null. Grouping leaves one row per document and warehouse.
        cmd.CommandText = "select Docentry, IQR1.whscode from IQR1 inner join [dbo].[@NORVALOR_CONTABILIZACION] on DocEntry=[dbo].[@NORVALOR_CONTABILIZACION].Code
                                Left Join Owhs on Owhs.WhsCode = IQR1.WhsCode 
                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid 
                                Where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_CONTABILIZACION].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_CONTABILIZACION].Code) or (IQR1.whscode is null and DocEntry=[dbo].[@NORVALOR_CONTABILIZACION].Code) 
                                group by DocEntry,IQR1.whscode"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        ' Fill opens the closed connection and closes it again itself, so the Close below finds it
        ' already closed.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

#End Region

#Region "Salidas"

    ''' <summary>
    ''' Takes the branch id as text and returns the raw DataSet, without mapping it to the HDR
    ''' layout. Query errors surface to the caller as a SOAP error.
    ''' </summary>
    <WebMethod(Description:="Carga las salidas de inventario")>
    Public Function GetSalidaInventarioIntegrador(ByVal BplID As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' BplID is bound as a parameter rather than concatenated into the statement.
        cmd.Parameters.Add("@BplID", SqlDbType.NVarChar).Value = BplID
        ' Returns only Code and Name of the issue records for one branch, matched on U_SUCURSAL.
        cmd.CommandText = "select Code, Name from [@NORVALOR_SALIDAINV] where U_SUCURSAL=@BplID"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns item, warehouse, quantity and line number for every line of one goods issue, as a
    ''' DataSet rather than JSON.
    ''' </summary>
    <WebMethod(Description:="Devuelve un dataset con las  salidas  de sap")>
    Public Function GetExistenciaSAPSalidasSucursal(ByVal DocEntry As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        ' Returns the document's line quantities unscaled, unlike GetSalidasInventarioIntegrador.
        cmd.CommandText = "select itemcode, whscode, Quantity,LineNum from IGE1 Where Docentry = @Entrada"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Builds the JSON rows for one goods issue. It reads the grouped lines, scales each quantity
    ''' by a per-item value from GetPiezasPorUnidadSalidaInvSAPB1, and emits each line as an
    ''' outgoing movement with TipoDoc SPI. Nothing is caught, so any failure reaches the caller as
    ''' a SOAP error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las salidas de inventario de SAP B1")>
    Public Function GetSalidasInventarioIntegrador(ByVal CodAlm As String, ByVal DocNum As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet
        ' This is the same 20-column HDR layout again, so goods issues and count postings reach
        ' callers in one JSON shape, told apart by TipoDoc.
        ds2.Tables.Add("HDR")
        ds2.Tables(0).Columns.Add("ObjType", GetType(String))
        ds2.Tables(0).Columns.Add("DocNum", GetType(String))
        ds2.Tables(0).Columns.Add("DocDate", GetType(String))
        ds2.Tables(0).Columns.Add("ItemCode", GetType(String))
        ds2.Tables(0).Columns.Add("Dscription", GetType(String))
        ds2.Tables(0).Columns.Add("InQty", GetType(String))
        ds2.Tables(0).Columns.Add("OuQty", GetType(String))
        ds2.Tables(0).Columns.Add("Balance", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCode", GetType(String))
        ds2.Tables(0).Columns.Add("bplid", GetType(String))
        ds2.Tables(0).Columns.Add("bplname", GetType(String))
        ds2.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        ds2.Tables(0).Columns.Add("DocTime", GetType(String))
        ds2.Tables(0).Columns.Add("CodCaja", GetType(String))
        ds2.Tables(0).Columns.Add("CodApertura", GetType(String))
        ds2.Tables(0).Columns.Add("TipoDoc", GetType(String))
        ds2.Tables(0).Columns.Add("LineNum", GetType(Integer))
        ds2.Tables(0).Columns.Add("Comments", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        ds2.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum
        ' The DocNum argument is compared with OIGE.DocEntry. Quantity is summed per line, unit,
        ' item and warehouse group.
        cmd.CommandText = "SELECT OIGE.DocNum,OIGE.DocDate, OIGE.bplid,OIGE.bplname,OIGE.ObjType, IGE1.ItemCode,IGE1.Dscription,sum((IGE1.Quantity)) Quantity,IGE1.WhsCode,OITB.ItmsGrpNam,OIGE.DocTime,IGE1.UomCode,IGE1.LineNum,OIGE.Comments FROM OIGE INNER JOIN IGE1 inner join oitm on IGE1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OIGE.DocEntry = IGE1.DocEntry where OIGE.DocEntry = @DocNum " & " group by OIGE.DocNum,OIGE.DocDate, OIGE.bplid,OIGE.bplname,OIGE.ObjType,IGE1.LineNum,IGE1.UomCode, IGE1.ItemCode,IGE1.Dscription,IGE1.WhsCode,OITB.ItmsGrpNam,OIGE.DocTime,OIGE.Comments"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)

        ' The helper runs once per line, even when one item appears on several lines, so a
        ' document with n grouped lines makes n helper calls. Each call replaces ds3.
        For j = 0 To ds.Tables(0).Rows.Count - 1
            If ds.Tables(0).Rows.Count > 0 Then

                ' ds3 is fetched once per result line. It is passed the DocEntry given to this
                ' method (the DocNum argument). The first cell of its first row scales the
                ' quantity, so if no row comes back, Rows(0) throws and the whole call fails.
                ds3 = GetPiezasPorUnidadSalidaInvSAPB1(ds.Tables(0).Rows(j)("ItemCode"), DocNum)

                ' The PZA/Manual test again chooses between two identical Rows.Add calls, so the
                ' unit code never changes the emitted row.
                If ds.Tables(0).Rows(j)("UomCode") = "PZA" Or ds.Tables(0).Rows(j)("UomCode") = "Manual" Then
                    ' Goods issues always land in OuQty as Quantity times that cell, e.g. 3 × 12 =
                    ' 36. InQty and Balance stay 0 and TipoDoc is "SPI".
                    ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("Dscription"), 0, ds.Tables(0).Rows(j)("Quantity") * ds3.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "SPI", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))
                Else
                    ds2.Tables(0).Rows.Add(ds.Tables(0).Rows(j)("ObjType"), ds.Tables(0).Rows(j)("DocNum"), FormatoCadena(ds.Tables(0).Rows(j)("DocDate")), ds.Tables(0).Rows(j)("ItemCode"), ds.Tables(0).Rows(j)("Dscription"), 0, ds.Tables(0).Rows(j)("Quantity") * ds3.Tables(0).Rows(0)(0), 0, ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("bplid"), ds.Tables(0).Rows(j)("bplname"), ds.Tables(0).Rows(j)("ItmsGrpNam"), ds.Tables(0).Rows(j)("DocTime"), "", "", "SPI", ds.Tables(0).Rows(j)("LineNum"), ds.Tables(0).Rows(j)("Comments"), ds.Tables(0).Rows(j)("WhsCode"), ds.Tables(0).Rows(j)("WhsCode"))
                End If
            End If
        Next j
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Dim Json As String = JsonConvert.SerializeObject(ds2)
        Return Json
    End Function

#End Region
End Class
