Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Imports System.Drawing

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "WebMethods"

    '---------------------------------------------------------------------------------
    '----------------------------SINCRONIZACIONES SAP B1--------------------------------
    '---------------------------------------------------------------------------------

    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")> _
    Public Function SincronizarArticulosSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String
        ' Price list, dollar rate and tax mode come from row 0 of the parametrization's first
        ' table. These reads sit outside any Try, so a missing row reaches the client as a fault,
        ' not as a status string.
        Dim CodListaPrecios As String
        Dim TasaDolar As Decimal
        Dim PuertoLibreImpuesto As Boolean = False
        Dim parametrizacion As New DataSet
        parametrizacion = GetParametrizacionSelectAll()
        CodListaPrecios = parametrizacion.Tables(0).Rows(0).Item("CodListaPrecio")
        TasaDolar = parametrizacion.Tables(0).Rows(0).Item("TasaDolar")
        PuertoLibreImpuesto = parametrizacion.Tables(0).Rows(0).Item("PuertoLibreImpuesto")

        Dim cn As New SqlConnection
        Dim sqlCmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim Dts As New DataSet
        Dim Estatus As String

        Dim dts1 As New DataSet
        Dim cn1 As New SqlConnection
        Dim sqlcmd1 As New SqlCommand
        Dim da1 As New SqlDataAdapter
        ' Both connection objects use the back-office connection string. Every write below goes
        ' through sqlcmd1 and cn1.
        cn1.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcmd1.Connection = cn1
        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlCmd.Connection = cn1
        sqlcmd1.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        sqlcmd1.CommandType = CommandType.StoredProcedure
        da1.SelectCommand = sqlcmd1
        ' Loads the warehouse parametrization. The adapter opens and closes cn1 itself, leaving it
        ' closed for the explicit Open further down.
        da1.Fill(dts1)
        'descargando arts almacen********************
        Estatus = ""
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                ' One open connection serves every row. The parameter list is cleared and rebuilt
                ' on each pass.
                sqlcmd1.Connection.Open()
                Try
                    For item = 0 To Datos.Tables(0).Rows.Count - 1
                        sqlcmd1.Parameters.Clear()
                        ' The per-row Try lets a bad row be recorded and the loop go on, unlike
                        ' CreateUpdateArticulosKLKPOS, which stops at the first failure.
                        Try
                            sqlcmd1.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("ItemCode")
                            sqlcmd1.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("ItemName")
                            sqlcmd1.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("ItmsGrpCod")
                            sqlcmd1.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("PriceList")
                            ' A CodBarra of "0" means no barcode. The item code is then used as
                            ' the barcode, and the row gets Existencia 1 instead of 0 (see the
                            ' next check).
                            If Datos.Tables(0).Rows(item).Item("CodBarra") = "0" Then
                                sqlcmd1.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("ItemCode")
                            Else
                                sqlcmd1.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("CodBarra")
                            End If

                            ' Every article takes the default warehouse from row 0 of the
                            ' parametrization's second table, not from the incoming row.
                            sqlcmd1.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = parametrizacion.Tables(1).Rows(0).Item("CodigoAlmacen")
                            If Datos.Tables(0).Rows(item).Item("CodBarra") = "0" Then
                                sqlcmd1.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                            Else
                                sqlcmd1.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                            End If

                            sqlcmd1.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                            ' Same tax rule as CreateUpdateArticulosKLKPOS, applied to TaxCodeAR:
                            ' empty becomes "IVA", "IVA_EXE" is exempt, and a free-port setup
                            ' forces "IVA_EXE" on every row.
                            If PuertoLibreImpuesto = False Then
                                If Datos.Tables(0).Rows(item).Item("TaxCodeAR") = "" Then
                                    sqlcmd1.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                                    sqlcmd1.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                Else
                                    sqlcmd1.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("TaxCodeAR")
                                    If Datos.Tables(0).Rows(item).Item("TaxCodeAR") = "IVA_EXE" Then
                                        sqlcmd1.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                    Else
                                        sqlcmd1.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                    End If
                                End If
                            Else
                                sqlcmd1.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                                sqlcmd1.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                            End If

                            sqlcmd1.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("SalUnitMsr")
                            sqlcmd1.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(item).Item("NumInSale")
                            sqlcmd1.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Pesable")
                            sqlcmd1.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                            ' An inventory item ("Y") gets CANTVENT_AUT 0 and any other value gets
                            ' 1, mirroring the ArtInv flag set below.
                            If Datos.Tables(0).Rows(item).Item("invntItem") = "Y" Then
                                sqlcmd1.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                            Else
                                sqlcmd1.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 1
                            End If
                            Dim MontoSINIVA, Precio As Decimal
                            MontoSINIVA = 0
                            Precio = 0
                            ' Price values are read as text with "." swapped for ",". The implicit
                            ' conversion that follows reads them with the current culture, so this
                            ' gives the intended number where the comma is the decimal separator.
                            ' With a fixed price ("Y"), Price is in local currency: 365 with rate
                            ' 36.5 gives 10.00 USD. Otherwise Price is in USD and is multiplied by
                            ' the rate.
                            If Datos.Tables(0).Rows(item).Item("U_PRECIOFIJO") = "Y" Then

                                MontoSINIVA = FormatNumber(Replace(Datos.Tables(0).Rows(item).Item("Price"), ".", ",") / TasaDolar, 2)
                                Precio = Replace(Datos.Tables(0).Rows(item).Item("Price"), ".", ",")

                            Else
                                MontoSINIVA = Replace(Datos.Tables(0).Rows(item).Item("Price"), ".", ",")
                                Precio = FormatNumber(Replace(Datos.Tables(0).Rows(item).Item("Price"), ".", ",") * TasaDolar, 2)

                            End If
                            Dim MontoConIVA As Decimal
                            ' Adds tax to the USD net: for example, 10.00 at PorcImpueto 16 gives
                            ' 10.00 + 1.60 = 11.60.
                            MontoConIVA = CDec(MontoSINIVA + (MontoSINIVA * (Replace(Datos.Tables(0).Rows(item).Item("PorcImpueto"), ".", ",") / 100)))


                            ' When IsRedondearMonto returns True, the gross is passed through
                            ' Picardecimales with 2 and raised by 0.01. It then goes through
                            ' Picardecimales with 2 once more in every case.
                            If IsRedondearMonto(MontoConIVA) Then
                                MontoConIVA = Picardecimales(MontoConIVA, 2)
                                MontoConIVA = MontoConIVA + 0.01D
                            End If
                            MontoConIVA = Picardecimales(MontoConIVA, 2)

                            ' The net is derived back from the adjusted gross, so that net plus
                            ' tax gives that 2-decimal gross. For example, 11.60 / 1.16 = 10, and
                            ' Precio = 10 × 36.5 = 365. This overwrites both values from the
                            ' branch above, and Precio is not rounded here.
                            MontoSINIVA = CDec(MontoConIVA / (1 + (Replace(Datos.Tables(0).Rows(item).Item("PorcImpueto"), ".", ",") / 100)))
                            Precio = MontoSINIVA * TasaDolar
                            sqlcmd1.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                            sqlcmd1.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = MontoSINIVA
                            sqlcmd1.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today()
                            sqlcmd1.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today()
                            ' Articles synchronized this way are always stamped with user "SA" and
                            ' marked Disponible.
                            sqlcmd1.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"
                            sqlcmd1.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("ItmsGrpNam")
                            ' PorcDescAuto receives the U_tipo_umv column unchanged.
                            sqlcmd1.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("U_tipo_umv")
                            If Datos.Tables(0).Rows(item).Item("invntItem") = "Y" Then
                                sqlcmd1.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = True
                            Else
                                sqlcmd1.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = False
                            End If
                            If Datos.Tables(0).Rows(item).Item("SellItem") = "Y" Then
                                sqlcmd1.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                            Else
                                sqlcmd1.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = False
                            End If
                            If Datos.Tables(0).Rows(item).Item("PrchseItem") = "Y" Then
                                sqlcmd1.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = True
                            Else
                                sqlcmd1.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = False
                            End If
                            ' An item that is not sellable is always sent as blocked. A sellable
                            ' item is blocked only when frozenFor is "Y".
                            If Datos.Tables(0).Rows(item).Item("SellItem") = "Y" Then
                                If Datos.Tables(0).Rows(item).Item("frozenFor") = "Y" Then
                                    sqlcmd1.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                                Else
                                    sqlcmd1.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                                End If
                            Else
                                sqlcmd1.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                            End If
                            ' The same Categoria value is sent as both the code and the category,
                            ' and the class code is fixed at "N/A".
                            sqlcmd1.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Categoria")
                            sqlcmd1.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = "N/A"
                            sqlcmd1.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Categoria")
                            sqlcmd1.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("NomCategoria")
                            sqlcmd1.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Tipo")
                            sqlcmd1.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("NomTipo")
                            sqlcmd1.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Composicion")
                            sqlcmd1.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("NomComposicion")
                            sqlcmd1.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("FormGeom")
                            sqlcmd1.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("NomFormGeom")
                            sqlcmd1.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Textura")
                            sqlcmd1.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("NomTextura")
                            sqlcmd1.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("DescAdicional")
                            sqlcmd1.Parameters.Add("@Color", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Color")
                            sqlcmd1.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("NomColor")
                            sqlcmd1.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("Medida")
                            sqlcmd1.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("UNMED")
                            sqlcmd1.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("CBM")
                            sqlcmd1.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                            ' ManSerNum "Y" becomes "SI"; any other value becomes "NO".
                            If Datos.Tables(0).Rows(item).Item("ManSerNum") = "Y" Then
                                sqlcmd1.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "SI"
                            Else
                                sqlcmd1.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "NO"
                            End If
                            sqlcmd1.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = False
                            sqlcmd1.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = "N/A"
                            sqlcmd1.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = "N/A"
                            sqlcmd1.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                            ' A FirmCode of -1 sends "N/A" as both brand code and brand name. IIf
                            ' evaluates both branches, so FirmName is read even then.
                            sqlcmd1.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(item).Item("FirmCode") = -1, "N/A", Datos.Tables(0).Rows(item).Item("FirmCode"))
                            sqlcmd1.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(item).Item("FirmCode") = -1, "N/A", Datos.Tables(0).Rows(item).Item("FirmName"))
                            sqlcmd1.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                            sqlcmd1.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                            sqlcmd1.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = Date.Today()
                            sqlcmd1.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0
                            sqlcmd1.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("UgpCode")
                            sqlcmd1.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("BuyUnitMsr")
                            sqlcmd1.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = CDec(Datos.Tables(0).Rows(item).Item("NumInBuy"))
                            ' When the row's Currency is DBNull, the primary currency of the price
                            ' list (PrimCurr) is used instead. Both columns appear in the query of
                            ' GetArticulosSAPAllPrecios.
                            sqlcmd1.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = IIf(IsDBNull(Datos.Tables(0).Rows(item).Item("Currency")), Datos.Tables(0).Rows(item).Item("PrimCurr"), Datos.Tables(0).Rows(item).Item("Currency"))
                            If Datos.Tables(0).Rows(item).Item("U_PRECIOFIJO") = "Y" Then
                                sqlcmd1.Parameters.Add("@PrecioFijo", SqlDbType.Bit).Value = True
                            Else
                                sqlcmd1.Parameters.Add("@PrecioFijo", SqlDbType.NVarChar).Value = False
                            End If

                            ' Uses a different stored procedure from CreateUpdateArticulosKLKPOS,
                            ' one that also takes the Nom* names, CodMoneda and PrecioFijo.
                            sqlcmd1.CommandText = "NORVALOR_POS_InsertOrUpdateArticulos"
                            sqlcmd1.CommandType = CommandType.StoredProcedure
                            sqlcmd1.ExecuteNonQuery()
                        Catch ex As Exception
                            Estatus &= "Fila " & item & ": " & ex.Message & vbCrLf
                        End Try
                    Next
                    ' Closed only after the loop, since per-row failures are caught inside it. The
                    ' warehouse dataset is then emptied.
                    sqlcmd1.Connection.Close()
                    sqlcmd1.Connection.Dispose()
                    dts1.Tables.Clear()

                Catch ex As Exception
                    ' Collects an error raised outside the per-row Try, such as one from Open, and
                    ' appends it to the status text.
                    Estatus &= ex.Message & vbCrLf
                End Try
            End If
        End If
        ' For example, two bad rows return "Fila 3: …" and "Fila 7: …" on separate lines, while
        ' the other rows are already written.
        If Estatus <> "" Then Return Estatus
        Return "SUCCESSFULL"
    End Function

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function GetExistenciaSAPAll(CodAlmacen As String) As String
        Dim cn As New SqlConnection
        Dim sqlcmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dts As New DataSet

        ' Reads from the second database behind KLKPOS_ConnectionStringSAP, not from the back
        ' office. CommandTimeout 0 removes the time limit.
        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        sqlcmd.Connection = cn
        sqlcmd.CommandTimeout = 0
        sqlcmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today()
        sqlcmd.Parameters.Add("@Fecha1", SqlDbType.Date).Value = Date.Today().AddDays(-10)
        ' The comma-separated warehouse list is split, and each entry is trimmed of spaces and
        ' single quotes. So "'01', '02'" and "01,02" both become @CodAlmacen0 = 01 and
        ' @CodAlmacen1 = 02 in "IN (@CodAlmacen0,@CodAlmacen1)". An empty input still yields one
        ' empty parameter, because Split returns a single empty element.
        Dim almacenes() As String = Split(CodAlmacen, ",")
        Dim nombresParametros As New List(Of String)
        For i = 0 To almacenes.Length - 1
            Dim nombreParametro As String = "@CodAlmacen" & i
            sqlcmd.Parameters.Add(nombreParametro, SqlDbType.NVarChar).Value = almacenes(i).Trim().Trim("'"c)
            nombresParametros.Add(nombreParametro)
        Next
        sqlcmd.CommandText = "select oitw.itemcode, oitw.whscode, oitw.onhand from oitw where oitw.Whscode IN (" & String.Join(",", nombresParametros) & ")"
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd
        da.Fill(dts)
        sqlcmd.Connection.Close()
        sqlcmd.Connection.Dispose()

        ' Clears the tables of the shared Globales.DatosAlm dataset, which is not otherwise read
        ' in this method.
        Globales.DatosAlm.Tables.Clear()

        Dim enSerie As String
        ' Newtonsoft writes the DataSet as an object keyed by table name, holding an array of
        ' rows. The columns itemcode, whscode and onhand are the names
        ' SincronizarExistenciaSAPB1All reads.
        enSerie = JsonConvert.SerializeObject(dts)
        Return enSerie
    End Function

    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")> _
    Public Function SincronizarExistenciaSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String
        Dim cn As New SqlConnection
        Dim sqlCmd As New SqlCommand
        Dim da As New SqlDataAdapter
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                ' The connection is assigned only when there are rows. With empty input,
                ' sqlCmd.Connection stays Nothing, which the check after the block depends on.
                cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                sqlCmd.Connection = cn
                sqlCmd.Connection.Open()
                Try
                ' There is no per-row Try. The first failing row ends the loop, the Finally closes
                ' the connection, and the exception reaches the client, while earlier rows stay
                ' written.
                For item As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    sqlCmd.Parameters.Clear()
                    sqlCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("itemcode")
                    sqlCmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(item).Item("whscode")
                    ' Stock goes through the same dot-to-comma swap as the prices before
                    ' conversion to Decimal.
                    sqlCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(item).Item("onhand"), ".", ",")
                    sqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today()
                    sqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today()
                    ' The user comes from the shared Globales.usuario value, not from the request.
                    sqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                    sqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistencia"
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.ExecuteNonQuery()

                Next
                Finally
                    sqlCmd.Connection.Close()
                End Try
            End If
        End If
        ' The check skips the cleanup for empty input, where no connection was assigned. Otherwise
        ' the connection, already closed by the Finally, is disposed.
        If sqlCmd.Connection IsNot Nothing Then
            sqlCmd.Connection.Close()
            sqlCmd.Connection.Dispose()
        End If
        ' Also returned when the input held no rows.
        Return "SUCCESSFULL"
    End Function

    <WebMethod(Description:="Devuelve los articulos de sap")>
    Public Function GetArticulosSAPAllPrecios(CodListaPrecio As String, IntervaloFecha As Integer) As String
        Dim cn As New SqlConnection
        Dim sqlcmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dts As New DataSet

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        sqlcmd.Connection = cn
        sqlcmd.CommandTimeout = 0
        sqlcmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        sqlcmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today()
        ' IntervaloFecha is added to today. A negative value such as -7 sets @Fecha1 seven days
        ' back, and only items created or updated between then and today are returned. Zero or a
        ' positive value adds no date filter at all.
        sqlcmd.Parameters.Add("@Fecha1", SqlDbType.Date).Value = Date.Today().AddDays(IntervaloFecha)
        Dim consultaConIntervaloFecha = "and (oitm.createdate between @Fecha1 and @Fecha or oitm.updatedate between @Fecha1 and @Fecha)"
        ' The inner joins drop items with no price row in the list or no matching price list. The
        ' left join keeps items with no tax code and gives them PorcImpueto 16. A missing price
        ' becomes 0.
        sqlcmd.CommandText = String.Format("select OITM.ItemCode, isnull(itm1.Price,0) Price,PriceList, Currency,OPLN.PrimCurr,ISNULL(OSTA.Rate,16) PorcImpueto 
                                from OITM 
                                inner join ITM1 
                                on oitm.itemcode = itm1.itemcode  
								inner join OPLN
								on ITM1.PriceList=OPLN.ListNum
                               	Left join OSTA
                               	on OITM.TaxCodeAR=OSTA.Code
                                where itm1.pricelist in (@CodListaPrecio) {0}", IIf(IntervaloFecha < 0, consultaConIntervaloFecha, ""))
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd
        da.Fill(dts)
        sqlcmd.Connection.Close()
        sqlcmd.Connection.Dispose()


        Dim enSerie As String
        ' The columns Price, PriceList, Currency, PrimCurr and PorcImpueto carry the names that
        ' SincronizarArticulosSAPB1All reads for its price and currency logic.
        enSerie = JsonConvert.SerializeObject(dts)
        Return enSerie
    End Function

#End Region


End Class
