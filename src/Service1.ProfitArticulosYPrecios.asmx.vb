Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Reads the first table of Datos and, for each row, fills about sixty parameters of
    ''' NORVALOR_POS_InsertOrUpdateArticulosProfit. Only a few come from the row (code, name, line,
    ''' barcodes, tax, sale unit, serial flag); the rest are fixed defaults or the warehouse and
    ''' price list passed in. No transaction is opened, so each row's calls stand on their own. The
    ''' first row that throws stops the loop, and rows written before it stay written. The result is
    ''' "SUCCESSFULL", or "co_art: message" for the failing row.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de PROFIT con el POS")>
    Public Function ProfitSincronizarArticulos(
                                               ByVal Datos As DataSet,
                                               ByVal CodigoAlmacen As String,
                                               ByVal CodListaPrecio As String
                                               ) As String

        ' One command and one connection are reused for every row, so each row has to reset the
        ' parameter collection before adding its own.
        Dim cmd As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        ' With no tables or no rows the connection is never opened, cmd.Connection stays Nothing,
        ' and the method goes straight to the final return with "SUCCESSFULL".
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnx
                ' A single connection stays open for the whole loop and is closed either by the
                ' Catch or after the loop.
                cmd.Connection.Open()

                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        ' Without this, the previous row's parameters, or the two left by the
                        ' barcode call, would still be on the command and would be sent again with
                        ' this row.
                        cmd.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim NomArticulo As String
                        Dim GrpArticulo As String
                        ' Both barcode fields are kept as Object so that DBNull can be tested
                        ' before any string conversion.
                        Dim CodBarra_Ref As Object
                        Dim CodBarra_Mod As Object
                        Dim CodBarra As String
                        Dim CodigoAlmacenDefault As String
                        Dim ListaPrecio As String
                        Dim Existencia As Decimal
                        Dim Estatus As Boolean
                        Dim Exento As Boolean
                        Dim Impuesto As Object
                        Dim UMVenta As String
                        Dim FactorUM As Object
                        Dim Pesable As String
                        Dim TIPO_DIST As Integer
                        Dim CANTVENT_AUT As Integer
                        Dim FechaCreacion As Date
                        Dim FechaModificacion As Date
                        Dim UsuarioSistema As String
                        Dim NomGrpArticulo As String
                        Dim PorcDescAuto As String
                        Dim ArtInv As Boolean
                        Dim ArtVent As Boolean
                        Dim ArtCompra As Boolean
                        Dim Bloqueado As Boolean
                        Dim Cod_Categoria As String
                        Dim Cod_Clase As String
                        Dim Categoria As String
                        Dim NomCategoria As String
                        Dim Tipo As String
                        Dim NomTipo As String
                        Dim Composicion As String
                        Dim NomComposicion As String
                        Dim FormGeom As String
                        Dim NomFormGeom As String
                        Dim Textura As String
                        Dim NomTextura As String
                        Dim DescAdicional As String
                        Dim Color As String
                        Dim NomColor As String
                        Dim Medida As String
                        Dim UndMedida As String
                        Dim CBM As String
                        Dim Serial As String
                        Dim IdSubgrupo As String
                        Dim Subgrupo As String
                        Dim Departamento As String
                        Dim Marca As String
                        Dim NomMarca As String
                        Dim Perecedero As Boolean
                        Dim Lote As String
                        Dim FechaExpiracion As Date
                        Dim CostoUSD As Decimal
                        Dim CostoBs As Decimal
                        Dim AlicuotaTransporte As Decimal
                        Dim AlicuotaImpuesto As Decimal
                        Dim AlicuotaOtros As Decimal
                        Dim CostoUnitarioTotalBs As Decimal
                        Dim CostoUnitarioTotalOM As Decimal
                        Dim IDGrpUndMedida As String
                        Dim UMCompra As String
                        Dim FactorUMCompra As Decimal
                        Dim CodMoneda As String
                        Dim Precio As Decimal
                        Dim PrecioUsd As Decimal

                        ' A missing column raises an exception here, which the Catch below turns
                        ' into the "co_art: message" result for this row.
                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim
                        CodBarra_Ref = Datos.Tables(0).Rows(i).Item("codigoBarra_Ref")
                        CodBarra_Mod = Datos.Tables(0).Rows(i).Item("codigoBarra_Mod")
                        NomArticulo = Datos.Tables(0).Rows(i).Item("art_des").ToString.Trim
                        GrpArticulo = Datos.Tables(0).Rows(i).Item("co_lin").ToString.Trim
                        CodigoAlmacenDefault = CodigoAlmacen
                        ListaPrecio = CodListaPrecio
                        ' Existencia is a fixed 1 here. Per-warehouse stock is written separately
                        ' by ProfitSincronizarExistencias through its own procedure.
                        Existencia = 1
                        Estatus = 0

                        ' A tax percentage of exactly 0 marks the article as exempt. Any other
                        ' value, for example 16, gives Exento = False.
                        If Datos.Tables(0).Rows(i).Item("porcentaje") = 0 Then
                            Exento = 1
                        Else
                            Exento = 0
                        End If
                        ' Impuesto and FactorUM are passed on as the raw row objects, so a DBNull
                        ' in the row reaches the parameter unchanged.
                        Impuesto = Datos.Tables(0).Rows(i).Item("tipo_iva")
                        ' ToString on a DBNull gives an empty string, so UMVenta is never Nothing
                        ' even when the unit is missing.
                        UMVenta = Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim()
                        FactorUM = Datos.Tables(0).Rows(i).Item("equivalencia")
                        If Not IsDBNull(Datos.Tables(0).Rows(i).Item("uni_venta")) Then
                            ' Only an exact, trimmed "KG" makes the article weighable. "kg" or
                            ' "KGS" give "NO".
                            Pesable = IIf(UMVenta = "KG", "SI", "NO")
                        Else
                            Pesable = "NO"
                        End If
                        TIPO_DIST = 1
                        CANTVENT_AUT = 0
                        FechaCreacion = Date.Today
                        FechaModificacion = Date.Today
                        ' The same usuario value is stamped on every row of the batch.
                        UsuarioSistema = usuario
                        NomGrpArticulo = Datos.Tables(0).Rows(i).Item("nombre_linea").ToString.Trim
                        PorcDescAuto = "0"
                        ' The type is compared after ToUpper, so "s" and "S" both give ArtInv =
                        ' False. Any other value, including an empty one from DBNull, gives True.
                        ArtInv = IIf(Datos.Tables(0).Rows(i).Item("tipo").ToString.ToUpper = "S", 0, 1)
                        ArtVent = 1
                        ArtCompra = 0
                        Bloqueado = 0
                        ' These attributes are not present in the source rows, so every article is
                        ' sent with the literal placeholder "N/A".
                        Cod_Categoria = "N/A"
                        Cod_Clase = "N/A"
                        Categoria = "N/A"
                        NomCategoria = "N/A"
                        Tipo = "N/A"
                        NomTipo = "N/A"
                        Composicion = "N/A"
                        NomComposicion = "N/A"
                        FormGeom = "N/A"
                        NomFormGeom = "N/A"
                        Textura = "N/A"
                        NomTextura = "N/A"
                        DescAdicional = "N/A"
                        Color = "N/A"
                        NomColor = "N/A"
                        Medida = "N/A"
                        UndMedida = "N/A"
                        CBM = "N/A"
                        ' A true maneja_serial value gives "SI" and anything false gives "NO"; the
                        ' procedure receives text, not a bit.
                        Serial = IIf(Datos.Tables(0).Rows(i).Item("maneja_serial"), "SI", "NO")
                        IdSubgrupo = ""
                        Subgrupo = ""
                        Departamento = "N/A"
                        Marca = "N/A"
                        NomMarca = "N/A"
                        Perecedero = 0
                        Lote = ""
                        FechaExpiracion = Date.Today
                        ' Costs and prices are all sent as zero here. The price values are written
                        ' by ProfitSincronizarPrecios and ProfitSincronizarPreciosTodos through
                        ' NORVALOR_POS_InsertOrUpdateArticulosPrecios.
                        CostoUSD = 0
                        CostoBs = 0
                        AlicuotaTransporte = 0
                        AlicuotaImpuesto = 0
                        AlicuotaOtros = 0
                        CostoUnitarioTotalBs = 0
                        CostoUnitarioTotalOM = 0
                        ' Purchase unit data is fixed: group "DEFAULT", unit "PZA" with factor 1,
                        ' and currency "USD".
                        IDGrpUndMedida = "DEFAULT"
                        UMCompra = "PZA"
                        FactorUMCompra = 1
                        CodMoneda = "USD"
                        Precio = 0
                        PrecioUsd = 0

                        ' Main barcode precedence: a non-blank trimmed codigoBarra_Ref, else a
                        ' non-blank trimmed codigoBarra_Mod, else the article code itself.
                        ' Example: co_art "A1", Ref DBNull, Mod " 775 " gives CodBarra "775".
                        CodBarra = CodArticulo

                        If Not IsDBNull(CodBarra_Ref) Then
                            If CodBarra_Ref.ToString.Trim <> "" Then
                                CodBarra = CodBarra_Ref.ToString.Trim
                            End If
                        End If

                        ' The test is whether CodBarra still equals the article code, not whether
                        ' Ref was used. So co_art "A1" with Ref "A1" and Mod "B2" still ends with
                        ' CodBarra "B2". Both operands of And are evaluated, which is harmless
                        ' here because IsDBNull accepts any value.
                        If CodBarra = CodArticulo And Not IsDBNull(CodBarra_Mod) Then

                            ' CodBarra_Mod is replaced by its trimmed string only on this path.
                            ' When Ref supplied the barcode, it keeps its original row value for
                            ' the check at the second procedure call.
                            CodBarra_Mod = CodBarra_Mod.ToString.Trim
                            If CodBarra_Mod <> "" Then
                                CodBarra = CodBarra_Mod
                            End If
                        End If

                        ''Preparar los datos para el store procedure
                        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        cmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = NomArticulo
                        ' Same value as GrpArticulo, read again from the row.
                        cmd.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("co_lin").ToString.Trim
                        cmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
                        cmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = CodigoAlmacenDefault
                        cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio
                        cmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
                        cmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
                        cmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = Exento
                        ' Tax type and unit factor go out untyped. A value the parameter type
                        ' cannot convert fails at ExecuteNonQuery and ends the loop for this row.
                        cmd.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Impuesto
                        cmd.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = UMVenta
                        cmd.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = FactorUM
                        cmd.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = Pesable
                        cmd.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = TIPO_DIST
                        cmd.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = CANTVENT_AUT
                        cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
                        cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = UsuarioSistema
                        cmd.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = NomGrpArticulo
                        cmd.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = PorcDescAuto
                        cmd.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = ArtInv
                        cmd.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = ArtVent
                        cmd.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = ArtCompra
                        cmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = Bloqueado
                        cmd.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = Cod_Categoria
                        cmd.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = Cod_Clase
                        cmd.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
                        cmd.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = NomCategoria
                        cmd.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Tipo
                        cmd.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = NomTipo
                        cmd.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = Composicion
                        cmd.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = NomComposicion
                        cmd.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = FormGeom
                        cmd.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = NomFormGeom
                        cmd.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = Textura
                        cmd.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = NomTextura
                        cmd.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = DescAdicional
                        cmd.Parameters.Add("@Color", SqlDbType.NVarChar).Value = Color
                        cmd.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = NomColor
                        cmd.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = Medida
                        cmd.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = UndMedida
                        cmd.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = CBM
                        cmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
                        cmd.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = IdSubgrupo
                        cmd.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = Subgrupo
                        cmd.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = Departamento
                        cmd.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = Marca
                        cmd.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = NomMarca
                        cmd.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = Perecedero
                        cmd.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = Lote
                        cmd.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = FechaExpiracion
                        cmd.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = CostoUSD
                        cmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = CostoBs
                        cmd.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = AlicuotaTransporte
                        cmd.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = AlicuotaImpuesto
                        cmd.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = AlicuotaOtros
                        cmd.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = CostoUnitarioTotalBs
                        cmd.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = CostoUnitarioTotalOM
                        cmd.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = IDGrpUndMedida
                        cmd.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = UMCompra
                        cmd.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = FactorUMCompra
                        cmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = CodMoneda
                        cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                        cmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUsd

                        ' CommandType must be StoredProcedure so that CommandText is run as a
                        ' procedure name with the named parameters above. The barcode call below
                        ' relies on the same setting.
                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosProfit"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()

                        ' A non-empty codigoBarra_Mod is always registered as an extra barcode for
                        ' the article, even when it was already chosen as the main CodBarra above.
                        If Not IsDBNull(CodBarra_Mod) Then

                            ' When Ref supplied the barcode, this compares the untrimmed row
                            ' value. Otherwise it compares the value trimmed earlier.
                            If CodBarra_Mod <> "" Then
                                ' The barcode procedure receives only article and barcode, so the
                                ' sixty-odd article parameters must be removed first.
                                cmd.Parameters.Clear()
                                cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                                cmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra_Mod
                                cmd.CommandText = "NORVALOR_POS_InsertOrUpdateBarra"
                                cmd.CommandType = CommandType.StoredProcedure
                                cmd.ExecuteNonQuery()
                            End If
                        End If
                    Catch ex As Exception
                        ' The connection is closed here because the Return skips the cleanup after
                        ' the loop. For example, a failure on article "A7" returns "A7: " followed
                        ' by the exception text, and the remaining rows are not processed.
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        Return "" & Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim & ": " & ex.Message
                    End Try
                Next
            End If
        End If

        ' Connection is Nothing only when the input had no rows. Otherwise the loop finished and
        ' the connection is still open.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        ' The same fixed string is returned after a full run and when there was nothing to
        ' process.
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Performs an HTTP GET on the ListaDePrecio endpoint under UrlAPIProfit and returns the body
    ''' text unchanged. Any failure returns the exception message instead, so callers can only tell
    ''' the two cases apart by the text.
    ''' </summary>
    <WebMethod(Description:="Obtiene los precios de PROFIT según la lista de precio")>
    Public Function ProfitGetPreciosByCodListaPrecio(ByVal CodListaPrecio As String, ByVal CodAlmacen As String) As String
        Dim webClient As New System.Net.WebClient
        ' DownloadString decodes the response body with this encoding, so the body is read as
        ' UTF-8.
        webClient.Encoding = System.Text.Encoding.UTF8
        Dim parameters As New Dictionary(Of String, Object)

        Try

            Dim url As String
            Dim urlBase As String
            Dim response As String

            Dim jsonObject As JObject

            urlBase = UrlAPIProfit

            ' The codes are inserted into the query string as given, without URL encoding, so they
            ' must already be valid query text. For example, list "01" and warehouse "A1" give
            ' "{base}/ListaDePrecio?tipo_precio=01&co_alma=A1".
            url = String.Format("{0}/ListaDePrecio?tipo_precio={1}&co_alma={2}", urlBase, CodListaPrecio, CodAlmacen)

            response = webClient.DownloadString(url)

            Return response
        Catch ex As Exception

            ' Network, HTTP status and URL errors all end here and come back as plain text in
            ' place of the data.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' For each row, turns the PROFIT amount into a tax-free USD price and a local price at
    ''' TasaUSD, then writes both through NORVALOR_POS_InsertOrUpdateArticulosPrecios. The first
    ''' failing row closes the connection and returns only the exception message, without the
    ''' article code. Earlier rows stay written.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los precios de PROFIT con el POS")>
    Public Function ProfitSincronizarPrecios(
                                               ByVal Datos As DataSet,
                                               ByVal TasaUSD As Decimal
                                               ) As String

        Dim cmd As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnx
                cmd.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim Precio As Decimal
                        Dim PrecioUSD As Decimal
                        Dim PrecioSinImpuesto As Decimal

                        ' The amount is converted to Decimal when assigned, so a DBNull monto
                        ' throws and ends the loop at this row.
                        PrecioSinImpuesto = Datos.Tables(0).Rows(i).Item("monto")

                        If Datos.Tables(0).Rows(i).Item("incluye_imp") Then
                            ' Removes an included tax. For example, monto 116 with porcentaje 16
                            ' gives 116 / 1.16 = 100. Rows whose incluye_imp is false keep monto
                            ' as is.
                            PrecioSinImpuesto = PrecioSinImpuesto / (1 + (Datos.Tables(0).Rows(i).Item("porcentaje") / 100))
                        End If


                        ' The net amount is taken as the USD price without any conversion, so
                        ' monto must already be in dollars.
                        PrecioUSD = PrecioSinImpuesto

                        ' Local price equals the USD price times the rate. For example, 100 × 36.5
                        ' gives 3650. A TasaUSD of 0 writes a local price of 0.
                        Precio = PrecioUSD * TasaUSD

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim

                        ''Preparar los datos para el store procedure
                        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                        cmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUSD


                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        ' Unlike the other sync methods, this message does not name the failing
                        ' article.
                        Return ex.Message
                    End Try
                Next
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Uses the same tax-removal and rate arithmetic as ProfitSincronizarPrecios, and writes to the
    ''' same procedure name with a larger parameter set. The extra parameters are the price list, a
    ''' zero CostoBs, an empty default warehouse, "USD", the user and the current time. A failure
    ''' returns "co_art: message" after closing the connection.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los precios de PROFIT con el POS")>
    Public Function ProfitSincronizarPreciosTodos(
                                               ByVal Datos As DataSet,
                                               ByVal CodListaPrecio As String,
                                               ByVal TasaUSD As Decimal
                                               ) As String

        Dim cmd As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnx
                cmd.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim Precio As Decimal
                        Dim PrecioUSD As Decimal
                        Dim PrecioSinImpuesto As Decimal

                        PrecioSinImpuesto = Datos.Tables(0).Rows(i).Item("monto")

                        If Datos.Tables(0).Rows(i).Item("incluye_imp") Then
                            ' Example: monto 58, porcentaje 16, incluye_imp true gives 58 / 1.16 =
                            ' 50 USD. With TasaUSD 40 the local price is 2000.
                            PrecioSinImpuesto = PrecioSinImpuesto / (1 + (Datos.Tables(0).Rows(i).Item("porcentaje") / 100))
                        End If


                        PrecioUSD = PrecioSinImpuesto

                        Precio = PrecioUSD * TasaUSD

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim

                        ''Preparar los datos para el store procedure
                        cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
                        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                        cmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUSD
                        ' Cost, default warehouse and currency are fixed values, identical for
                        ' every row of the batch.
                        cmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                        cmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = ""
                        cmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                        ' This timestamp includes the time of day, unlike the Date.Today values
                        ' used by the other sync methods. Each row gets its own Now.
                        cmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = DateTime.Now

                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        ' Reads co_art again from the row for the message, so a row that failed
                        ' because of co_art itself would throw again inside this Catch.
                        Return "" & Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim & ": " & ex.Message
                    End Try
                Next
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Performs an HTTP GET on the Existencia endpoint for one warehouse and returns the raw body,
    ''' or the exception message on any failure.
    ''' </summary>
    <WebMethod(Description:="Obtiene la existencia PROFIT según el almacén")>
    Public Function ProfitGetExistenciaByAlmacen(ByVal CodAlmacen As String) As String

        Dim webClient As New System.Net.WebClient
        webClient.Encoding = System.Text.Encoding.UTF8
        Dim parameters As New Dictionary(Of String, Object)

        Try

            Dim url As String
            Dim urlBase As String
            Dim response As String

            Dim jsonObject As JObject

            urlBase = UrlAPIProfit

            ' The warehouse code is concatenated without URL encoding. For example, "A1" gives
            ' "{base}/Existencia?almacen=A1".
            url = urlBase + "/Existencia?almacen=" + CodAlmacen

            response = webClient.DownloadString(url)

            Return response
        Catch ex As Exception

            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the stock of each row through NORVALOR_POS_InsertOrUpdateExistencia. The warehouse
    ''' comes from each row's co_alma rather than from a parameter, so one call can update several
    ''' warehouses. The first failure closes the connection and returns only the message, and
    ''' earlier rows stay written.
    ''' </summary>
    <WebMethod(Description:="Sincroniza la existencia de PROFIT con el POS")>
    Public Function ProfitSincronizarExistencias(ByVal Datos As DataSet) As String

        Dim cmd As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnx
                cmd.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim CodigoAlmacen As String

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim
                        CodigoAlmacen = Datos.Tables(0).Rows(i).Item("co_alma").ToString.Trim


                        ''Preparar los datos para el store procedure
                        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
                        ' The stock value goes to the Decimal parameter as the raw row object.
                        cmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("stock")
                        cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario

                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistencia"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        Return ex.Message
                    End Try
                Next
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Performs an HTTP GET on the Vendedores endpoint and returns the body, or the exception
    ''' message on failure.
    ''' </summary>
    <WebMethod(Description:="Obtiene los vendedores de PROFIT")>
    Public Function ProfitGetVendedores() As String

        Dim webClient As New System.Net.WebClient
        webClient.Encoding = System.Text.Encoding.UTF8
        Dim parameters As New Dictionary(Of String, Object)

        Try

            Dim url As String
            Dim urlBase As String
            Dim response As String

            Dim jsonObject As JObject

            urlBase = UrlAPIProfit

            url = urlBase + "/Vendedores"

            response = webClient.DownloadString(url)

            Return response
        Catch ex As Exception

            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Replaces the whole NORVALOR_SAP_VENDEDOR table inside one transaction: it deletes every row,
    ''' then inserts each vendor through the stored procedure, and commits only after the last row.
    ''' A failing row returns its message through the Finally block, which closes the connection
    ''' before Commit is reached. SqlClient then rolls back the pending transaction, so the earlier
    ''' delete and inserts are discarded.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los vendedores de PROFIT con el POS")>
    Public Function ProfitSincronizarVendedor(ByVal Datos As DataSet) As String

        Dim cmd As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnx
                cmd.Connection.Open()
                ' Every command on this connection must carry the open transaction, so it is set
                ' on cmd before the delete and the inserts.
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try

                ' Runs as plain SQL text because CommandType is still the default at this point.
                ' The loop switches it to StoredProcedure on the first row.
                cmd.CommandText = "DELETE NORVALOR_SAP_VENDEDOR"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()

                        Dim CodigoVendedor As String
                        Dim NombreVendedor As String
                        Dim Activo As Object
                        Dim FechaCreacion As Date
                        Dim FechaModificacion As Date
                        Dim Usuario As Object

                        CodigoVendedor = Datos.Tables(0).Rows(i).Item("co_ven").ToString.Trim
                        NombreVendedor = Datos.Tables(0).Rows(i).Item("ven_des").ToString.Trim
                        ' Activo is the negation of PROFIT's inactivo flag. For example, inactivo
                        ' False gives Activo True. It is sent as an NVarChar parameter.
                        Activo = Not Datos.Tables(0).Rows(i).Item("inactivo")
                        FechaCreacion = Date.Today
                        FechaModificacion = Date.Today
                        ' The user is read through Globales here, while the other methods use
                        ' usuario directly.
                        Usuario = Globales.usuario

                        ''Preparar los datos para el store procedure
                        cmd.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = CodigoVendedor
                        cmd.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = NombreVendedor
                        cmd.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = Activo
                        cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
                        cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateVendedor"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        Return ex.Message
                    End Try
                Next
                ' Reached only when every row succeeded; this is the only point where the delete
                ' and inserts become permanent.
                cmd.Transaction.Commit()
                Finally
                    ' Runs on both the success and the Return paths. On the error path, closing
                    ' the connection with the transaction still open rolls it back.
                    cmd.Connection.Close()
                End Try
            End If
        End If

        ' After the Finally the connection is already closed. Calling Close again on a closed
        ' SqlConnection does nothing, and Dispose then releases it.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Performs an HTTP GET on the Almacen endpoint and returns the body text, or the exception
    ''' message on failure.
    ''' </summary>
    <WebMethod(Description:="Obtiene los almacenes de PROFIT")>
    Public Function ProfitGetAlmacenes() As String

        Dim webClient As New System.Net.WebClient
        webClient.Encoding = System.Text.Encoding.UTF8
        Dim parameters As New Dictionary(Of String, Object)

        Try

            Dim url As String
            Dim urlBase As String
            Dim response As String

            Dim jsonObject As JArray

            urlBase = UrlAPIProfit

            url = urlBase + "/Almacen"

            response = webClient.DownloadString(url)

            Return response
        Catch ex As Exception

            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Replaces the whole NORVALOR_SAP_ALMACEN table in one transaction: it deletes every row,
    ''' inserts each warehouse through the stored procedure, then commits. There is no per-row
    ''' Catch, so a failure leaves the method as an exception rather than a returned message, after
    ''' the Finally has closed the connection and discarded the uncommitted changes.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de PROFIT con el POS")>
    Public Function ProfitSincronizarAlmacen(ByVal Datos As DataSet) As String

        Dim cmd As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnx
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try

                ' The delete runs before any insert and as plain text, since CommandType is
                ' switched to StoredProcedure only inside the loop.
                cmd.CommandText = "DELETE NORVALOR_SAP_ALMACEN"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1

                    cmd.Parameters.Clear()

                    Dim CodigoAlmacen As String
                    Dim NombreAlmacen As String
                    Dim FechaCreacion As Date
                    Dim FechaModificacion As Date
                    Dim UsuarioSistema As String

                    CodigoAlmacen = Datos.Tables(0).Rows(i).Item("co_alma").ToString.Trim
                    NombreAlmacen = Datos.Tables(0).Rows(i).Item("des_alma").ToString.Trim
                    FechaCreacion = Date.Today
                    FechaModificacion = Date.Today
                    ' All warehouses in the batch get today's date and the same usuario value for
                    ' both creation and modification.
                    UsuarioSistema = usuario

                    ''Preparar los datos para el store procedure
                    cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
                    cmd.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = NombreAlmacen
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = UsuarioSistema

                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()

                Next
                ' Only reached if every insert succeeded. Until this point the emptied table and
                ' the new rows are visible only inside the transaction.
                cmd.Transaction.Commit()
                Finally
                    ' Closes the connection whether the commit ran or an exception is propagating;
                    ' in the second case the open transaction is rolled back.
                    cmd.Connection.Close()
                End Try
            End If
        End If

        ' The connection was already closed in the Finally block, so this only disposes it.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

End Class
