' Exposes web methods that read document lines from the OPDN header and PDN1 line tables, plus two
' marker tables, through the connection string KLKPOS_ConnectionStringSAP, with each method
' building its own connection. Several methods reshape query rows into an HDR table with fixed
' columns. They scale each quantity by NumPerMsr and tag the line EMC or ANU by the header's
' CANCELED flag, then serialize the DataSet to JSON with Newtonsoft. ParametrosLista turns a
' comma-separated warehouse list into numbered SQL parameters for IN clauses, and must run against
' the same command before that command is filled. GetEntradasPorCompraSAPB1 calls
' GetPiezasPorUnidadEntradaSAPB1 once per result row.
Imports System.Web.Services
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Devuelve las entradas de articulos de sap
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas de articulos de sap")> _
    Public Function GetExistenciaSAPEntradaSucursal1(ByVal DocEntry As String) As DataSet
        ' Returns a DataSet, not JSON. Its HDR table holds one row per PDN1 line of the document
        ' given by DocEntry, with ItemCode, WhsCode, scaled Quantity, UomCode and LineNum.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsExistencia As New DataSet
        Dim listItems As New DataSet
        Dim poutside As New DataSet
        ' HDR is built before querying, so a document with no lines still returns the table with
        ' its five columns and no rows.
        listItems.Tables.Add("HDR")
        listItems.Tables(0).Columns.Add("ItemCode", GetType(String))
        listItems.Tables(0).Columns.Add("WhsCode", GetType(String))
        listItems.Tables(0).Columns.Add("Quantity", GetType(String))
        listItems.Tables(0).Columns.Add("UomCode", GetType(String))
        listItems.Tables(0).Columns.Add("LineNum", GetType(Int32))
        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection
        ' A null DocEntry is sent as an empty string, so the query still runs with a value for the
        ' parameter.
        objSqlCommand.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, String.Empty)
        ' Being left joins, the joins to Owhs and Obpl drop no PDN1 line of the document, and none
        ' of their columns is selected.
        objSqlCommand.CommandText = "select itemcode, PDN1.whscode, PDN1.Quantity,PDN1.UomCode,PDN1.NumPerMsr,PDN1.LineNum  from PDN1 Left Join Owhs on Owhs.WhsCode = PDN1.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid Where Docentry = @DocEntry"
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed here.
        objSqlDataAdapter.Fill(dsExistencia)

        If dsExistencia.Tables.Count > 0 Then

            For i As Integer = 0 To (dsExistencia.Tables(0).Rows.Count - 1)
                If dsExistencia.Tables(0).Rows.Count > 0 Then

                    ' Both branches add the same values, so the unit code is copied but does not
                    ' change the row. For example, Quantity 3 with NumPerMsr 12 gives 36, stored
                    ' as text because the column is String.
                    If (dsExistencia.Tables(0).Rows(i)("UomCode") = "PZA" Or dsExistencia.Tables(0).Rows(i)("UomCode") = "Manual") Then
                        listItems.Tables(0).Rows.Add(dsExistencia.Tables(0).Rows(i)("ItemCode"), dsExistencia.Tables(0).Rows(i)("WhsCode"), dsExistencia.Tables(0).Rows(i)("Quantity") * dsExistencia.Tables(0).Rows(i)("NumPerMsr"), dsExistencia.Tables(0).Rows(i)("UomCode"), dsExistencia.Tables(0).Rows(i)("LineNum"))
                    Else
                        listItems.Tables(0).Rows.Add(dsExistencia.Tables(0).Rows(i)("ItemCode"), dsExistencia.Tables(0).Rows(i)("WhsCode"), dsExistencia.Tables(0).Rows(i)("Quantity") * dsExistencia.Tables(0).Rows(i)("NumPerMsr"), dsExistencia.Tables(0).Rows(i)("UomCode"), dsExistencia.Tables(0).Rows(i)("LineNum"))
                    End If

                End If
            Next
        Else
            ' This is reached only when Fill produced no table. Returning here skips the Close and
            ' Dispose below.
            Return listItems
        End If


        ' Fill has already closed the connection, so these calls only release it.
        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        Return listItems

    End Function

    ''' <summary>
    ''' Devuelve DataSet con las Entradas de mercancia por compra de SAP B1 - generico
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por compra de SAP B1 - generico")> _
    Public Function GetEntradasPorCompraGenerico(ByVal CodAlm As String, ByVal DocNum As String) As String
        ' For a single document, builds the same HDR movement layout as GetEntradasPorCompraSAPB1
        ' and returns it serialized as JSON. NumPerMsr is taken from each query row rather than
        ' from a second query.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsMoviminetosSAP As New DataSet
        Dim dsPiezas As New DataSet
        Dim listItemstable As New DataSet
        Dim poutside As New DataSet

        ' Rows.Add below fills values by position. Adding, removing or reordering a column here
        ' must be mirrored in every Rows.Add call of this method.
        listItemstable.Tables.Add("HDR")
        listItemstable.Tables(0).Columns.Add("ObjType", GetType(String))
        listItemstable.Tables(0).Columns.Add("DocNum", GetType(String))
        listItemstable.Tables(0).Columns.Add("DocDate", GetType(String))
        listItemstable.Tables(0).Columns.Add("ItemCode", GetType(String))
        listItemstable.Tables(0).Columns.Add("Dscription", GetType(String))
        listItemstable.Tables(0).Columns.Add("InQty", GetType(String))
        listItemstable.Tables(0).Columns.Add("OuQty", GetType(String))
        listItemstable.Tables(0).Columns.Add("Balance", GetType(String))
        listItemstable.Tables(0).Columns.Add("WhsCode", GetType(String))
        listItemstable.Tables(0).Columns.Add("bplid", GetType(String))
        listItemstable.Tables(0).Columns.Add("bplname", GetType(String))
        listItemstable.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        listItemstable.Tables(0).Columns.Add("DocTime", GetType(String))
        listItemstable.Tables(0).Columns.Add("CodCaja", GetType(String))
        listItemstable.Tables(0).Columns.Add("CodApertura", GetType(String))
        listItemstable.Tables(0).Columns.Add("TipoDoc", GetType(String))
        listItemstable.Tables(0).Columns.Add("LineNum", GetType(Int32))
        listItemstable.Tables(0).Columns.Add("Comments", GetType(String))
        listItemstable.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        listItemstable.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection

        ' The value passed as DocNum is compared with OPDN.DocEntry in the query, and a null value
        ' becomes an empty string.
        objSqlCommand.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = If(DocNum, String.Empty)
        ' Summing Quantity while grouping by every other selected column, LineNum included, leaves
        ' one row per document line, ordered by LineNum. CANCELED, UomCode and NumPerMsr are
        ' selected only for the loop below.
        objSqlCommand.CommandText = "SELECT OPDN.DocNum,OPDN.DocDate, OPDN.bplid,opdn.CANCELED,OPDN.bplname,OPDN.ObjType, 
                              PDN1.ItemCode,PDN1.Dscription,sum(PDN1.Quantity) Quantity,PDN1.WhsCode,OITB.ItmsGrpNam,OPDN.DocTime,PDN1.UomCode,PDN1.NumPerMsr,PDN1.LineNum,OPDN.Comments
                              FROM OPDN INNER JOIN PDN1 
                              inner join oitm on pdn1.ItemCode = OITM.ItemCode 
                              inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod 
                              ON opdn.DocEntry = pdn1.DocEntry where OPDN.DocEntry = @DocNum
                              --PDN1.Whscode = @CodAlm and 
                              group by OPDN.DocNum,OPDN.DocDate, OPDN.bplid,OPDN.bplname,OPDN.ObjType, 
                              PDN1.ItemCode,PDN1.Dscription,PDN1.WhsCode,OITB.ItmsGrpNam,opdn.CANCELED,OPDN.DocTime,PDN1.LineNum,PDN1.UomCode,PDN1.NumPerMsr,OPDN.Comments 
                               order by PDN1.LineNum"
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        objSqlDataAdapter.Fill(dsMoviminetosSAP)

        ' With zero result rows the bound is -1, so the loop body never runs and the JSON carries
        ' an HDR table with no rows.
        For i As Integer = 0 To (dsMoviminetosSAP.Tables(0).Rows.Count - 1)

            If dsMoviminetosSAP.Tables(0).Rows.Count > 0 Then

                'entro : O sea esta cancelada

                If (dsMoviminetosSAP.Tables(0).Rows(i)("CANCELED") = "C") Then

                    ' For a cancelled header (CANCELED = "C"), the scaled quantity goes into OuQty
                    ' with InQty 0 and TipoDoc ANU. Both unit-code branches add identical rows.
                    If (dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "PZA" Or dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "Manual") Then
                        ' DocDate passes through FormatoCadena, Balance is always 0, and CodCaja
                        ' and CodApertura are empty. WhsCode fills WhsCode, WhsCodeOrigen and
                        ' WhsCodeDestino alike. For example, Quantity 2 with NumPerMsr 6 gives
                        ' OuQty 12.
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), 0, dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsMoviminetosSAP.Tables(0).Rows(i)("NumPerMsr"), 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "ANU", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    Else
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), 0, dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsMoviminetosSAP.Tables(0).Rows(i)("NumPerMsr"), 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "ANU", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    End If

                Else
                    ' Otherwise the line counts as an entry: InQty gets Quantity times NumPerMsr,
                    ' OuQty is 0 and TipoDoc is EMC. For example, 4 times 1 gives InQty 4.
                    If (dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "PZA" Or dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "Manual") Then
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsMoviminetosSAP.Tables(0).Rows(i)("NumPerMsr"), 0, 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "EMC", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    Else
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsMoviminetosSAP.Tables(0).Rows(i)("NumPerMsr"), 0, 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "EMC", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    End If


                End If
            End If
        Next

        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        ' Newtonsoft writes a DataSet as an object keyed by table name, so the caller receives
        ' {"HDR": [...]} with one object per row.
        Dim POJson As String = JsonConvert.SerializeObject(listItemstable)
        Return POJson

    End Function

    ''' <summary>
    ''' Borra la entrada del integrador
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function BorrarEntradaIntegrador(ByVal DocEntry As String) As String
        ' Deletes the marker row for one receipt from @NORVALOR_ENTRADAS.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsMoviminetosSAP As New DataSet

        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection
        ' The argument is matched against the marker table's Code column and is passed as given.
        objSqlCommand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        objSqlCommand.CommandText = "delete from [@NORVALOR_ENTRADAS] where code = @Entrada"
        objSqlCommand.CommandType = CommandType.Text
        ' The connection is opened explicitly because ExecuteNonQuery, unlike the adapter's Fill,
        ' needs an open connection.
        objSqlCommand.Connection.Open()
        Try
        ' ExecuteNonQuery returns the number of deleted rows. Zero, when no row has that Code,
        ' yields UNSUCCESSFULL, and any positive count yields SUCCESSFULL. An exception reaches
        ' the web-method caller after Finally runs.
        If objSqlCommand.ExecuteNonQuery > 0 Then

            objSqlCommand.Parameters.Clear()
            objSqlCommand.Connection.Close()
            objSqlCommand.Connection.Dispose()

            Return "SUCCESSFULL"
        Else

            objSqlCommand.Parameters.Clear()
            objSqlCommand.Connection.Close()
            objSqlCommand.Connection.Dispose()

            Return "UNSUCCESSFULL"

        End If
        Finally
            ' This runs after either return. Disposing a connection that was already disposed has
            ' no further effect.
            objSqlCommand.Connection.Dispose()
        End Try



    End Function

    ''' <summary>
    ''' Devuelve DataSet con las Anulaciones de SAP B1
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Anulaciones de SAP B1")> _
    Public Function GetAnulacionesSAPB1(ByVal CodAlm As String) As String
        ' Returns JSON of every cancelled, closed document line in the listed warehouses, with
        ' quantities negated. Rows are neither reshaped nor scaled by NumPerMsr.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsMoviminetosSAP As New DataSet

        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection

        ' ParametrosLista runs while this string is built and adds @CodAlm0, @CodAlm1, ... to this
        ' same command. For example, CodAlm "01,02" yields IN (@CodAlm0, @CodAlm1), and an empty
        ' list yields IN (NULL), which matches no row. The sum of Quantity times -1 per group
        ' turns two lines of 5 and 3 for one item and warehouse in a document into a single row
        ' with Quantity -8. TipoDoc is always an empty string.
        objSqlCommand.CommandText = "SELECT OPDN.DocEntry,OPDN.DocNum,OPDN.DocDate, OPDN.bplid,OPDN.bplname,OPDN.VatRegNum,OPDN.ObjType, " & _
                                    "PDN1.ItemCode,PDN1.Dscription,sum((PDN1.Quantity)*(-1)) Quantity,PDN1.WhsCode,OITB.ItmsGrpNam,'' AS TipoDoc FROM OPDN INNER JOIN PDN1 " & _
                                    "inner join oitm on pdn1.ItemCode = OITM.ItemCode " & _
                                    "inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod " & _
                                    "ON opdn.DocEntry = pdn1.DocEntry where PDN1.Whscode in (" & ParametrosLista(objSqlCommand, CodAlm, "CodAlm") & ") AND opdn.canceled = 'C' AND OPDN.DocStatus = 'C' " & _
                                    "group by OPDN.DocEntry,OPDN.DocNum,OPDN.DocDate, OPDN.bplid,OPDN.bplname,OPDN.VatRegNum,OPDN.ObjType, PDN1.ItemCode,PDN1.Dscription,PDN1.WhsCode,OITB.ItmsGrpNam"
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        objSqlDataAdapter.Fill(dsMoviminetosSAP)


        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        ' The filled table keeps the adapter's default name, so the JSON key is Table rather than
        ' HDR.
        Dim POJson As String = JsonConvert.SerializeObject(dsMoviminetosSAP)
        Return POJson

    End Function

    ''' <summary>
    ''' Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")> _
    Public Function GetPiezasPorUnidadEntradaSAPB1(ByVal CodArticulo As String, ByVal DocEntry As String) As DataSet
        ' Returns the NumPerMsr of every PDN1 line for the given item in the given document. An
        ' item on several lines yields several rows, in no order fixed by the query.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsMoviminetosSAP As New DataSet

        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection
        objSqlCommand.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
        ' A null DocEntry becomes an empty string, while CodArticulo is passed as given.
        objSqlCommand.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, String.Empty)
        objSqlCommand.CommandText = "SELECT NumPerMsr from PDN1 where PDN1.ItemCode = @Articulo and PDN1.DocEntry=  @DocEntry "
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        objSqlDataAdapter.Fill(dsMoviminetosSAP)


        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        Return dsMoviminetosSAP

    End Function

    ''' <summary>
    ''' Devuelve DataSet con las Entradas de mercancia por compra de SAP B1
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Entradas de mercancia por compra de SAP B1")> _
    Public Function GetEntradasPorCompraSAPB1(ByVal CodAlm As String) As String
        ' Builds the HDR movement table for every document line in the listed warehouses and
        ' returns it as JSON. The unit factor for each row comes from
        ' GetPiezasPorUnidadEntradaSAPB1 rather than from this query.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsMoviminetosSAP As New DataSet
        Dim dsPiezas As New DataSet
        Dim listItemstable As New DataSet
        Dim poutside As New DataSet

        listItemstable.Tables.Add("HDR")
        listItemstable.Tables(0).Columns.Add("ObjType", GetType(String))
        listItemstable.Tables(0).Columns.Add("DocNum", GetType(String))
        listItemstable.Tables(0).Columns.Add("DocDate", GetType(String))
        listItemstable.Tables(0).Columns.Add("ItemCode", GetType(String))
        listItemstable.Tables(0).Columns.Add("Dscription", GetType(String))
        listItemstable.Tables(0).Columns.Add("InQty", GetType(String))
        listItemstable.Tables(0).Columns.Add("OuQty", GetType(String))
        listItemstable.Tables(0).Columns.Add("Balance", GetType(String))
        listItemstable.Tables(0).Columns.Add("WhsCode", GetType(String))
        listItemstable.Tables(0).Columns.Add("bplid", GetType(String))
        listItemstable.Tables(0).Columns.Add("bplname", GetType(String))
        listItemstable.Tables(0).Columns.Add("ItmsGrpNam", GetType(String))
        listItemstable.Tables(0).Columns.Add("DocTime", GetType(String))
        listItemstable.Tables(0).Columns.Add("CodCaja", GetType(String))
        listItemstable.Tables(0).Columns.Add("CodApertura", GetType(String))
        listItemstable.Tables(0).Columns.Add("TipoDoc", GetType(String))
        listItemstable.Tables(0).Columns.Add("LineNum", GetType(Int32))
        listItemstable.Tables(0).Columns.Add("Comments", GetType(String))
        listItemstable.Tables(0).Columns.Add("WhsCodeOrigen", GetType(String))
        listItemstable.Tables(0).Columns.Add("WhsCodeDestino", GetType(String))

        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection

        ' ParametrosLista runs first, adding its parameters to objSqlCommand, and String.Format
        ' then puts the returned names into {0}. Grouping includes DocEntry and LineNum, so each
        ' row is one line of one document. Rows are ordered by LineNum only, across all documents.
        objSqlCommand.CommandText = String.Format("SELECT OPDN.DocEntry,OPDN.DocNum,OPDN.DocDate, OPDN.bplid,opdn.CANCELED,OPDN.bplname,OPDN.ObjType, 
                              PDN1.ItemCode,PDN1.Dscription,sum(PDN1.Quantity) Quantity,PDN1.WhsCode,OITB.ItmsGrpNam,OPDN.DocTime,PDN1.UomCode,PDN1.LineNum,OPDN.Comments 
                              FROM OPDN INNER JOIN PDN1 
                              inner join oitm on pdn1.ItemCode = OITM.ItemCode 
                              inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod 
                              ON opdn.DocEntry = pdn1.DocEntry where PDN1.Whscode in ({0}) 
                              group by OPDN.DocNum,OPDN.DocDate, OPDN.bplid,OPDN.bplname,OPDN.ObjType, 
                              PDN1.ItemCode,PDN1.Dscription,PDN1.WhsCode,OITB.ItmsGrpNam,opdn.CANCELED,OPDN.DocTime,PDN1.LineNum,PDN1.UomCode,OPDN.Comments,OPDN.DocEntry 
                               order by PDN1.LineNum", ParametrosLista(objSqlCommand, CodAlm, "CodAlm"))
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        objSqlDataAdapter.Fill(dsMoviminetosSAP)

        For i As Integer = 0 To (dsMoviminetosSAP.Tables(0).Rows.Count - 1)

            If dsMoviminetosSAP.Tables(0).Rows.Count > 0 Then
                ' Each result row costs one extra database round trip. The row's DocEntry value
                ' is passed as that method's DocEntry argument.
                dsPiezas = GetPiezasPorUnidadEntradaSAPB1(dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), (dsMoviminetosSAP.Tables(0).Rows(i)("DocEntry")))

                'entro : O sea esta cancelada

                If (dsMoviminetosSAP.Tables(0).Rows(i)("CANCELED") = "C") Then

                    ' dsPiezas.Tables(0).Rows(0)(0) is the first NumPerMsr returned for this item
                    ' in this document. Because the row came from that same item and document, at
                    ' least one value exists. Cancelled lines put Quantity times that factor in
                    ' OuQty, with TipoDoc ANU.
                    If (dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "PZA" Or dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "Manual") Then
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), 0, dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "ANU", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    Else
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), 0, dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "ANU", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    End If

                Else
                    ' Non-cancelled lines get InQty equal to Quantity times that factor, OuQty 0
                    ' and TipoDoc EMC. For example, Quantity 10 with factor 24 gives InQty 240.
                    If (dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "PZA" Or dsMoviminetosSAP.Tables(0).Rows(i)("UomCode") = "Manual") Then
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "EMC", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    Else
                        listItemstable.Tables(0).Rows.Add(dsMoviminetosSAP.Tables(0).Rows(i)("ObjType"), dsMoviminetosSAP.Tables(0).Rows(i)("DocNum"), FormatoCadena(dsMoviminetosSAP.Tables(0).Rows(i)("DocDate")), dsMoviminetosSAP.Tables(0).Rows(i)("ItemCode"), dsMoviminetosSAP.Tables(0).Rows(i)("Dscription"), dsMoviminetosSAP.Tables(0).Rows(i)("Quantity") * dsPiezas.Tables(0).Rows(0)(0), 0, 0, dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("bplid"), dsMoviminetosSAP.Tables(0).Rows(i)("bplname"), dsMoviminetosSAP.Tables(0).Rows(i)("ItmsGrpNam"), dsMoviminetosSAP.Tables(0).Rows(i)("DocTime"), "", "", "EMC", dsMoviminetosSAP.Tables(0).Rows(i)("LineNum"), dsMoviminetosSAP.Tables(0).Rows(i)("Comments"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"), dsMoviminetosSAP.Tables(0).Rows(i)("WhsCode"))
                    End If


                End If
            End If
        Next

        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        Dim POJson As String = JsonConvert.SerializeObject(listItemstable)
        Return POJson

    End Function

    ''' <summary>
    ''' Devuelve las entradas de mercancia por compra NO correspondiente a ninguna tienda de sap
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas de mercancia por compra NO correspondiente a ninguna tienda de sap")> _
    Public Function GetEntradaIntegradorNOCorespondientes() As DataSet
        ' Lists receipts marked in @NORVALOR_ENTRADAS whose lines have an empty or null
        ' U_IP_POS, or have no warehouse.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsExistencia As New DataSet
        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection
        ' The inner join keeps only PDN1 lines whose DocEntry appears as a Code in
        ' @NORVALOR_ENTRADAS. Grouping by DocEntry and WhsCode returns one row per document and
        ' warehouse, so three qualifying lines in one warehouse give a single row.
        objSqlCommand.CommandText = "select DocEntry,PDN1.WhsCode from PDN1 inner join [dbo].[@NORVALOR_ENTRADAS] on DocEntry=[dbo].[@NORVALOR_ENTRADAS].Code 
                                Left Join Owhs on Owhs.WhsCode = PDN1.WhsCode 
                                Left Join Obpl On Obpl.BPLId = Owhs.BPLid 
                                where (U_IP_POS='' and DocEntry=[dbo].[@NORVALOR_ENTRADAS].Code) or (U_IP_POS is null and DocEntry=[dbo].[@NORVALOR_ENTRADAS].Code) or (PDN1.WhsCode is null and DocEntry=[dbo].[@NORVALOR_ENTRADAS].Code)
                                group by DocEntry,PDN1.WhsCode"
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        objSqlDataAdapter.Fill(dsExistencia)

        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        Return dsExistencia

    End Function

    ''' <summary>
    ''' Devuelve las entradas por inventario de sap
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas por inventario de sap")> _
    Public Function GetEntradaINVIntegrador(ByVal BplID As String) As DataSet
        ' Lists the Code and Name rows of @NORVALOR_ENTRADAINV whose U_SUCURSAL equals BplID, and
        ' a null BplID is sent as an empty string.
        Dim objSqlConnection As New SqlConnection
        Dim objSqlCommand As New SqlCommand
        Dim objSqlDataAdapter As New SqlDataAdapter
        Dim dsExistencia As New DataSet
        objSqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        objSqlCommand.Connection = objSqlConnection
        objSqlCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = If(BplID, String.Empty)
        objSqlCommand.CommandText = "select Code, Name from [@NORVALOR_ENTRADAINV] where U_SUCURSAL=@Sucursal"
        objSqlCommand.CommandType = CommandType.Text
        objSqlDataAdapter.SelectCommand = objSqlCommand
        objSqlDataAdapter.Fill(dsExistencia)

        objSqlCommand.Connection.Close()
        objSqlCommand.Connection.Dispose()

        Return dsExistencia

    End Function

    Private Shared Function ParametrosLista(ByVal cmd As SqlCommand, ByVal lista As String, ByVal prefijo As String) As String
        Dim nombres As New List(Of String)
        ' A null list is treated as empty, which adds no parameters and returns "NULL".
        Dim texto As String = If(lista, String.Empty)
        Dim i As Integer = 0
        While i < texto.Length
            Dim valor As New System.Text.StringBuilder
            Dim entrecomillado As Boolean = False
            ' Leading whitespace is skipped before each value, so " B2" and "B2" parse alike.
            While i < texto.Length AndAlso Char.IsWhiteSpace(texto(i))
                i += 1
            End While
            ' An N directly before a quote is dropped, as in the N'...' literal form. An N not
            ' followed by a quote stays part of an unquoted value, as in N1.
            If i + 1 < texto.Length AndAlso (texto(i) = "N"c OrElse texto(i) = "n"c) AndAlso texto(i + 1) = "'"c Then
                i += 1
            End If
            ' Inside quotes, commas and spaces are kept literally and a doubled quote becomes one
            ' quote. The value ends at the next single quote, or at the end of the text if none
            ' follows.
            If i < texto.Length AndAlso texto(i) = "'"c Then
                entrecomillado = True
                i += 1
                While i < texto.Length
                    If texto(i) = "'"c Then
                        If i + 1 < texto.Length AndAlso texto(i + 1) = "'"c Then
                            valor.Append("'"c)
                            i += 2
                        Else
                            i += 1
                            Exit While
                        End If
                    Else
                        valor.Append(texto(i))
                        i += 1
                    End If
                End While
                ' Anything between the closing quote and the next comma is discarded, so 'A'x
                ' yields A.
                While i < texto.Length AndAlso texto(i) <> ","c
                    i += 1
                End While
            Else
                ' An unquoted value runs to the next comma or the end of the text and is trimmed
                ' below.
                While i < texto.Length AndAlso texto(i) <> ","c
                    valor.Append(texto(i))
                    i += 1
                End While
            End If
            ' Steps past the comma. At the end of the text this pushes i to or beyond Length,
            ' which ends the outer loop.
            i += 1
            Dim dato As String = If(entrecomillado, valor.ToString(), valor.ToString().Trim())
            ' Empty unquoted entries, as in "A,,B" or a trailing comma, add nothing. A quoted ''
            ' still becomes a parameter holding an empty string.
            If entrecomillado OrElse dato.Length > 0 Then
                ' Using nombres.Count keeps indices consecutive after skipped entries. Each call
                ' starts again at 0, so one command needs a distinct prefix for each call.
                Dim nombre As String = "@" & prefijo & nombres.Count.ToString()
                cmd.Parameters.Add(nombre, SqlDbType.NVarChar).Value = dato
                nombres.Add(nombre)
            End If
        End While
        ' With no values, the caller's SQL becomes IN (NULL), which matches no row, rather than IN
        ' (), which is not valid syntax.
        If nombres.Count = 0 Then
            Return "NULL"
        End If
        Return String.Join(", ", nombres)
    End Function

End Class
