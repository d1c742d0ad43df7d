Option Strict Off

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Newtonsoft.Json
Imports System.Data
Imports System.Data.OleDb

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "marzo 2023"

    ''' <summary>
    ''' Upserts each SAP item row through NORVALOR_POS_InsertOrUpdateArticulos, like the method in
    ''' the other partial file, but with a smaller parameter set and a different failure rule. A
    ''' failing row is recorded, and the loop moves on to the next row. The method returns
    ''' "SUCCESSFULL" when no row failed, or else one "Fila n: message" line per failed row, where n
    ''' is the zero-based row index. Errors before the loop, such as an empty parametrization, are
    ''' not caught and reach the caller as a fault.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS usando el integrador")>
    Public Function SincronizarArticulosSAPB1AllIntegrador(Datos As DataSet) As String

        Dim PrecioUSD As Decimal
        Dim TasaCambiaria As Decimal
        Dim CodListaPrecioUSD As String
        Dim PuertoLibreImpuesto As Boolean = False

        Dim DatosParametrizacion As New DataSet
        ' Only row 0 of table 0 (price list codes, rate and free-port flag) and row 0 of table 1
        ' (default warehouse) are read.
        DatosParametrizacion = GetParametrizacionSelectAll()

        CodListaPrecioUSD = DatosParametrizacion.Tables(0).Rows(0).Item("CodListaPrecio")
        TasaCambiaria = DatosParametrizacion.Tables(0).Rows(0).Item("TasaDolar")
        PuertoLibreImpuesto = DatosParametrizacion.Tables(0).Rows(0).Item("PuertoLibreImpuesto")

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        Dim dsCorrelativosSAP As New DataSet

        Dim RespuestaInsert As String
        Dim Sincronizando As Boolean = True
        Dim ExisteClienteDistribucion As String = ""

        ' connNORVALOR and cmdNORVALOR do all the work here. The command first fills ds with the
        ' warehouse parametrization, then is reused for every upsert.
        Dim connNORVALOR As New SqlConnection
        Dim cmdNORVALOR As New SqlCommand
        Dim daNORVALOR As New SqlDataAdapter

        connNORVALOR.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmdNORVALOR.Connection = connNORVALOR

        Dim PrecioBS As Decimal
        Dim PrecioDolar As Decimal

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = connNORVALOR

        'obtengo los almacenes a los cuales se transfiere
        cmdNORVALOR.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        cmdNORVALOR.CommandType = CommandType.StoredProcedure
        daNORVALOR.SelectCommand = cmdNORVALOR
        ' Fill opens and closes the connection by itself. That is why the With block below opens
        ' it explicitly before the row loop.
        daNORVALOR.Fill(ds)

        RespuestaInsert = ""

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                With cmdNORVALOR
                    ' One connection stays open for the whole loop and is closed only after it,
                    ' since failures inside the loop are caught row by row.
                    .Connection.Open()

                    For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1

                        Dim MontoFinal As Decimal
                        Dim Monto As Decimal
                        Dim CodListaPrecio As String

                        ' Parameters are cleared outside the Try, so a row that failed halfway
                        ' never leaves its parameters for the next row.
                        .Parameters.Clear()

                        Try

                            .Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                            .Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemName")
                            .Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpCod")
                            .Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("PriceList")

                            ' "0" is what the item query's ISNULL(CodeBars,0) returns for a
                            ' missing barcode. Such items send their item code as the barcode,
                            ' with existence 1.
                            If (Datos.Tables(0).Rows(i).Item("CodBarra") = "0") Then
                                .Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                            Else
                                .Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodBarra")
                            End If

                            .Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables(1).Rows(0).Item("CodigoAlmacen")
                            ' CANTVENT_AUT is always 0 here, whatever invntItem holds.
                            .Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0

                            If (Datos.Tables(0).Rows(i).Item("CodBarra") = "0") Then
                                .Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                            Else
                                .Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                            End If

                            PrecioDolar = 0
                            PrecioBS = 0

                            CodListaPrecio = Datos.Tables(0).Rows(i).Item("PriceList")

                            'si para la sucursal la moneda en la cual esta el sap es dolar vamos a ponerlo en precio 
                            PrecioDolar = (Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ","))
                            ' Price arrives with a dot as the decimal mark. Replace changes it to
                            ' a comma, and the conversion reads that correctly only under a
                            ' culture whose decimal separator is the comma.
                            PrecioBS = FormatNumber(CDbl(Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",")) * TasaCambiaria, 2)



                            ' Price 20 with PorcImpueto 16 gives Monto 20 + 3.2 = 23.2. It gains
                            ' one cent only when IsRedondearMonto says so, then goes through
                            ' Picardecimales with 2. The tax is then taken back out: 23.2 / 1.16 =
                            ' 20, and at rate 40 the bolivar price is 800.
                            Monto = PrecioDolar + PrecioDolar * ((Replace(Datos.Tables(0).Rows(i).Item("PorcImpueto"), ".", ",")) / 100)

                            If IsRedondearMonto(Monto) Then
                                Monto = Picardecimales(Monto, 2)
                                Monto = Monto + 0.01D
                            End If

                            'Aplicamos los dos decimales
                            Monto = Picardecimales(Monto, 2)

                            'el calculo lo haremos de dolar a bolivares
                            PrecioDolar = Monto / (1 + (Replace(Datos.Tables(0).Rows(i).Item("PorcImpueto"), ".", ",")) / 100)

                            PrecioBS = PrecioDolar * TasaCambiaria

                            ' For the bolivar price list, the raw Price is sent as @Precio, and
                            ' Price divided by the rate, formatted to two decimals, is sent as
                            ' @PrecioUsd (800 / 40 = 10.00). Any other list sends the values
                            ' computed above.
                            If CodListaPrecio = DatosParametrizacion.Tables(0).Rows(0).Item("CodListaBs") Then
                                .Parameters.Add("@Precio", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",")
                                .Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = FormatNumber(CDbl(Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",")) / TasaCambiaria, 2)

                            Else
                                .Parameters.Add("@Precio", SqlDbType.Decimal).Value = PrecioBS
                                .Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioDolar

                                If Datos.Tables(0).Rows(i).Item("U_PRECIOFIJO") = "Y" Then
                                End If

                            End If

                            .Parameters.Add("@Estatus", SqlDbType.Bit).Value = False

                            ' The free-port flag overrides the SAP tax code, making every item
                            ' "IVA_EXE". Otherwise, an empty TaxCodeAR becomes "IVA", and only
                            ' "IVA_EXE" is flagged exempt in the next block.
                            If Not PuertoLibreImpuesto Then
                                If Datos.Tables(0).Rows(i).Item("TaxCodeAR") = "" Then
                                    .Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                                Else
                                    .Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("TaxCodeAR")
                                End If
                            Else
                                .Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                            End If


                            If Not PuertoLibreImpuesto Then
                                If Datos.Tables(0).Rows(i).Item("TaxCodeAR") = "IVA_EXE" Then
                                    .Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                Else
                                    .Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                End If
                            Else
                                'para el puerto libre asignamos que es producto excento
                                .Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                            End If

                            ' The sale unit is taken from U_tipo_umv, and the factor is always 1,
                            ' regardless of SalUnitMsr and NumInSale.
                            .Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("U_tipo_umv")
                            .Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = "1"

                            ' A five-character barcode marks a weighed item: "12345" gives "Si". A
                            ' thirteen-digit barcode, or "0", gives "No".
                            If Len(Datos.Tables(0).Rows(i).Item("CodBarra")) = 5 Then
                                .Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = "Si"
                            Else
                                .Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = "No"
                            End If

                            .Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1


                            If Datos.Tables(0).Rows(i).Item("U_PRECIOFIJO") = "Y" Then
                                .Parameters.Add("@PrecioFijo", SqlDbType.Bit).Value = True
                            Else
                                .Parameters.Add("@PrecioFijo", SqlDbType.Bit).Value = False
                            End If

                            .Parameters.Add("@FechaCreacion", SqlDbType.[Date]).Value = Date.Today
                            .Parameters.Add("@FechaModificacion", SqlDbType.[Date]).Value = Date.Today
                            ' @Usuario receives the item group name from ItmsGrpNam.
                            .Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpNam")

                            .CommandText = "NORVALOR_POS_InsertOrUpdateArticulos"
                            .CommandType = CommandType.StoredProcedure
                            .ExecuteNonQuery()

                        Catch ex As Exception
                            ' Each failure appends one line and the loop continues with the next
                            ' row. Rows written earlier stay written.
                            RespuestaInsert = RespuestaInsert & "Fila " & i & ": " & ex.Message & vbCrLf
                        End Try

                    Next


                    .Connection.Close()
                    .Connection.Dispose()

                    ' Clears the warehouse tables that were filled before the loop.
                    ds.Tables.Clear()


                End With


            End If

        End If

        If RespuestaInsert <> "" Then
            Return RespuestaInsert
        End If

        Return "SUCCESSFULL"


    End Function

    ''' <summary>
    ''' Reads one item in one price list from the SAP B1 tables and returns a two-element array.
    ''' Element 0 holds the result rows serialized to JSON by Newtonsoft. Element 1 holds whatever
    ''' GetPreciosArticulosSAPB1integrador returns for the item and the POS price lists.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap filtrados por sucursal")>
    Public Function GetArticulosSAPIntegradorConsolidado(ByVal CodListaPrecioPrincipal As String, Articulo As String, ByVal ListasPreciosPOS As String) As String()

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' The upper bound 1 gives indexes 0 and 1, so the array holds exactly two elements.
        Dim lista(1) As String

        Dim sqlSelect As String

        conn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = conn
        cmd.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
        ' A null price list is bound as an empty string rather than as a null value.
        cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = If(CodListaPrecioPrincipal, "")

        ' The inner join with OITW yields one row per warehouse record of the item, so an item can
        ' come back as several rows with the same price. ISNULL supplies these defaults: barcode
        ' 0, price 0, empty tax code, tax rate 16 and U_Tipo_umv 0. When U_Pesable is empty, the
        ' item reads as 'NO' for weighing, with 'PZA' units, factors of 1 and ManSerNum 'N'. Empty
        ' classification fields give 'N/A' for both code and name.
        sqlSelect = "select OITM.ItemCode,oitm.ItemName,oitm.ItmsGrpCod, itm1.PriceList," & vbCrLf &
       "       ISNULL(oitm.CodeBars,0) as CodBarra, ISNULL(itm1.Price,0) Price, isnull(oitm.TaxCodeAR,'') TaxCodeAR, " & vbCrLf &
       "       ISNULL(OSTA.Rate,16) PorcImpueto,ISNULL(U_tipo_umv,0) U_Tipo_umv, " & vbCrLf &
       "       ISNULL(Oitw.WhsCode,'') CodigoAlmacenDefault, OITM.invntItem, oitb.ItmsGrpNam, oitm.onhand," & vbCrLf &
       "	   isnull(U_POS_TIPO_DIST,1) U_POS_TIPO_DIST,oitm.VATLiable,ManSerNum," & vbCrLf &
       "	   OITM.SellItem,OITM.PrchseItem,OITM.frozenFor," & vbCrLf &
       "	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,'NO',U_Pesable)) Pesable," & vbCrLf &
       "	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.SalUnitMsr,'PZA'),OITM.SalUnitMsr)) SalUnitMsr," & vbCrLf &
       "	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.NumInSale,1),OITM.NumInSale)) NumInSale," & vbCrLf &
       "	   (IIF(U_CAT Is Null or LEN(U_CAT)=0,'N/A',U_CAT)) Categoria," & vbCrLf &
       "	   (IIF(U_CAT Is Null or LEN(U_CAT)=0,'N/A',(CAT.Name))) NomCategoria," & vbCrLf &
       "	   (IIF(U_NIV_I Is Null or LEN(U_NIV_I)=0,'N/A',U_NIV_I)) Tipo," & vbCrLf &
       "	   (IIF(U_NIV_I Is Null or LEN(U_NIV_I)=0,'N/A',(TIP.Name ))) NomTipo," & vbCrLf &
       "	   (IIF(U_NIV_II Is Null or LEN(U_NIV_II)=0,'N/A',U_NIV_II)) Composicion," & vbCrLf &
       "	   (IIF(U_NIV_II Is Null or LEN(U_NIV_II)=0,'N/A',(COMP.Name ))) NomComposicion," & vbCrLf &
       "	   (IIF(U_NIV_III Is Null or LEN(U_NIV_III)=0,'N/A',U_NIV_III)) FormGeom," & vbCrLf &
       "	   (IIF(U_NIV_III Is Null or LEN(U_NIV_III)=0,'N/A',(FORMG.Name ))) NomFormGeom," & vbCrLf &
       "	   (IIF(U_NIV_IV Is Null or LEN(U_NIV_IV)=0,'N/A',U_NIV_IV)) Textura," & vbCrLf &
       "	   (IIF(U_NIV_IV Is Null or LEN(U_NIV_IV)=0,'N/A',(TEX.Name))) NomTextura," & vbCrLf &
       "	   (IIF(U_NIV_V Is Null or LEN(U_NIV_V)=0,'N/A',U_NIV_V)) DescAdicional," & vbCrLf &
       "	   (IIF(U_NIV_VI Is Null or LEN(U_NIV_VI)=0,'N/A',U_NIV_VI)) Color," & vbCrLf &
       "	   (IIF(U_NIV_VI Is Null or LEN(U_NIV_VI)=0,'N/A',(COL.Name )))NomColor," & vbCrLf &
       "	   (IIF(U_MED Is Null or LEN(U_MED)=0,'N/A',U_MED)) Medida," & vbCrLf &
       "	   (IIF(U_UNMED Is Null or LEN(U_UNMED)=0,'N/A',U_UNMED)) UNMED," & vbCrLf &
       "	   (IIF(U_CBM Is Null or LEN(U_CBM)=0,'N/A',U_CBM)) CBM," & vbCrLf &
       "	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,'N',OITM.ManSerNum)) ManSerNum," & vbCrLf &
       "	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.BuyUnitMsr,'PZA'),OITM.BuyUnitMsr)) BuyUnitMsr," & vbCrLf &
       "	   (IIF(U_Pesable Is Null or LEN(U_Pesable)=0,ISNULL(OITM.NumInBuy,1),OITM.NumInBuy)) NumInBuy," & vbCrLf &
       "	   OUGP.UgpCode," & vbCrLf &
       "	   OITM.FirmCode," & vbCrLf &
       "	   OMRC.FirmName," & vbCrLf &
       "	   ITM1.Currency," & vbCrLf &
       "	   OPLN.PrimCurr," & vbCrLf &
       "       OITM.U_PRECIOFIJO" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
       "       from OITM  " & vbCrLf &
       "       inner join ITM1  " & vbCrLf &
       "       on oitm.itemcode = itm1.itemcode  " & vbCrLf &
       "       Inner Join Oitw " & vbCrLf &
       "       On Oitw.ItemCode = Oitm.ItemCode " & vbCrLf &
       "       Inner Join Owhs " & vbCrLf &
       "       on Owhs.WhsCode = Oitw.WhsCode " & vbCrLf &
       "       Inner Join OITB " & vbCrLf &
       "       on OITB.ItmsGrpCod = OITM.ItmsGrpCod   " & vbCrLf &
       "	   inner join OUGP" & vbCrLf &
       "	   on OITM.UgpEntry=OUGP.UgpEntry  " & vbCrLf &
       "	   inner join OPLN" & vbCrLf &
       "	   on ITM1.PriceList=OPLN.ListNum" & vbCrLf &
       "       Left join OSTA" & vbCrLf &
       "       on OITM.TaxCodeAR=OSTA.Code" & vbCrLf &
       "	   LEFT join OMRC" & vbCrLf &
       "	   on OITM.FirmCode=OMRC.FirmCode" & vbCrLf &
       "	   left join [dbo].[@CATEGORIA] as CAT" & vbCrLf &
       "	   on OITM.U_CAT=CAT.Code" & vbCrLf &
       "	   left join [dbo].[@NIVI] as TIP" & vbCrLf &
       "	   on OITM.U_NIV_I=TIP.Code" & vbCrLf &
       "	   left join [dbo].[@NIVII] as COMP" & vbCrLf &
       "	   on OITM.U_NIV_II=COMP.Code" & vbCrLf &
       "	   left join [dbo].[@NIVIII] as FORMG" & vbCrLf &
       "	   on OITM.U_NIV_III=FORMG.Code" & vbCrLf &
       "	   left join [dbo].[@NIVIV] as TEX" & vbCrLf &
       "	   on OITM.U_NIV_IV=TEX.Code" & vbCrLf &
       "	   left join [dbo].[@NIVVI] as COL" & vbCrLf &
       "	   on OITM.U_NIV_VI=COL.Code" & vbCrLf &
       "       where itm1.pricelist = @CodListaPrecio and oitm.itemcode = @Articulo"


        ' ITM1, OITW, OWHS, OITB, OUGP and OPLN are joined with inner joins. An item lacking any
        ' of those records returns no rows, and element 0 then holds an empty table.
        cmd.CommandText = sqlSelect

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' Newtonsoft writes a DataSet as an object keyed by table name, so the caller receives
        ' {"Table":[...]} with one object per row.
        lista(0) = JsonConvert.SerializeObject(ds)
        lista(1) = GetPreciosArticulosSAPB1integrador(Articulo, ListasPreciosPOS)

        Return lista

    End Function
#End Region


End Class
