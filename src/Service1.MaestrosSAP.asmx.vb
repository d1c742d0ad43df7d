Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports System.Data.OracleClient
Imports System.Web.Script.Serialization
Imports System.Nullable
Imports System.Math
Imports System.Web.Configuration
Imports System.Data.Common


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "GetAll SAP"
    ''' <summary>
    ''' Reads every row of the salesperson table from the SAP connection and returns it as JSON. The
    ''' output's column names slpcode, slpname and active are the ones SincronizarVendedorSAPB1All
    ''' reads, so a client can pass this result, turned back into a DataSet, to that method.
    ''' </summary>
    <WebMethod(Description:="Devuelve los vendedores de sap")>
    Function GetVendedorSAP() As String
        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        cm.CommandText = "select slpcode, slpname, active, Commission FROM oslp"
        cm.CommandType = CommandType.Text
        da.SelectCommand = cm
        ' Fill opens the closed connection itself and closes it again after reading, so the method
        ' never calls Open.
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        ' Newtonsoft serializes a DataSet as an object keyed by table name, with each table as an
        ' array of row objects. An unnamed filled table appears under the key "Table".
        Dim JSONString As String = JsonConvert.SerializeObject(ds)
        Return JSONString
    End Function


    ''' <summary>
    ''' Replaces the whole salesperson table in the back-office database with the rows of
    ''' Datos.Tables(0). The delete and all the inserts share one transaction.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")>
    Public Function SincronizarVendedorSAPB1All(TipoConexion As String, UrlERP As String, Datos As DataSet) As String

        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        ' If there are no tables, or the first table has no rows, nothing is deleted or written,
        ' yet the method still returns "SUCCESSFULL". An empty input therefore never empties the
        ' local table.
        If (Datos.Tables.Count > 0) Then
            If (Datos.Tables(0).Rows.Count > 0) Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                cm.Connection.Open()
                ' The transaction is attached to the command, so the DELETE and every stored
                ' procedure call below run inside it.
                cm.Transaction = cm.Connection.BeginTransaction()
                Try
                ' Runs with the default Text command type. It clears all existing rows first, so a
                ' salesperson missing from Datos is gone after the commit.
                cm.CommandText = "DELETE NORVALOR_SAP_VENDEDOR"
                cm.ExecuteNonQuery()

                ' The Decimal index is converted to an integer row index when Rows(i) is read.
                ' Every row of the first table is sent, and the loop stops at the first row whose
                ' procedure call throws.
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' The same command object is reused for each row, so the previous row's
                    ' parameters must be removed. Otherwise the procedure would receive
                    ' duplicates.
                    cm.Parameters.Clear()
                    cm.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("slpcode")
                    cm.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("slpname")
                    ' The source flag is a text column. Only the exact value "Y" counts as active;
                    ' anything else, including "y" or an empty string, is sent as False.
                    If (Datos.Tables(0).Rows(i).Item("active") = "Y") Then
                        cm.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = True
                    Else
                        cm.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = False
                    End If
                    ' Both the creation and modification dates are set to the server's current
                    ' date, with no time part, on every sync. A row that already existed also gets
                    ' today as its creation date.
                    cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    ' The user name comes from a class-level member shared by all the sync methods
                    ' in this class.
                    cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario

                    ' The command switches from the DELETE text to the procedure here. That is why
                    ' CommandType is set inside the loop, after the first pass used Text.
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdateVendedor"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()
                Next
                ' Commit only happens after every row succeeded. If a call throws, the Finally
                ' block closes the connection, which rolls back the uncommitted transaction,
                ' including the DELETE. The exception then reaches the caller.
                cm.Transaction.Commit()
                Finally
                    cm.Connection.Close()
                End Try
            End If
        End If
        ' Closing an already closed or never opened connection does nothing, so these lines also
        ' cover the path where Datos was empty.
        cn.Close()
        cn.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns every postable account together with any credit card linked to it and that card's
    ''' type code. The columns are AcctCode, AcctName, CreditCard and IdFPagoSAP, matching what
    ''' SincronizarPlandeCuentaSAPB1All reads.
    ''' </summary>
    <WebMethod(Description:="Devuelve los planes de cuentas de sap")>
    Function GetPlandeCuentasSAPB1All() As String
        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        ' The left joins keep accounts without a card; for those, CreditCard becomes '' and
        ' IdFPagoSAP becomes 0. An account linked to two cards appears twice, once per card.
        cm.CommandText = "Select OACT.AcctCode,OACT.AcctName, isnull(ocrc.creditcard,'') CreditCard, 
                               ISNULL(OCRP.CrTypeCode,0) IdFPagoSAP from OACT 
                               left join ocrc on oact.acctcode=ocrc.acctcode 
                               left join ocrp on ocrp.CreditCard=ocrc.CreditCard 
							   where OACT.Postable='Y' "
        cm.CommandType = CommandType.Text
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Dim JSONString As String = JsonConvert.SerializeObject(ds)
        Return JSONString
    End Function


    ''' <summary>
    ''' Replaces the local chart of accounts with Datos.Tables(0). It follows the same
    ''' delete-then-insert transaction and the same empty-input rule as the salesperson sync.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las cuentas contables de SAP B1 con el POS")>
    Public Function SincronizarPlandeCuentaSAPB1All(TipoConexion As String, UrlERP As String, Datos As DataSet) As String

        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        If (Datos.Tables.Count > 0) Then
            If (Datos.Tables(0).Rows.Count > 0) Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                cm.Connection.Open()
                cm.Transaction = cm.Connection.BeginTransaction()
                Try
                cm.CommandText = "DELETE NORVALOR_SAP_PLANDECUENTA"
                cm.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cm.Parameters.Clear()
                    cm.Parameters.Add("@CodigoCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("AcctCode")
                    cm.Parameters.Add("@DescripcionCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("AcctName")
                    ' Values from the JSON produced by GetPlandeCuentasSAPB1All are already
                    ' non-null: '' for no card and 0 for no type code.
                    cm.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CreditCard")
                    cm.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("IdFPagoSAP")
                    cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdatePlandeCuenta"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()
                Next
                cm.Transaction.Commit()
                Finally
                    cm.Connection.Close()
                End Try
            End If
        End If
        cn.Close()
        cn.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns every currency code and name; the sync method below reads these two columns by name.
    ''' </summary>
    <WebMethod(Description:="Devuelve las monedas de sap")>
    Function GetMonedasSAPAll() As String
        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        cm.CommandText = "Select CurrCode,CurrName from OCRN"
        cm.CommandType = CommandType.Text
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Dim JSONString As String = JsonConvert.SerializeObject(ds)
        Return JSONString
    End Function


    ''' <summary>
    ''' Rebuilds the local currency table from Datos.Tables(0) in one transaction. If the first
    ''' table has no rows, the table is left as it is.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las monedas de SAP B1 con el POS")>
    Public Function SincronizarMonedasSAPB1All(TipoConexion As String, UrlERP As String, Datos As DataSet) As String

        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        If (Datos.Tables.Count > 0) Then
            If (Datos.Tables(0).Rows.Count > 0) Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                cm.Connection.Open()
                cm.Transaction = cm.Connection.BeginTransaction()
                Try
                cm.CommandText = "DELETE NORVALOR_SAP_MONEDA"
                cm.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cm.Parameters.Clear()
                    cm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CurrCode")
                    cm.Parameters.Add("@DescripcionMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CurrName")
                    cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdateMoneda"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()
                Next
                cm.Transaction.Commit()
                Finally
                    cm.Connection.Close()
                End Try
            End If
        End If
        cn.Close()
        cn.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns only the series whose ObjectCode is '13', ordered by series number.
    ''' </summary>
    <WebMethod(Description:="Devuelve las series de sap")>
    Function GetSeriesSAPB1All() As String
        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        ' With the ObjectCode filter, every returned row has the same ObjectCode, so rows differ
        ' by Series and SeriesName.
        cm.CommandText = "Select ObjectCode, Series, SeriesName from NNM1 where ObjectCode='13' order by series"
        cm.CommandType = CommandType.Text
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Dim JSONString As String = JsonConvert.SerializeObject(ds)
        Return JSONString
    End Function

    ''' <summary>
    ''' Rebuilds the local series table from Datos.Tables(0), using the same delete-then-insert
    ''' transaction as the other sync methods.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las series de SAP B1 con el POS")>
    Public Function SincronizarSeriesSAPB1All(TipoConexion As String, UrlERP As String, Datos As DataSet) As String

        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        If (Datos.Tables.Count > 0) Then
            If (Datos.Tables(0).Rows.Count > 0) Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                cm.Connection.Open()
                cm.Transaction = cm.Connection.BeginTransaction()
                Try
                cm.CommandText = "DELETE NORVALOR_SAP_SERIE"
                cm.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cm.Parameters.Clear()
                    ' ObjectCode is passed as the serie code and Series as a separate value. The
                    ' local row therefore keeps both the object code and the series number.
                    cm.Parameters.Add("@CodigoSerie", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ObjectCode")
                    cm.Parameters.Add("@Serie", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Series")
                    cm.Parameters.Add("@DescripcionSerie", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("SeriesName")
                    cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdateSeries"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()
                Next
                cm.Transaction.Commit()
                Finally
                    cm.Connection.Close()
                End Try
            End If
        End If
        cn.Close()
        cn.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns the withholding codes whose basetype is 'V' and category is 'P'. The SELECT's column
    ''' order matters, because SincronizarRetencionesSAPB1All reads the columns by position.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los códigos de retención de SAP B1 con el POS")>
    Function GetRetencionesSAPB1() As String
        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        ' The order is code, name, rate (PrctBsAmnt) and account, which maps to positions 0
        ' through 3 in the sync method.
        cm.CommandText = " select wtcode, WTName, PrctBsAmnt, Account  from owht where basetype = 'V' and category = 'P'"
        cm.CommandType = CommandType.Text
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Dim JSONString As String = JsonConvert.SerializeObject(ds)
        Return JSONString
    End Function

    ''' <summary>
    ''' Rebuilds the local withholding table from Datos.Tables(0) in one transaction. Unlike the
    ''' other sync methods, it sends no dates or user.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Public Function SincronizarRetencionesSAPB1All(TipoConexion As String, UrlERP As String, Datos As DataSet) As String

        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        If (Datos.Tables.Count > 0) Then
            If (Datos.Tables(0).Rows.Count > 0) Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cm.Connection = cn
                cm.Connection.Open()
                cm.Transaction = cm.Connection.BeginTransaction()
                Try
                ' It empties the withholding table before inserting, so only the codes in Datos
                ' remain after the commit.
                cm.CommandText = "DELETE NORVALOR_SAPRETENCIONES"
                cm.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cm.Parameters.Clear()
                    ' Columns are read by position, not name. A table whose columns come in
                    ' another order would put the rate into the name or the account into the rate.
                    cm.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item(0)
                    cm.Parameters.Add("@Nombre", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item(1)
                    ' The rate is sent as a Decimal parameter. A value that cannot be converted to
                    ' a decimal makes the call throw, which rolls back the whole sync.
                    cm.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item(2)
                    ' Every code is stored with the fixed type "IVA", whatever its source
                    ' category.
                    cm.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = "IVA"
                    cm.Parameters.Add("@Cuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item(3)
                    cm.CommandText = "NORVALOR_POS_InsertOrUpdateRetenciones"
                    cm.CommandType = CommandType.StoredProcedure
                    cm.ExecuteNonQuery()
                Next
                cm.Transaction.Commit()
                Finally
                    cm.Connection.Close()
                End Try
            End If
        End If
        cn.Close()
        cn.Dispose()
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns the items of one price list, with price, tax rate, group, unit and category data, as
    ''' JSON. IntervaloFecha limits the result to recently created or updated items only when it is
    ''' negative.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap")>
    Function GetArticulosSAPAll(ByVal CodListaPrecio As String, ByVal IntervaloFecha As Integer) As String
        Dim cn As New SqlConnection()
        Dim cm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cm.Connection = cn
        ' A timeout of 0 lets the query run without a time limit, since this wide join can take
        ' long on large item tables.
        cm.CommandTimeout = 0
        cm.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        ' Both date parameters are always added, but the SQL only refers to them when the date
        ' clause is appended below.
        cm.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
        ' Fecha1 is today plus IntervaloFecha. With -7 on day D, Fecha1 is D-7 and Fecha is D, so
        ' BETWEEN @Fecha1 AND @Fecha covers the last seven days, D included.
        cm.Parameters.Add("@Fecha1", SqlDbType.Date).Value = Date.Today.AddDays(IntervaloFecha)
        Dim cadenaFecha As String
        ' An item qualifies if either its creation date or its update date falls in the window.
        cadenaFecha = "and (oitm.createdate between @Fecha1 and @Fecha or oitm.updatedate between @Fecha1 and @Fecha)"
        ' The inner joins drop any item that has no row for the requested price list, no item
        ' group, no unit group, or a list number missing from OPLN. The left joins keep items that
        ' lack a tax code, manufacturer or category. A missing tax rate falls back to 16. When
        ' U_Pesable is empty, the sale and purchase units default to 'PZA', the quantities to 1
        ' and ManSerNum to 'N'. Each U_ field and its looked-up name becomes 'N/A' when empty.
        cm.CommandText = String.Format("select OITM.ItemCode,oitm.ItemName,oitm.ItmsGrpCod, itm1.PriceList, 
                                ISNULL(oitm.CodeBars,0) as CodBarra, ISNULL(itm1.Price,0) Price, ISNULL(oitm.TaxCodeAR,'') TaxCodeAR,  
                                ISNULL(OSTA.Rate,16) PorcImpueto,ISNULL(U_tipo_umv,0) U_Tipo_umv,  
                                ISNULL(DfltWH,'') CodigoAlmacenDefault, invntItem, oitb.ItmsGrpNam, oitm.onhand,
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
                                inner join OITB  
                                on oitm.ItmsGrpCod = OITB.ItmsGrpCod  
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
                                where itm1.pricelist = @CodListaPrecio {0}", IIf(IntervaloFecha < 0, cadenaFecha, ""))
        ' Only the date clause is inserted through String.Format; the price list code and the
        ' dates still go in as parameters. For IntervaloFecha of 0 or more, {0} is empty and every
        ' item on the list is returned.
        cm.CommandType = CommandType.Text
        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()
        ' The result holds one row per item on the requested list, with column names taken from
        ' the SQL aliases, such as CodBarra, PorcImpueto, Pesable and Categoria.
        Dim JSONString As String = JsonConvert.SerializeObject(ds)
        Return JSONString
    End Function
#End Region
End Class
