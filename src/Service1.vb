Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Text
Imports System.Data
Imports System.Web.Mail
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs the stored procedure NORVALOR_POS_InsertOrUpdateExistenciaIntegradorResta once for each
    ''' row of the first table in Datos. Each call sends the row's item code, its FromWhscod
    ''' warehouse and its Quantity. No transaction wraps the loop, so if row 3 of 5 throws, rows 1
    ''' and 2 stay written and the exception reaches the caller. The method returns "SUCCESSFULL"
    ''' whenever nothing throws, and that includes an input with no tables or no rows.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias en las trasnferencias")>
    Public Function SincronizarExistenciaSAPB1IntegradorNoEncontradoResta(ByVal Datos As DataSet) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        ' Both checks run before any connection work, so an empty DataSet or an empty first table
        ' returns without ever opening a connection.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                _SqlCommand.Connection = _SqlConnection
                _SqlCommand.Connection.Open()
                Try
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    ' The same SqlCommand is reused for every row, so its parameters are cleared
                    ' at the top of each pass. Without this, the second row would add a second set
                    ' of parameters with the same names to the command.
                    _SqlCommand.Parameters.Clear()
                    ' Values are read by column name, so the incoming table must have columns
                    ' itemcode, FromWhscod and Quantity. A missing column throws ArgumentException
                    ' on the first row.
                    _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("itemcode")
                    _SqlCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("FromWhscod")
                    _SqlCommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Quantity")
                    ' SqlDbType.Date drops the time part, so both audit dates hold only the
                    ' server's current day.
                    _SqlCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    ' The procedure name is the only difference between this method and its
                    ' sibling methods. The warehouse column read above also varies between them.
                    _SqlCommand.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorResta"
                    _SqlCommand.CommandType = CommandType.StoredProcedure
                    _SqlCommand.ExecuteNonQuery()
                Next
                Finally
                    ' The connection is closed even when ExecuteNonQuery throws partway through
                    ' the rows; the exception still propagates after this block.
                    _SqlConnection.Close()
                End Try
            End If
        End If

        ' Calling Close again after the Finally block has no effect on a closed connection. This
        ' line also covers the empty-input path, where the connection was never opened. Dispose
        ' then releases the object.
        _SqlConnection.Close()
        _SqlConnection.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Reads one document's lines from OIGN joined to IGN1 on DocEntry, keeping only the header
    ''' that matches both the given DocEntry and the branch id (BPLid). The result has one row per
    ''' line, with the document date, ItemCode and Quantity. An unknown entry gives an empty table.
    ''' </summary>
    <WebMethod(Description:="Crea los datos de la entrada de mercancia por compra en el POS realizados desde SAP")>
    Public Function GetDocumentoEntradaPorCompraSap(ByVal DocEntry As String, ByVal CodigoSucursal As String) As DataSet
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        ' A null argument is replaced by an empty string, so the query runs with an empty filter
        ' and matches nothing instead of sending a null parameter.
        _SqlCommand.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, "")
        _SqlCommand.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = If(CodigoSucursal, "")
        _SqlCommand.CommandText = "select oign.docentry, oign.DocDate,IGN1.ItemCode,IGN1.Quantity from oign inner join ign1 on oign.DocEntry = ign1.DocEntry where oign.DocEntry =  @DocEntry and oign.BPLid = @CodigoSucursal "
        _SqlCommand.CommandType = CommandType.Text
        _SqlDataAdapter.SelectCommand = _SqlCommand
        ' The connection is never opened explicitly. SqlDataAdapter.Fill opens a closed connection
        ' itself and closes it again when it finishes.
        _SqlDataAdapter.Fill(_DsDatos)
        ' The connection is already closed after Fill, so Close does nothing here. Dispose
        ' releases the object.
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DsDatos
    End Function

    ''' <summary>
    ''' Sends each row's item code, whscode warehouse and Quantity to
    ''' NORVALOR_POS_InsertOrUpdateExistenciaIntegradorEM. It follows the same row-by-row,
    ''' no-transaction pattern and returns the same "SUCCESSFULL" string as the Resta variant.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias de SAP B1 con el POS")>
    Public Function SincronizarExistenciaSAPB1IntegradorEntrada(ByVal Datos As DataSet) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                _SqlCommand.Connection = _SqlConnection
                _SqlCommand.Connection.Open()
                Try
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    _SqlCommand.Parameters.Clear()
                    _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("itemcode")
                    ' This variant reads the destination-style column whscode, not FromWhscod, so
                    ' callers must supply a table with that column name.
                    _SqlCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("whscode")
                    _SqlCommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Quantity")
                    _SqlCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    _SqlCommand.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorEM"
                    _SqlCommand.CommandType = CommandType.StoredProcedure
                    _SqlCommand.ExecuteNonQuery()
                Next
                Finally
                    _SqlConnection.Close()
                End Try
            End If
        End If

        _SqlConnection.Close()
        _SqlConnection.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Sends each row's item code, FromWhsCod warehouse and Quantity to
    ''' NORVALOR_POS_InsertOrUpdateExistenciaIntegradorRetorno. Empty input returns "SUCCESSFULL"
    ''' without connecting.
    ''' </summary>
    <WebMethod(Description:="actualiza la existencia con el POS")>
    Public Function SincronizarExistenciaSAPB1IntegradorRetorno1(ByVal Datos As DataSet) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                _SqlCommand.Connection = _SqlConnection
                _SqlCommand.Connection.Open()
                Dim i As Decimal
                Try
                ' Each pass indexes Rows with the loop counter and stops at Count - 1, so every
                ' row is visited exactly once.
                For i = 0 To Datos.Tables(0).Rows.Count - 1

                    ' No Clear comes before these Adds. The first pass relies on the command being
                    ' newly created, and each later pass relies on the Clear at the end of the
                    ' previous pass.
                    _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("itemcode")
                    _SqlCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("FromWhsCod")
                    _SqlCommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("Quantity")
                    _SqlCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    _SqlCommand.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegradorRetorno"
                    _SqlCommand.CommandType = CommandType.StoredProcedure
                    _SqlCommand.ExecuteNonQuery()
                    ' The parameters are cleared after execution rather than before. If
                    ' ExecuteNonQuery throws, this line is skipped, but the exception leaves the
                    ' loop anyway.
                    _SqlCommand.Parameters.Clear()
                Next
                Finally
                    _SqlConnection.Close()
                End Try
            End If
        End If

        _SqlConnection.Close()
        _SqlConnection.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Sends each row's item code, Whscode warehouse and Quantity to
    ''' NORVALOR_POS_InsertOrUpdateExistenciaIntegrador. It uses the same connect-once, loop and
    ''' close pattern as the other stock-sync methods and returns "SUCCESSFULL" unless something
    ''' throws.
    ''' </summary>
    <WebMethod(Description:="actualiza la existencia con el POS")>
    Public Function SincronizarExistenciaSAPB1IntegradorEncontrado(ByVal Datos As DataSet) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                _SqlCommand.Connection = _SqlConnection
                _SqlCommand.Connection.Open()
                Try
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    _SqlCommand.Parameters.Clear()
                    _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("itemcode")
                    ' The warehouse column is read as Whscode. DataTable column lookup falls back
                    ' to a case-insensitive match, so a column named whscode also resolves.
                    _SqlCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Whscode")
                    _SqlCommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("Quantity")
                    _SqlCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    _SqlCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    _SqlCommand.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaIntegrador"
                    _SqlCommand.CommandType = CommandType.StoredProcedure
                    _SqlCommand.ExecuteNonQuery()
                Next
                Finally
                    _SqlConnection.Close()
                End Try
            End If
        End If

        _SqlConnection.Close()
        _SqlConnection.Dispose()
        Return "SUCCESSFULL"
    End Function


    ''' <summary>
    ''' Lists each distinct branch that owns a warehouse appearing in OITW, with the branch name and
    ''' the U_IP_POS value as URLPos. Because of the left joins, a warehouse with no branch still
    ''' yields a row whose BPLid and BPLName are null. A branch with no U_IP_POS gets 0.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetSucursalesSAPAll() As DataSet
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "Select Distinct Owhs.BPLid, BPLName, ISNULL(U_IP_POS,0) URLPos From Oitw Left Join Owhs On Owhs.WhsCode = Oitw.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid order by Owhs.BPLid"
        _SqlCommand.CommandType = CommandType.Text
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DsDatos)
        ' The DataSetName becomes the root element name when the DataSet is serialized as XML in
        ' the web-service response.
        _DsDatos.DataSetName = "Sucursales"
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DsDatos
    End Function
    ''' <summary>
    ''' Runs the same query as GetSucursalesSAPAll but keeps only rows that have a branch id and a
    ''' non-empty U_IP_POS. Because of that filter, the ISNULL fallback to 0 never applies in this
    ''' result.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetSucursalesSAPAll1() As DataSet
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "Select Distinct Owhs.BPLid, BPLName, ISNULL(U_IP_POS,0) URLPos From Oitw Left Join Owhs On Owhs.WhsCode = Oitw.WhsCode Left Join Obpl On Obpl.BPLId = Owhs.BPLid where Owhs.BPLid is not null and U_IP_POS is not null and U_IP_POS <>'' order by Owhs.BPLid"
        _SqlCommand.CommandType = CommandType.Text
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DsDatos)
        _DsDatos.DataSetName = "Sucursales"
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DsDatos
    End Function
    ''' <summary>
    ''' Looks up OBCD for an exact barcode match and returns ItemCode with BcdCode. The result is an
    ''' empty table when nothing matches, and one row per item if the same barcode is registered to
    ''' several items.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetItemCodeByCodeBar(ByVal BarCode As String) As DataSet
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.Parameters.Add("@BarCode", SqlDbType.NVarChar).Value = If(BarCode, "")
        _SqlCommand.CommandText = "select ItemCode, BcdCode from OBCD where BcdCode = @BarCode "
        _SqlCommand.CommandType = CommandType.Text
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DsDatos)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DsDatos
    End Function

    ''' <summary>
    ''' Performs the barcode lookup through the stored procedure NORVALOR_SAP_BARRAS_ByCodBarra on
    ''' the back-office connection instead of querying OBCD directly. The result columns are
    ''' whatever that procedure selects.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetItemCodeByCodeBarPOS(ByVal CodBarra As String) As DataSet
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "NORVALOR_SAP_BARRAS_ByCodBarra"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        ' Unlike the direct query above, the argument is passed without a null-to-empty fallback.
        _SqlCommand.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DsDatos)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DsDatos
    End Function

    ''' <summary>
    ''' Calls NORVALOR_UPDATE_CodBarra_SAP_ARTICULO with an item code and a barcode. There are three
    ''' outcomes: "SUCCESSFULL" when at least one row is affected, "UNSUCCESSFULL" when none is, or
    ''' the exception's message text. Callers must therefore treat any other string as an error
    ''' description.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateBarCodeSapArticuloIntegrador(ByVal CodArticulo As String, ByVal CodBarra As String) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Try
            _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandText = "NORVALOR_UPDATE_CodBarra_SAP_ARTICULO"
            _SqlCommand.CommandType = CommandType.StoredProcedure
            _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            _SqlCommand.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
            _SqlCommand.Connection.Open()
            ' ExecuteNonQuery reports the rows affected by the procedure. If the procedure runs
            ' with SET NOCOUNT ON, it returns -1, and that path also reports "UNSUCCESSFULL".
            If _SqlCommand.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return (ex.Message)
        Finally
            ' The Finally block runs after any of the Return statements above, so the connection
            ' is closed and disposed on every outcome, including when Open itself failed.
            _SqlConnection.Close()
            _SqlConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls NORVALOR_DELETE_CodBarra_SAP_BARRA to remove an item/barcode pairing. It has the same
    ''' three-way string result and cleanup as UpdateBarCodeSapArticuloIntegrador.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function DeleteBarCodeSapArticuloIntegrador(ByVal CodArticulo As String, ByVal CodBarra As String) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Try
            _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            _SqlCommand.Connection = _SqlConnection
            _SqlCommand.CommandText = "NORVALOR_DELETE_CodBarra_SAP_BARRA"
            _SqlCommand.CommandType = CommandType.StoredProcedure
            _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            _SqlCommand.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
            _SqlCommand.Connection.Open()
            If _SqlCommand.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return (ex.Message)
        Finally
            _SqlConnection.Close()
            _SqlConnection.Dispose()
        End Try
    End Function


    <WebMethod(Description:="Devuelve la existencia de articulos de sap de la tabla de usuario NORVALOR_ARTICULOS")>
    Public Function GetArticulosIntegrador(ByVal Sucursal As String) As DataSet
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = If(Sucursal, "")
        _SqlCommand.CommandText = "select Code, Name,U_SUCURSAL,U_FECHA,U_ACCION from [@NORVALOR_ARTICULOS] where U_SUCURSAL=@Sucursal and U_ACTUALIZADO='N'"
        _SqlCommand.CommandType = CommandType.Text
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DsDatos)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DsDatos
    End Function

    ''' <summary>
    ''' Returns a two-element string array. Element 0 is the JSON of the item's master-data rows for
    ''' one branch, one main price list and a set of warehouses. Element 1 is the JSON price pivot
    ''' that GetPreciosArticulosSAPB1integrador builds for the POS price lists.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap filtrados por sucursal")>
    Public Function GetArticulosSAPSucursalIntegrador(CodListaPrecioPrincipal As String, CodigoSucursal As String, ByVal Almacen As DataSet, Articulo As String, ListasPreciosPOS As String) As String()
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()
        ' An upper bound of 1 gives indexes 0 and 1, matching the two JSON strings assigned below.
        Dim VecRetorno(1) As String
        Dim CodAlmacen As String = ""
        ' The builder starts with "@CodAlmacen" so the IN list always has at least one
        ' placeholder. For example, two warehouse rows produce "@CodAlmacen, @CodAlmacen0,
        ' @CodAlmacen1".
        Dim ParamsAlmacen As New StringBuilder("@CodAlmacen")
        ' The DataSet must contain a table named "Almacenes" with a CodigoAlmacen column. If the
        ' table is missing, Tables returns Nothing and the loop throws.
        For i = 0 To Almacen.Tables("Almacenes").Rows.Count - 1
            ' CodAlmacen keeps its value after the loop, so it ends up holding the last warehouse
            ' code, or "" if the table had no rows.
            CodAlmacen = (Almacen.Tables("Almacenes").Rows(i)("CodigoAlmacen"))
            _SqlCommand.Parameters.Add("@CodAlmacen" & i, SqlDbType.NVarChar).Value = CodAlmacen
            ParamsAlmacen.Append(", @CodAlmacen" & i)
        Next
        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
        _SqlCommand.Parameters.Add("@CodListaPrecioPrincipal", SqlDbType.NVarChar).Value = If(CodListaPrecioPrincipal, "")
        _SqlCommand.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = If(CodigoSucursal, "")
        ' The bare @CodAlmacen placeholder takes that last code. With rows A and B, the IN list
        ' becomes (B, A, B), and the repeat is harmless inside IN. With no rows, the list is just
        ' ('').
        _SqlCommand.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = If(CodAlmacen, "")
        ' Only placeholder names are concatenated into the text, so every warehouse code stays a
        ' parameter. The inner joins drop the item when it lacks a price in the main list, an OITW
        ' row, a group, a unit group or a price-list header. The left joins keep items without a
        ' tax code, manufacturer or category. A missing tax rate becomes 16, blank category fields
        ' become 'N/A', and a blank U_Pesable yields 'NO', 'PZA' and 1. The query returns one row
        ' per listed warehouse holding the item.
        _SqlCommand.CommandText = "select OITM.ItemCode,oitm.ItemName,oitm.ItmsGrpCod, itm1.PriceList,
       ISNULL(oitm.CodeBars,0) as CodBarra, ISNULL(itm1.Price,0) Price, isnull(oitm.TaxCodeAR,'') TaxCodeAR, 
       ISNULL(OSTA.Rate,16) PorcImpueto,ISNULL(U_tipo_umv,0) U_Tipo_umv, 
       ISNULL(Oitw.WhsCode,'') CodigoAlmacenDefault, OITM.invntItem, oitb.ItmsGrpNam, oitm.onhand,
	   isnull(U_POS_TIPO_DIST,1) U_POS_TIPO_DIST,oitm.VATLiable,ManSerNum,
	   OITM.SellItem,OITM.PrchseItem,OITM.frozenFor,
	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,'NO',U_Pesable)) Pesable,
	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.SalUnitMsr,'PZA'),OITM.SalUnitMsr)) SalUnitMsr,
	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.NumInSale,1),OITM.NumInSale)) NumInSale,
	   (IIF(U_CAT Is Null or LEN(U_CAT)=0,'N/A',U_CAT)) Categoria,
	   (IIF(U_CAT Is Null or LEN(U_CAT)=0,'N/A',(CAT.Name))) NomCategoria,
	   (IIF(U_NIV_I Is Null or LEN(U_NIV_I)=0,'N/A',U_NIV_I)) Tipo,
	   (IIF(U_NIV_I Is Null or LEN(U_NIV_I)=0,'N/A',(TIP.Name ))) NomTipo,
	   (IIF(U_NIV_II Is Null or LEN(U_NIV_II)=0,'N/A',U_NIV_II)) Composicion,
	   (IIF(U_NIV_II Is Null or LEN(U_NIV_II)=0,'N/A',(COMP.Name ))) NomComposicion,
	   (IIF(U_NIV_III Is Null or LEN(U_NIV_III)=0,'N/A',U_NIV_III)) FormGeom,
	   (IIF(U_NIV_III Is Null or LEN(U_NIV_III)=0,'N/A',(FORMG.Name ))) NomFormGeom,
	   (IIF(U_NIV_IV Is Null or LEN(U_NIV_IV)=0,'N/A',U_NIV_IV)) Textura,
	   (IIF(U_NIV_IV Is Null or LEN(U_NIV_IV)=0,'N/A',(TEX.Name))) NomTextura,
	   (IIF(U_NIV_V Is Null or LEN(U_NIV_V)=0,'N/A',U_NIV_V)) DescAdicional,
	   (IIF(U_NIV_VI Is Null or LEN(U_NIV_VI)=0,'N/A',U_NIV_VI)) Color,
	   (IIF(U_NIV_VI Is Null or LEN(U_NIV_VI)=0,'N/A',(COL.Name )))NomColor,
	   (IIF(U_MED Is Null or LEN(U_MED)=0,'N/A',U_MED)) Medida,
	   (IIF(U_UNMED Is Null or LEN(U_UNMED)=0,'N/A',U_UNMED)) UNMED,
	   (IIF(U_CBM Is Null or LEN(U_CBM)=0,'N/A',U_CBM)) CBM,
	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,'N',OITM.ManSerNum)) ManSerNum,
	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.BuyUnitMsr,'PZA'),OITM.BuyUnitMsr)) BuyUnitMsr,
	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.NumInBuy,1),OITM.NumInBuy)) NumInBuy,
	   OUGP.UgpCode,
	   OITM.FirmCode,
	   OMRC.FirmName,
	   ITM1.Currency,
	   OPLN.PrimCurr,
       OITM.U_PRECIOFIJO
       from OITM 
       inner join ITM1 
       on oitm.itemcode = itm1.itemcode 
       Inner Join Oitw 
       On Oitw.ItemCode = Oitm.ItemCode 
       Inner Join Owhs 
       on Owhs.WhsCode = Oitw.WhsCode 
       Inner Join OITB 
       on OITB.ItmsGrpCod = OITM.ItmsGrpCod    
	   inner join OUGP
	   on OITM.UgpEntry=OUGP.UgpEntry  
	   inner join OPLN
	   on ITM1.PriceList=OPLN.ListNum
       Left join OSTA
       on OITM.TaxCodeAR=OSTA.Code
	   LEFT join OMRC
	   on OITM.FirmCode=OMRC.FirmCode
	   left join [dbo].[@CATEGORIA] as CAT
	   on OITM.U_CAT=CAT.Code
	   left join [dbo].[@NIVI] as TIP
	   on OITM.U_NIV_I=TIP.Code
	   left join [dbo].[@NIVII] as COMP
	   on OITM.U_NIV_II=COMP.Code
	   left join [dbo].[@NIVIII] as FORMG
	   on OITM.U_NIV_III=FORMG.Code
	   left join [dbo].[@NIVIV] as TEX
	   on OITM.U_NIV_IV=TEX.Code
	   left join [dbo].[@NIVVI] as COL
	   on OITM.U_NIV_VI=COL.Code
       where itm1.pricelist = @CodListaPrecioPrincipal and Owhs.BPLid = @CodigoSucursal and Oitw.WhsCode in (" & ParamsAlmacen.ToString() & ") and oitm.itemcode = @Articulo"
        _SqlCommand.CommandType = CommandType.Text
        _SqlDataAdapter.SelectCommand = _SqlCommand
        ' Fill opens and closes the connection around the query, which is why Open is never called
        ' in this method.
        _SqlDataAdapter.Fill(_DsDatos)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        ' Newtonsoft.Json writes a DataSet as an object keyed by table name, here the default
        ' "Table", holding an array of row objects.
        VecRetorno(0) = JsonConvert.SerializeObject(_DsDatos)
        ' This is an ordinary in-process method call, not a web request. It opens its own
        ' connection after this method's connection has been closed.
        VecRetorno(1) = GetPreciosArticulosSAPB1integrador(Articulo, ListasPreciosPOS)
        Return VecRetorno
    End Function

    ''' <summary>
    ''' Returns JSON for a single-table DataSet with at most one row for the item. That row holds
    ''' ItemCode, the tax rate PorcImpueto (16 when there is no tax match) and one column per
    ''' requested price list that exists in OPLN, each holding the average price for that list. For
    ''' example, lists "1,3" give the columns [1] and [3].
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap")>
    Public Function GetPreciosArticulosSAPB1integrador(CodArticulo As String, CodListaPrecio As String) As String
        Dim _SqlConnection As New SqlConnection()
        Dim _SqlCommand As New SqlCommand()
        Dim _SqlDataAdapter As New SqlDataAdapter()
        Dim _DsDatos As New DataSet()

        ' The list string is inlined into the SQL text, so only digits, commas and spaces are
        ' kept. For example, "1, 2,x3'" becomes "1, 2,3", and null becomes an empty string.
        Dim ListasPrecioValidas As New StringBuilder()
        For Each c As Char In If(CodListaPrecio, "")
            If (c >= "0"c AndAlso c <= "9"c) OrElse c = ","c OrElse c = " "c Then ListasPrecioValidas.Append(c)
        Next

        _SqlConnection.ConnectionString = KLKPOS_ConnectionStringSAP
        _SqlCommand.Connection = _SqlConnection
        ' A CommandTimeout of 0 makes the client wait without limit for the nested dynamic query.
        _SqlCommand.CommandTimeout = 0
        _SqlCommand.CommandType = CommandType.Text
        ' @CodArticulo is the only real parameter. Each sp_executesql call below passes it down,
        ' so the item code is never spliced into SQL text.
        _SqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = If(CodArticulo, "")
        ' The SQL runs at three levels. The outer batch builds @Query, which redeclares the list
        ' wrapped in CHAR(39) quotes. @Query builds @ColumnName with QUOTENAME over the distinct
        ' OPLN ListNum values in the list, and ISNULL avoids a leading comma. For example, "1,3"
        ' gives "[1],[3]". @Query then builds and runs @dml, which pivots avg(Price) by PriceList
        ' into those columns. Quotes are doubled once per nesting level, so editing this text
        ' means keeping every level's escaping in step.
        _SqlCommand.CommandText =
        String.Format("begin
                               DECLARE
                               @CodListaPrecio NVarchar(max)='{0}';
                               DECLARE @Query	AS NVARCHAR(MAX);

                               SET @Query = '
                               DECLARE @dml AS NVARCHAR(MAX);
                               DECLARE @ColumnName AS NVARCHAR(1000);
                               DECLARE @CodListaPrecio NVarchar(max)='+ CHAR(39) + @CodListaPrecio + CHAR(39) + ';

                               begin
                               SELECT @ColumnName= ISNULL(@ColumnName + '','','''') 
                                      +  QUOTENAME(ListNum)
                               FROM (SELECT DISTINCT  ListNum
                                        FROM OPLN where ListNum in ('+@CodListaPrecio+') ) AS ListasPrecio'
                               SET @Query +=
                               '
                               SET @dml = 
                                 N''SELECT ItemCode,PorcImpueto,''+ @ColumnName + '' FROM
                                 (
                               	select OITM.ItemCode, isnull(itm1.Price,0) Price,PriceList,ISNULL(OSTA.Rate,16) PorcImpueto --,OPLN.PrimCurr --,Currency
                                   from OITM 
                                   inner join ITM1 
                                   on oitm.itemcode = itm1.itemcode  
                               	inner join OPLN
                               	on ITM1.PriceList=OPLN.ListNum  
                               	Left join OSTA
                               	on OITM.TaxCodeAR=OSTA.Code
                                   where itm1.pricelist in (''+@CodListaPrecio+'') and OITM.ItemCode=@CodArticulo) AS T
                                   PIVOT(avg(Price) 
                                   FOR PriceList IN ('' + @ColumnName + '')) AS PivotTable''
                               EXEC sp_executesql @dml, N''@CodArticulo NVARCHAR(MAX)'', @CodArticulo
                               --print @dml
                               end'
                               EXEC sp_executesql @Query, N'@CodArticulo NVARCHAR(MAX)', @CodArticulo
                               --print @Query
                               end", ListasPrecioValidas.ToString())
        _SqlDataAdapter.SelectCommand = _SqlCommand
        ' If the item has no price in any listed list, the pivot yields a table with no rows.
        ' Serialization then gives an empty array under "Table".
        _SqlDataAdapter.Fill(_DsDatos)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Dim res As String
        ' The result is serialized with the same DataSet-to-JSON shape used for element 0 of
        ' GetArticulosSAPSucursalIntegrador, so a caller can parse both elements the same way.
        res = JsonConvert.SerializeObject(_DsDatos)
        Return res

    End Function
End Class
