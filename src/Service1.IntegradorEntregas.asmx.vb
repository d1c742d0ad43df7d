Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Linq
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Json
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "POS"

    ''' <summary>
    ''' Returns the U_Destino column of one invoice (Modelo F, table OINV) or one delivery (Modelo
    ''' E, table ODLN) as a DataSet with one table. Any other Modelo leaves CommandText empty, so
    ''' Fill throws and nothing is returned.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function GetURLSUCURSALDOCUMENTO(DocEntry As String, Modelo As String) As DataSet
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        ' The lookups and the delete in this region use KLKPOS_ConnectionStringSAP. The
        ' Sincronizar methods write through NORVALOR_BACKOFICE_ConnectionString, so the two groups
        ' of methods work on separate connections.
        objConn.ConnectionString = KLKPOS_ConnectionStringSAP
        objCommand.Connection = objConn
        ' A null DocEntry is sent as an empty string. SqlClient does not treat that as a parameter
        ' that was never supplied, so the query still runs.
        objCommand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(DocEntry, "")

        If Modelo = "F" Then
            objCommand.CommandText = "select U_Destino FROM OINV Where DOCENTRY = @Entrada"
        ElseIf Modelo = "E" Then
            objCommand.CommandText = "select U_Destino FROM ODLN Where DOCENTRY = @Entrada"

        End If

        objCommand.CommandType = CommandType.Text
        objAdapter.SelectCommand = objCommand
        ' Fill opens the closed connection and closes it again. The Close on the next line
        ' therefore meets a closed connection, and Dispose then releases it.
        objAdapter.Fill(objDataset)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function BorrarEntregaInvIntegrador(DocEntry As String) As String
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        objConn.ConnectionString = KLKPOS_ConnectionStringSAP
        objCommand.Connection = objConn
        ' Here DocEntry is not defaulted to an empty string as it is in the lookups, so a null
        ' value leaves the parameter with no value and ExecuteNonQuery throws.
        objCommand.Parameters.Add("@Entrega", SqlDbType.NVarChar).Value = DocEntry
        objCommand.CommandText = "delete from [@NORVALOR_ENTREGA] where code = @Entrega"
        objCommand.CommandType = CommandType.Text
        ' ExecuteNonQuery, unlike Fill, does not open the connection itself, so the connection
        ' must be opened first.
        objCommand.Connection.Open()
        Try
        Dim idreturn As Integer = objCommand.ExecuteNonQuery()
        If idreturn > 0 Then
            objCommand.Parameters.Clear()
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            objCommand.Parameters.Clear()
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Finally
            objConn.Dispose()
        End Try

    End Function

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function GetURLEntregaSucursal(SucursalDocEntry As String) As DataSet
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        objConn.ConnectionString = KLKPOS_ConnectionStringSAP
        objCommand.Connection = objConn
        objCommand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(SucursalDocEntry, "")
        objCommand.CommandText = "select U_URL,U_ALMACEN,U_IDSUCURSAL FROM [@NORVALOR_DESTINO]  Where code = @Entrada"
        objCommand.CommandType = CommandType.Text
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDataset)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Returns item, warehouse, quantity and document number for every line of one invoice (Modelo
    ''' F, INV1 with OINV) or delivery (Modelo E, DLN1 with ODLN), one row per line.
    ''' SincronizarEntragaTransaccional reads the ItemCode, Quantity, WHSCODE and DocNum columns
    ''' that these queries produce.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function GetExistenciaSAPEntregaPorInventarioSucursal(DocEntry As String, Modelo As String) As DataSet
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        objConn.ConnectionString = KLKPOS_ConnectionStringSAP
        objCommand.Connection = objConn
        objCommand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(DocEntry, "")


        If Modelo = "F" Then
            ' The Owhs and Obpl left joins add no columns. The inner join to the header supplies
            ' only DocNum, which is repeated on each line.
            objCommand.CommandText = "select INV1.itemcode, INV1.WHSCODE, INV1.Quantity,DocNum from INV1 Left Join Owhs on Owhs.WhsCode = INV1.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid inner join oinv on inv1.docentry = oinv.DocEntry Where INV1.Docentry = @Entrada"
        ElseIf Modelo = "E" Then
            objCommand.CommandText = "select DLN1.itemcode, DLN1.WHSCODE, DLN1.Quantity,DocNum from DLN1 Left Join Owhs on Owhs.WhsCode = DLN1.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid inner join ODLN on DLN1.docentry = ODLN.DocEntry Where DLN1.Docentry = @Entrada"

        End If

        objCommand.CommandType = CommandType.Text
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDataset)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Returns the header and line values that SincronizarEntradaPDA stores, for one invoice
    ''' (Modelo F) or delivery (Modelo E). Rows come back only while the document's DocStatus is O,
    ''' so a closed document gives an empty table. CrtUserId is always an empty string.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function GetExistenciaSAPEntregaPDAPorInventarioSucursal(DocEntry As String, Modelo As String) As DataSet
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        objConn.ConnectionString = KLKPOS_ConnectionStringSAP
        objCommand.Connection = objConn
        objCommand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = If(DocEntry, "")


        If Modelo = "F" Then
            ' BinAbs comes from INV19 (BLN19 for deliveries), matched on DocEntry alone. Each line
            ' therefore appears once per bin row of the document, so two bin rows give every line
            ' twice. With no bin row, ISNULL turns the missing value into 0.
            objCommand.CommandText = "SELECT	   T0.DocEntry
		                                      ,DocNum
		                                      ,DocCur
		                                      ,BPLId
		                                      ,BPLName
		                                      ,DocStatus
		                                      ,'' CrtUserId
		                                      ,CodeBars
		                                      ,T1.LineNum
		                                      ,T1.ItemCode
		                                      ,LineStatus
		                                      ,T1.Quantity
		                                      ,Price
		                                      ,Currency
		                                      ,Dscription
		                                      ,UomCode
		                                      ,UomEntry
		                                      ,BaseQty
		                                      ,TaxCode
		                                      ,T1.WhsCode
		                                      ,ISNULL(T2.BinAbs,0) BinAbs		

                                    FROM OINV T0
                                    INNER JOIN INV1 T1 ON T0.DocEntry=T1.DocEntry
                                    LEFT join INV19 T2 ON T0.DocEntry = T2.DocEntry
                                    WHERE T0.DocEntry = @Entrada and DocStatus = 'O'"
        ElseIf Modelo = "E" Then
            objCommand.CommandText = "SELECT	   T0.DocEntry
		                                      ,DocNum
		                                      ,DocCur
		                                      ,BPLId
		                                      ,BPLName
		                                      ,DocStatus
		                                      ,'' CrtUserId
		                                      ,CodeBars
		                                      ,T1.LineNum
		                                      ,T1.ItemCode
		                                      ,LineStatus
		                                      ,T1.Quantity
		                                      ,Price
		                                      ,Currency
		                                      ,Dscription
		                                      ,UomCode
		                                      ,UomEntry
		                                      ,BaseQty
		                                      ,TaxCode
		                                      ,T1.WhsCode
		                                      ,ISNULL(T2.BinAbs,0) BinAbs		

                                    FROM ODLN T0
                                    INNER JOIN DLN1 T1 ON T0.DocEntry=T1.DocEntry
                                    LEFT join BLN19 T2 ON T0.DocEntry = T2.DocEntry
                                    WHERE T0.DocEntry = @Entrada and DocStatus = 'O'"

        End If

        objCommand.CommandType = CommandType.Text
        objAdapter.SelectCommand = objCommand
        objAdapter.Fill(objDataset)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Writes one PDA entry to the back-office database: one header call built from the first row
    ''' of Datos, then one line call per row. Documento and Sucursal are not read. An empty Datos
    ''' writes nothing and still returns SUCCESSFULL. The calls run without a transaction, so a
    ''' failure partway leaves the earlier rows stored and the exception reaches the caller.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias de SAP B1 con el POS")> _
    Public Function SincronizarEntradaPDA(Documento As String, Sucursal As String, Datos As DataSet) As String
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        Dim strResult As Integer
        ' A Datos of Nothing throws here, before any connection is made.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                objCommand.Connection = objConn
                objCommand.Connection.Open()
                Try
                ' The header parameters are declared first and given values next. Their names must
                ' match those of NORVALOR_POS_InsertOrUpdateEntradaPDAHDR, because
                ' stored-procedure parameters are bound by name.
                objCommand.Parameters.Add("@DocEntry", SqlDbType.Int)
                objCommand.Parameters.Add("@DocNum", SqlDbType.Int)
                objCommand.Parameters.Add("@Currency", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@BPLId", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@BPLName", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@DocStatus", SqlDbType.NChar)
                objCommand.Parameters.Add("@Enviada", SqlDbType.Bit)
                objCommand.Parameters.Add("@EnviadaSAP", SqlDbType.Bit)
                ' Every header value comes from row 0, so all rows are taken to belong to the same
                ' document. DocCur is sent as @Currency, and WhsCode is the first line's
                ' warehouse.
                objCommand.Parameters("@DocEntry").Value = Datos.Tables(0).Rows(0)("DocEntry")
                objCommand.Parameters("@DocNum").Value = Datos.Tables(0).Rows(0)("DocNum")
                objCommand.Parameters("@Currency").Value = Datos.Tables(0).Rows(0)("DocCur")
                objCommand.Parameters("@BPLId").Value = Datos.Tables(0).Rows(0)("BPLId")
                objCommand.Parameters("@BPLName").Value = Datos.Tables(0).Rows(0)("BPLName")
                objCommand.Parameters("@WhsCode").Value = Datos.Tables(0).Rows(0)("WhsCode")
                objCommand.Parameters("@DocStatus").Value = Datos.Tables(0).Rows(0)("DocStatus")
                ' Enviada and EnviadaSAP are always sent as 0.
                objCommand.Parameters("@Enviada").Value = 0
                objCommand.Parameters("@EnviadaSAP").Value = 0
                objCommand.CommandType = CommandType.StoredProcedure
                objCommand.CommandText = "NORVALOR_POS_InsertOrUpdateEntradaPDAHDR"
                strResult = objCommand.ExecuteNonQuery()
                ' Clearing here keeps the header parameters away from the line procedure. The loop
                ' clears again on each pass because it adds the same names each time.
                objCommand.Parameters.Clear()

                ' CommandType is still StoredProcedure from the header call, and it is set again
                ' on each pass.
                objCommand.CommandText = "NORVALOR_POS_InsertOrUpdateEntradaPDALine"
                For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1
                    objCommand.Parameters.Clear()
                    objCommand.Parameters.Add("@DocEntry", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("DocEntry")
                    objCommand.Parameters.Add("@CrtUserId", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CrtUserId")
                    objCommand.Parameters.Add("@CodeBars", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CodeBars")
                    objCommand.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("LineNum")
                    objCommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("ItemCode")
                    objCommand.Parameters.Add("@LineStatus", SqlDbType.NChar).Value = Datos.Tables(0).Rows(i)("LineStatus")
                    objCommand.Parameters.Add("@Quantity", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("Quantity")
                    ' CountQuantity, OpenQty, LeftOverQty, ArtNoPedido and CantEnviada are sent as
                    ' zero for every line. Only the remaining values come from Datos.
                    objCommand.Parameters.Add("@CountQuantity", SqlDbType.Decimal).Value = 0
                    objCommand.Parameters.Add("@OpenQty", SqlDbType.Decimal).Value = 0
                    objCommand.Parameters.Add("@LeftOverQty", SqlDbType.Decimal).Value = 0
                    objCommand.Parameters.Add("@Price", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("Price")
                    objCommand.Parameters.Add("@Currency", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Currency")
                    objCommand.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Dscription")
                    objCommand.Parameters.Add("@UomCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("UomCode")
                    objCommand.Parameters.Add("@UomEntry", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("UomEntry")
                    objCommand.Parameters.Add("@BaseQty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("BaseQty")
                    objCommand.Parameters.Add("@TaxCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("TaxCode")
                    objCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("WhsCode")
                    objCommand.Parameters.Add("@ArtNoPedido", SqlDbType.Bit).Value = 0
                    ' BinAbs is 0 when GetExistenciaSAPEntregaPDAPorInventarioSucursal found no
                    ' bin row for the document.
                    objCommand.Parameters.Add("@BinAbs", SqlDbType.SmallInt).Value = Datos.Tables(0).Rows(i)("BinAbs")
                    objCommand.Parameters.Add("@CantEnviada", SqlDbType.Decimal).Value = 0
                    objCommand.CommandType = CommandType.StoredProcedure
                    objCommand.ExecuteNonQuery()

                Next
                Finally
                    ' Finally closes the connection whether the loop completes or throws.
                    objConn.Close()
                    objConn.Dispose()
                End Try


            End If
        End If

        ' These lines run on both the written path and the empty path. On the written path the
        ' connection was already closed in Finally, and on the empty path it was never opened.
        objConn.Close()
        objConn.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Writes one transactional entry with TipoDocumento EN: a header from row 0 and one line per
    ''' row of Datos, all dated today. Documento is stored as StatusDocumento and Sucursal as
    ''' SucursalDestino, in both the header and the lines. An empty Datos writes nothing and returns
    ''' SUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias de SAP B1 con el POS")> _
Public Function SincronizarEntragaTransaccional(Documento As String, Sucursal As String, Datos As DataSet) As String
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        Dim strResult As Integer
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                objCommand.Connection = objConn
                objCommand.Connection.Open()
                Try
                objCommand.Parameters.Add("@NrodocumentoSap", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@Fecha", SqlDbType.Date)
                objCommand.Parameters.Add("@TipoDocumento", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@Enviada", SqlDbType.Bit)
                objCommand.Parameters.Add("@StatusDocumento", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date)
                objCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date)
                objCommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
                objCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar)

                ' Only DocNum is read for the header, so the rows of Datos are taken to share one
                ' document number.
                objCommand.Parameters("@NrodocumentoSap").Value = Datos.Tables(0).Rows(0)("DocNum")
                objCommand.Parameters("@Fecha").Value = Date.Today
                objCommand.Parameters("@TipoDocumento").Value = "EN"
                objCommand.Parameters("@Enviada").Value = "FALSE"
                objCommand.Parameters("@StatusDocumento").Value = Documento
                objCommand.Parameters("@FechaCreacion").Value = Date.Today
                objCommand.Parameters("@FechaModificacion").Value = Date.Today
                objCommand.Parameters("@SucursalDestino").Value = Sucursal
                ' The same usuario value is sent for the header and for every line.
                objCommand.Parameters("@Usuario").Value = usuario
                objCommand.CommandType = CommandType.StoredProcedure
                objCommand.CommandText = "NORVALOR_POS_InsertOrUpdateTransaccionalHDR"
                strResult = objCommand.ExecuteNonQuery()
                objCommand.Parameters.Clear()

                objCommand.CommandText = "NORVALOR_POS_InsertOrUpdateTransaccionalLine"
                For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1
                    objCommand.Parameters.Clear()
                    ' Every line carries row 0's DocNum, which ties it to the header written
                    ' above.
                    objCommand.Parameters.Add("@NrodocumentoSap", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(0)("DocNum")
                    objCommand.Parameters.Add("@NumLineas", SqlDbType.Int).Value = i
                    objCommand.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
                    objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("ItemCode")

                    objCommand.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("Quantity")
                    objCommand.Parameters.Add("@Cantidad_Procesada", SqlDbType.Decimal).Value = 0
                    objCommand.Parameters.Add("@Cantidad_Devuelta", SqlDbType.Decimal).Value = 0
                    objCommand.Parameters.Add("@TipoDocumento", SqlDbType.NVarChar).Value = "EN"
                    objCommand.Parameters.Add("@Enviada", SqlDbType.NVarChar).Value = "FALSE"
                    objCommand.Parameters.Add("@StatusDocumento", SqlDbType.NVarChar).Value = Documento
                    objCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    objCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    objCommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar).Value = Sucursal
                    objCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ' DataRow column lookup falls back to a case-insensitive match, so WHSCODE
                    ' also finds a column named WhsCode.
                    objCommand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("WHSCODE")

                    objCommand.CommandType = CommandType.StoredProcedure
                    objCommand.ExecuteNonQuery()

                Next
                Finally
                    ' Finally closes the connection whether the loop finishes or throws. The Close
                    ' and Dispose after the If blocks then meet an already closed connection.
                    objConn.Close()
                    objConn.Dispose()
                End Try


            End If
        End If

        objConn.Close()
        objConn.Dispose()
        Return "SUCCESSFULL"
    End Function


    ''' <summary>
    ''' Returns item, serial number and warehouse for the serials of one invoice in warehouse
    ''' Almacen. It first reads the BaseEntry of the invoice's lines. With no base document, serials
    ''' come from the invoice's own transaction log under DocType; with one, they come from the base
    ''' document's log under type 15. SincronizarSerialesTransaccional reads the itemcode,
    ''' DistNumber and LocCode columns returned here.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap filtrados por sucursal y almacen")> _
    Public Function GetSerialesSAPSucursalIntegrador(DocEntry As String, DocType As String, Almacen As String) As DataSet
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objCommand0 As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        Dim objDataset As New DataSet
        Dim objAdapter0 As New SqlClient.SqlDataAdapter
        Dim objDataset0 As New DataSet
        objConn.ConnectionString = KLKPOS_ConnectionStringSAP
        objCommand0.Connection = objConn
        objCommand0.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, "")
        objCommand0.CommandText = "Select T0.BaseEntry FROM INV1 T0 where t0.DocEntry = @DocEntry"
        objCommand0.CommandType = CommandType.Text
        objAdapter0.SelectCommand = objCommand0
        ' objDataset0 holds one BaseEntry per invoice line, but only the first row decides the
        ' branch. With no ORDER BY, which line comes first is not fixed.
        objAdapter0.Fill(objDataset0)

        ' An invoice with no lines in INV1 gets objDataset back untouched, which has no tables at
        ' all rather than one empty table.
        If objDataset0.Tables(0).Rows.Count > 0 Then
            If IsDBNull(objDataset0.Tables(0).Rows(0)(0)) Then
                objCommand.Connection = objConn
                ' A log row is returned only if it matches all three values: the document type,
                ' the document entry and the warehouse in LocCode.
                objCommand.Parameters.Add("@DocType", SqlDbType.NVarChar).Value = If(DocType, "")
                objCommand.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, "")
                objCommand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = If(Almacen, "")
                objCommand.CommandText = "Select T0.[ItemCode],  T0.[DistNumber],t2.LocCode  FROM OSRN T0 inner Join ITL1 T1 on T1.SysNumber = T0.SysNumber And T1.ItemCode = T0.ItemCode inner Join OITL T2 on T1.LogEntry = T2.LogEntry  where T2.DocType = @DocType  And t2.DocEntry = @DocEntry And t2.LocCode = @Almacen"

                objCommand.CommandType = CommandType.Text
                objAdapter.SelectCommand = objCommand
                objAdapter.Fill(objDataset)
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()
                Return objDataset
            Else
                objCommand.Connection = objConn
                objCommand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = If(Almacen, "")
                ' The base entry read above goes into the SQL text as a literal and the type is
                ' fixed at 15, so the DocType argument is ignored on this path. Almacen is still
                ' passed as a parameter.
                objCommand.CommandText = "Select T0.[ItemCode],  T0.[DistNumber],t2.LocCode  FROM OSRN T0 inner Join ITL1 T1 on T1.SysNumber = T0.SysNumber And T1.ItemCode = T0.ItemCode inner Join OITL T2 on T1.LogEntry = T2.LogEntry  where T2.DocType = '15'  And t2.DocEntry = '" & objDataset0.Tables(0).Rows(0)(0) & "' And t2.LocCode = @Almacen"

                objCommand.CommandType = CommandType.Text
                objAdapter.SelectCommand = objCommand
                objAdapter.Fill(objDataset)
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()
                Return objDataset
            End If
        Else
            Return objDataset
        End If
    End Function


    ''' <summary>
    ''' Stores each serial row of Datos through NORVALOR_POS_InsertOrUpdateSerialesTransaccional,
    ''' marked as available. Linea is the zero-based row position, and documento is sent as both
    ''' Documento and StatusDocumento. An empty Datos writes nothing and returns SUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function SincronizarSerialesTransaccional(documento As String, Datos As DataSet) As String
        Dim objConn As New SqlClient.SqlConnection
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As New SqlClient.SqlDataAdapter
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                objCommand.Connection = objConn
                objCommand.Connection.Open()
                Try

                objCommand.CommandText = "NORVALOR_POS_InsertOrUpdateSerialesTransaccional"
                For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1
                    objCommand.Parameters.Clear()
                    objCommand.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = documento
                    objCommand.Parameters.Add("@Linea", SqlDbType.Int).Value = i
                    ' These column names follow the rows that GetSerialesSAPSucursalIntegrador
                    ' returns. The name itemcode finds ItemCode because the lookup falls back to
                    ' ignoring case.
                    objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("itemcode")
                    objCommand.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("DistNumber")
                    objCommand.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                    objCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    objCommand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("LocCode")
                    objCommand.Parameters.Add("@StatusDocumento", SqlDbType.NVarChar).Value = documento

                    objCommand.CommandType = CommandType.StoredProcedure
                    objCommand.ExecuteNonQuery()

                Next
                Finally
                    ' As in the other Sincronizar methods, Finally closes the connection, and the
                    ' Close and Dispose after the If blocks then meet an already closed
                    ' connection.
                    objConn.Close()
                    objConn.Dispose()
                End Try
            End If
        End If
        objConn.Close()
        objConn.Dispose()
        Return "SUCCESSFULL"
    End Function
#End Region

End Class
