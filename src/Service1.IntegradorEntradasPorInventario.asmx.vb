' Exposes ASMX web methods that read inventory entry documents (OIGN headers with IGN1 lines) and
' supplier invoice documents (OPCH with PCH1 lines) from the SAP Business One SQL database. They
' also delete marker rows from the user tables @NORVALOR_ENTRADAINV and @NORVALOR_FACTPROVEEDOR.
' Each web method builds its own SqlConnection from KLKPOS_ConnectionStringSAP and its own
' SqlCommand, and no state is shared between calls. The two entry-listing methods flatten lines
' into a fixed 20-column "HDR" table and call GetPiezasPorUnidadEntradaPorInvSAPB1 once per line
' to scale quantities, then return that table as JSON. The supplier invoice path calls
' GetDocumentoBaseFacturaProveedorIntegrador to filter lines based on type 18.
' ParametrosListaPorPrefijo turns a comma-separated warehouse list into named parameters for an IN
' clause.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns item, warehouse, quantity and line number for every IGN1 line of the document whose
    ''' DocEntry equals the argument. The left joins to Owhs and Obpl add no selected columns and
    ''' never remove a line, so lines whose warehouse has no match are still returned.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetExistenciaSAPEntradaPorInventarioSucursal(ByVal DocEntry As String) As DataSet

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon


        ' The value travels as an NVarChar parameter and is never concatenated into the SQL text.
        comando.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry

        comando.CommandText = "select IGN1.ItemCode, IGN1.whscode, IGN1.Quantity,IGN1.LineNum from IGN1 Left Join Owhs on Owhs.WhsCode = IGN1.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid Where IGN1.Docentry = @Entrada "
        comando.CommandType = CommandType.Text

        da.SelectCommand = comando

        ' Fill opens the closed connection itself and closes it when it is done, so no explicit
        ' Open is needed. The Close and Dispose that follow release the connection object.
        da.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Builds the JSON for a single inventory entry document. The DocNum argument is compared with
    ''' OIGN.DocEntry, not with OIGN.DocNum, so callers must pass the internal entry number.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por inventario de SAP B1")>
    Public Function GetEntradasPorInventraioIntegrador(ByVal CodAlm As String, ByVal DocNum As String) As String

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()
        Dim dsResult As New DataSet()
        Dim dsCantidadPorUnidad As New DataSet

        ' The positional Rows.Add calls below depend on this exact column order. Adding or
        ' reordering a column here means changing every Rows.Add in the same way. JSON consumers
        ' see these column names as property names.
        dsResult.Tables.Add("HDR")
        dsResult.Tables(0).Columns.Add("ObjType", GetType(String))
        dsResult.Tables(0).Columns.Add("DocNum", GetType(String))
        dsResult.Tables(0).Columns.Add("DocDate", GetType(String))
        dsResult.Tables(0).Columns.Add("ItemCode", GetType(String))
        dsResult.Tables(0).Columns.Add("Dscription", GetType(String))
        dsResult.Tables(0).Columns.Add("InQty", GetType(String))
        dsResult.Tables(0).Columns.Add("OuQty", GetType(String))
        dsResult.Tables(0).Columns.Add("Balance", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCode", GetType(String))
        dsResult.Tables(0).Columns.Add("bplid", GetType(String))
        dsResult.Tables(0).Columns.Add("bplname", GetType(String))
        dsResult.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dsResult.Tables(0).Columns.Add("DocTime", GetType(String))
        dsResult.Tables(0).Columns.Add("CodCaja", GetType(String))
        dsResult.Tables(0).Columns.Add("CodApertura", GetType(String))
        dsResult.Tables(0).Columns.Add("TipoDoc", GetType(String))
        ' LineNum is the only non-string column, so quantities and dates are stored and serialized
        ' as strings.
        dsResult.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dsResult.Tables(0).Columns.Add("Comments", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon

        comando.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum

        ' Quantity is summed, but the grouping includes LineNum and every other selected column,
        ' so each document line still yields its own row. In the nested join, the final ON ties
        ' OIGN to the IGN1–OITM–OITB group. The inner joins drop any line whose item or item group
        ' is missing.
        comando.CommandText = "SELECT OIGN.DocNum,OIGN.DocDate, OIGN.bplid,OIGN.bplname,OIGN.ObjType, IGN1.ItemCode,IGN1.Dscription,sum(IGN1.Quantity) Quantity,IGN1.WhsCode,OITB.ItmsGrpNam,OIGN.DocTime,IGN1.UomCode,IGN1.LineNum,OIGN.Comments " & _
        "FROM OIGN INNER JOIN IGN1 inner join oitm on ign1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OIGN.DocEntry = IGN1.DocEntry " & _
        "where " & _
        " OIGN.DocEntry = @DocNum " & _
        "group by OIGN.DocNum,OIGN.DocDate, OIGN.bplid,OIGN.bplname,OIGN.ObjType, IGN1.ItemCode,IGN1.Dscription,IGN1.WhsCode,OITB.ItmsGrpNam,OIGN.DocTime,IGN1.LineNum,IGN1.UomCode,OIGN.Comments"

        comando.CommandType = CommandType.Text

        da.SelectCommand = comando
        da.Fill(ds)

        ' Each line triggers one more database round trip for its unit factor, so cost grows
        ' linearly with the number of lines.
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
            If (ds.Tables(0).Rows.Count > 0) Then
                ' The factor lookup uses the method's DocNum argument as the document key, the
                ' same value the main query filtered on, together with the line's item code. Only
                ' Rows(0)(0) is read, so an item that appears on several lines gets the factor of
                ' whichever matching line is returned first. If no row comes back, indexing
                ' Rows(0) throws.
                dsCantidadPorUnidad = GetPiezasPorUnidadEntradaPorInvSAPB1(ds.Tables(0).Rows(i)("ItemCode"), DocNum)

                'comprobar si se debe de cambiar la cantidad
                If ds.Tables(0).Rows(i)("UomCode") = "PZA" Or ds.Tables(0).Rows(i)("UomCode") = "Manual" Then
                    ' Worked example: Quantity 3 with NumPerMsr 12 gives InQty 36. OuQty and
                    ' Balance are 0, CodCaja and CodApertura are empty, and TipoDoc is "EMI". The
                    ' line's WhsCode is copied into both WhsCodeOrigen and WhsCodeDestino. DocDate
                    ' passes through FormatoCadena first.
                    dsResult.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"),
                                ds.Tables(0).Rows(i)("Dscription"), ds.Tables(0).Rows(i)("Quantity") * dsCantidadPorUnidad.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("bplid"),
                                ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "EMI", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("WhsCode"))
                Else
                    dsResult.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"),
                            ds.Tables(0).Rows(i)("Dscription"), ds.Tables(0).Rows(i)("Quantity") * dsCantidadPorUnidad.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("bplid"),
                            ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "EMI", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("WhsCode"))
                End If
            End If

        Next

        ' Fill already closed the connection, so these calls only release it. Any exception raised
        ' inside the loop skips them.
        comando.Connection.Close()
        comando.Connection.Dispose()

        ' Serializing a DataSet produces an object keyed by table name, such as {"HDR":[{...}]}.
        ' When no lines match, the HDR array is empty.
        Dim JsonString As String = JsonConvert.SerializeObject(dsResult)
        Return JsonString
    End Function

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function BorrarEntradaInvIntegrador(ByVal DocEntry As String) As String

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon
        comando.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry

        comando.CommandText = "delete from [@NORVALOR_ENTRADAINV] where code = @Entrada"
        comando.CommandType = CommandType.Text
        ' ExecuteNonQuery, unlike the adapter's Fill, needs an already open connection, which is
        ' why Open is called here.
        comando.Connection.Open()

        Dim rows As Integer

        rows = comando.ExecuteNonQuery()

        ' Both branches clear parameters and release the connection the same way and differ only
        ' in the returned text.
        If (rows > 0) Then
            comando.Parameters.Clear()
            comando.Connection.Close()
            comando.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            comando.Parameters.Clear()
            comando.Connection.Close()
            comando.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
    End Function

    ''' <summary>
    ''' Returns NumPerMsr for every IGN1 line that carries the given item within the given document,
    ''' one row per matching line. The listing methods read only the first cell. Because it is also
    ''' a web method, it can be called directly.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")>
    Public Function GetPiezasPorUnidadEntradaPorInvSAPB1(ByVal CodArticulo As String, ByVal DocEntry As String) As DataSet

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon


        comando.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
        comando.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry

        comando.CommandText = "SELECT NumPerMsr from IGN1 where IGN1.ItemCode = @Articulo and IGN1.DocEntry=  @DocEntry "
        comando.CommandType = CommandType.Text

        da.SelectCommand = comando

        da.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Same output layout as the single-document method, but it selects lines from all documents
    ''' whose line warehouse is in the CodAlm list. DocEntry is added to the select and group by so
    ''' that each line's factor lookup targets its own document.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por inventario de SAP B1")>
    Public Function GetEntradasPorInventraioSAPB1(ByVal CodAlm As String) As String

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()
        Dim dsResult As New DataSet()
        Dim dsCantidadPorUnidad As New DataSet

        dsResult.Tables.Add("HDR")
        dsResult.Tables(0).Columns.Add("ObjType", GetType(String))
        dsResult.Tables(0).Columns.Add("DocNum", GetType(String))
        dsResult.Tables(0).Columns.Add("DocDate", GetType(String))
        dsResult.Tables(0).Columns.Add("ItemCode", GetType(String))
        dsResult.Tables(0).Columns.Add("Dscription", GetType(String))
        dsResult.Tables(0).Columns.Add("InQty", GetType(String))
        dsResult.Tables(0).Columns.Add("OuQty", GetType(String))
        dsResult.Tables(0).Columns.Add("Balance", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCode", GetType(String))
        dsResult.Tables(0).Columns.Add("bplid", GetType(String))
        dsResult.Tables(0).Columns.Add("bplname", GetType(String))
        dsResult.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        dsResult.Tables(0).Columns.Add("DocTime", GetType(String))
        dsResult.Tables(0).Columns.Add("CodCaja", GetType(String))
        dsResult.Tables(0).Columns.Add("CodApertura", GetType(String))
        dsResult.Tables(0).Columns.Add("TipoDoc", GetType(String))
        dsResult.Tables(0).Columns.Add("LineNum", GetType(Integer))
        dsResult.Tables(0).Columns.Add("Comments", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon

        ' Example: CodAlm "'01','02'" adds @Alm0 = 01 and @Alm1 = 02 to comando and returns
        ' "@Alm0,@Alm1", which becomes the IN list below. The parameters must exist on comando
        ' before Fill runs.
        Dim parametrosAlm As String = ParametrosListaPorPrefijo(comando, "@Alm", CodAlm)

        comando.CommandText = "SELECT OIGN.DocEntry,OIGN.DocNum,OIGN.DocDate, OIGN.bplid,OIGN.bplname,OIGN.ObjType, IGN1.ItemCode,IGN1.Dscription,sum(IGN1.Quantity) Quantity,IGN1.WhsCode,OITB.ItmsGrpNam,OIGN.DocTime,IGN1.UomCode,IGN1.LineNum,OIGN.Comments " & _
        "FROM OIGN INNER JOIN IGN1 inner join oitm on ign1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OIGN.DocEntry = IGN1.DocEntry " & _
        "where " & _
        "IGN1.Whscode in (" & parametrosAlm & ")" & _
        "group by OIGN.DocEntry,OIGN.DocNum,OIGN.DocDate, OIGN.bplid,OIGN.bplname,OIGN.ObjType, IGN1.ItemCode,IGN1.Dscription,IGN1.WhsCode,OITB.ItmsGrpNam,OIGN.DocTime,IGN1.LineNum,IGN1.UomCode,OIGN.Comments"

        comando.CommandType = CommandType.Text

        da.SelectCommand = comando
        da.Fill(ds)

        ' One factor query is issued per returned line, and that line may belong to any document
        ' in the listed warehouses.
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
            If (ds.Tables(0).Rows.Count > 0) Then
                ' The DocEntry value of each row is passed as the DocEntry argument of the factor
                ' lookup.
                dsCantidadPorUnidad = GetPiezasPorUnidadEntradaPorInvSAPB1(ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("DocEntry"))

                'comprobar si se debe de cambiar la cantidad
                If ds.Tables(0).Rows(i)("UomCode") = "PZA" Or ds.Tables(0).Rows(i)("UomCode") = "Manual" Then
                    ' Rows from different documents keep their own DocNum, DocDate and LineNum, so
                    ' a consumer can regroup them by document.
                    dsResult.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"),
                                ds.Tables(0).Rows(i)("Dscription"), ds.Tables(0).Rows(i)("Quantity") * dsCantidadPorUnidad.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("bplid"),
                                ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "EMI", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("WhsCode"))
                Else
                    dsResult.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ObjType"), ds.Tables(0).Rows(i)("DocNum"), FormatoCadena(ds.Tables(0).Rows(i)("DocDate")), ds.Tables(0).Rows(i)("ItemCode"),
                            ds.Tables(0).Rows(i)("Dscription"), ds.Tables(0).Rows(i)("Quantity") * dsCantidadPorUnidad.Tables(0).Rows(0)(0), 0, 0, ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("bplid"),
                            ds.Tables(0).Rows(i)("bplname"), ds.Tables(0).Rows(i)("ItmsGrpNam"), ds.Tables(0).Rows(i)("DocTime"), "", "", "EMI", ds.Tables(0).Rows(i)("LineNum"), ds.Tables(0).Rows(i)("Comments"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("WhsCode"))
                End If
            End If

        Next

        comando.Connection.Close()
        comando.Connection.Dispose()

        ' Same JSON shape as the single-document method: one "HDR" array holding lines from every
        ' matching document.
        Dim JsonString As String = JsonConvert.SerializeObject(dsResult)
        Return JsonString
    End Function

    <WebMethod(Description:="Devuelve las entradas por inventario NO correspondiente a ninguna tienda de sap")>
    Public Function GetEntradaINVIntegradorNOCorespondientes() As DataSet

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon

        ' Every OR branch repeats the join condition, so it is the U_IP_POS and whscode tests that
        ' decide which registered documents appear.
        comando.CommandText = "select Docentry, IGN1.whscode from IGN1 inner join [dbo].[@NORVALOR_ENTRADAINV] on DocEntry=[dbo].[@NORVALOR_ENTRADAINV].Code 
                                Left Join Owhs on Owhs.WhsCode = IGN1.WhsCode 
                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid 
                                Where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_ENTRADAINV].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_ENTRADAINV].Code) or (IGN1.whscode is null and DocEntry=[dbo].[@NORVALOR_ENTRADAINV].Code) 
                                group by DocEntry,IGN1.whscode"
        comando.CommandType = CommandType.Text

        da.SelectCommand = comando

        da.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    <WebMethod(Description:="Devuelve las facturas de proveedor de sap")>
    Public Function GetFPIntegrador(ByVal BplID As String) As DataSet

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon

        comando.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = BplID

        comando.CommandText = "select Code, Name from [@NORVALOR_FACTPROVEEDOR] where U_SUCURSAL=@Sucursal"
        comando.CommandType = CommandType.Text

        da.SelectCommand = comando

        da.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function BorrarFPIntegrador(ByVal DocEntry As String) As String

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon
        comando.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry

        comando.CommandText = "delete from [@NORVALOR_FACTPROVEEDOR] where code = @Entrada"
        comando.CommandType = CommandType.Text
        comando.Connection.Open()

        Dim rows As Integer

        rows = comando.ExecuteNonQuery()

        If (rows > 0) Then
            comando.Parameters.Clear()
            comando.Connection.Close()
            comando.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            comando.Parameters.Clear()
            comando.Connection.Close()
            comando.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
    End Function

    ''' <summary>
    ''' Returns item, warehouse, piece quantity, unit and line number for qualifying lines of one
    ''' supplier invoice. Only sellable inventory items qualify, the invoice must have DocSubType
    ''' '--', and each line's BaseType must be -1, 18 or 22.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas de articulos de sap")>
    Public Function GetFacturaProveedorSapSucursal1(ByVal DocEntry As String) As DataSet

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()
        Dim dsCantPorUnidad As New DataSet()
        Dim dsResult As New DataSet()

        dsResult.Tables.Add("HDR")
        dsResult.Tables(0).Columns.Add("ItemCode", GetType(String))
        dsResult.Tables(0).Columns.Add("WhsCode", GetType(String))
        dsResult.Tables(0).Columns.Add("Quantity", GetType(String))
        dsResult.Tables(0).Columns.Add("UomCode", GetType(String))
        dsResult.Tables(0).Columns.Add("LineNum", GetType(Integer))


        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon

        comando.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry

        ' isnull turns a missing item, warehouse, quantity or unit into 0. NumPerMsr, LineNum and
        ' the base fields are not defaulted and can come back as DBNull.
        comando.CommandText = "select isnull(PCH1.itemcode,0) itemcode, isnull(PCH1.whscode,0) whscode, isnull(PCH1.Quantity,0) Quantity,isnull(PCH1.UomCode,0) UomCode,PCH1.NumPerMsr,PCH1.LineNum,PCH1.BaseType,PCH1.BaseEntry,PCH1.BaseLine from PCH1 
inner join OPCH on pch1.DocEntry=opch.DocEntry  
Left Join Owhs on Owhs.WhsCode = PCH1.WhsCode 
Left Join Obpl On Obpl.BPLId = Owhs.BPLid
inner join OITM on PCH1.ItemCode=OITM.ItemCode
Where ((opch.DocEntry = @DocEntry And opch.DocSubType ='--') and (pch1.BaseType=-1 or pch1.BaseType=18 or pch1.BaseType=22)) and (oitm.sellitem='Y' AND oitm.InvntItem='Y') "
        comando.CommandType = CommandType.Text

        da.SelectCommand = comando
        da.Fill(ds)

        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 1
            If (ds.Tables(0).Rows.Count > 0) Then
                ' Lines with BaseType 18 are kept only when the first PCH1 line of their BaseEntry
                ' document has BaseType 18, -1 or 22. Otherwise Continue For drops the line. Lines
                ' with BaseType -1 or 22 skip this lookup and are always kept.
                If ds.Tables(0).Rows(i)("BaseType") = 18 Then
                    Dim bt As Integer = GetDocumentoBaseFacturaProveedorIntegrador(ds.Tables(0).Rows(i)("BaseEntry"))
                    If bt = 18 Or bt = -1 Or bt = 22 Then

                    Else
                        Continue For
                    End If
                End If
                ' PZA or Manual quantities pass through unchanged. Any other unit is scaled by
                ' NumPerMsr, for example 2 × 24 = 48. Reading "ItemCode" finds the query's
                ' "itemcode" column because DataTable name lookup ignores case when only one
                ' column matches.
                If ds.Tables(0).Rows(i)("UomCode") = "PZA" Or ds.Tables(0).Rows(i)("UomCode") = "Manual" Then
                    dsResult.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("Quantity"), ds.Tables(0).Rows(i)("UomCode"), ds.Tables(0).Rows(i)("LineNum"))
                Else
                    dsResult.Tables(0).Rows.Add(ds.Tables(0).Rows(i)("ItemCode"), ds.Tables(0).Rows(i)("WhsCode"), ds.Tables(0).Rows(i)("Quantity") * ds.Tables(0).Rows(i)("NumPerMsr"), ds.Tables(0).Rows(i)("UomCode"), ds.Tables(0).Rows(i)("LineNum"))
                End If

            End If
        Next

        ' The connection is released only after the loop, because the base-type lookups in the
        ' loop use their own separate connections.
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return dsResult
    End Function

    ''' <summary>
    ''' Returns the BaseType of the first PCH1 row found for the given DocEntry. The document must
    ''' have at least one line, or indexing Rows(0) throws. A null BaseType fails the CType
    ''' conversion to Integer.
    ''' </summary>
    <WebMethod(Description:="Devuelve las facturas de proveedores de sap")>
    Public Function GetDocumentoBaseFacturaProveedorIntegrador(ByVal DocEntry As String) As Integer

        Dim consultaSQLCon As SqlConnection = New SqlConnection()
        Dim comando As SqlCommand = New SqlCommand()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As New DataSet()

        consultaSQLCon.ConnectionString = KLKPOS_ConnectionStringSAP
        comando.Connection = consultaSQLCon

        comando.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry

        comando.CommandText = "select BaseType from PCH1 where DocEntry=@DocEntry"
        comando.CommandType = CommandType.Text

        da.SelectCommand = comando

        da.Fill(ds)

        Dim tipoBase As Integer = CType(ds.Tables(0).Rows(0).Item(0), Integer)

        comando.Connection.Close()
        comando.Connection.Dispose()

        Return tipoBase
    End Function

    ''' <summary>
    ''' Splits a comma-separated list into one NVarChar parameter per item on the given command and
    ''' returns the parameter names joined by commas, ready to place inside IN (...).
    ''' </summary>
    Private Function ParametrosListaPorPrefijo(ByVal comando As SqlCommand, ByVal prefijo As String, ByVal lista As String) As String
        ' Every comma splits, even one inside quotes. An empty list still yields one element, so
        ' one parameter with an empty value is added.
        Dim valores As String() = lista.Split(","c)
        Dim nombres(valores.Length - 1) As String
        For i As Integer = 0 To valores.Length - 1
            Dim valor As String = valores(i).Trim()
            ' Surrounding single quotes are removed and doubled quotes are unescaped, so 'B''2'
            ' becomes B'2. A lone quote character is shorter than two and is kept as is.
            If valor.Length >= 2 AndAlso valor.StartsWith("'") AndAlso valor.EndsWith("'") Then
                valor = valor.Substring(1, valor.Length - 2).Replace("''", "'")
            End If
            ' Names are built as prefix plus index, like @Alm0, @Alm1. They are unique only within
            ' one call, so the prefix must not already be used on this command.
            nombres(i) = prefijo & i.ToString()
            comando.Parameters.Add(nombres(i), SqlDbType.NVarChar).Value = valor
        Next
        ' Example: three items with prefix "@Alm" return "@Alm0,@Alm1,@Alm2". The count of
        ' placeholders always equals the number of parameters added.
        Return String.Join(",", nombres)
    End Function

End Class
