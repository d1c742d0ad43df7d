Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Sincroniza los articulos de PROFIT con el POS")>
    Public Function ProfitSincronizarArticulos(
                                               ByVal Datos As DataSet,
                                               ByVal CodigoAlmacen As String,
                                               ByVal CodListaPrecio As String
                                               ) As String

        Dim CommandCabPedido As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                CommandCabPedido.Connection = cnx
                CommandCabPedido.Connection.Open()

                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        CommandCabPedido.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim NomArticulo As String
                        Dim GrpArticulo As String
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

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim
                        CodBarra_Ref = Datos.Tables(0).Rows(i).Item("codigoBarra_Ref")
                        CodBarra_Mod = Datos.Tables(0).Rows(i).Item("codigoBarra_Mod")
                        NomArticulo = Datos.Tables(0).Rows(i).Item("art_des").ToString.Trim
                        GrpArticulo = Datos.Tables(0).Rows(i).Item("co_lin").ToString.Trim
                        CodigoAlmacenDefault = CodigoAlmacen
                        ListaPrecio = CodListaPrecio
                        Existencia = 1
                        Estatus = 0

                        If Datos.Tables(0).Rows(i).Item("porcentaje") = 0 Then
                            Exento = 1
                        Else
                            Exento = 0
                        End If
                        Impuesto = Datos.Tables(0).Rows(i).Item("tipo_iva")
                        UMVenta = Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim()
                        FactorUM = Datos.Tables(0).Rows(i).Item("equivalencia")
                        If Not IsDBNull(Datos.Tables(0).Rows(i).Item("uni_venta")) Then
                            Pesable = IIf(UMVenta = "KG", "SI", "NO")
                        Else
                            Pesable = "NO"
                        End If
                        TIPO_DIST = 1
                        CANTVENT_AUT = 0
                        FechaCreacion = Date.Today
                        FechaModificacion = Date.Today
                        UsuarioSistema = usuario
                        NomGrpArticulo = Datos.Tables(0).Rows(i).Item("nombre_linea").ToString.Trim
                        PorcDescAuto = "0"
                        ArtInv = IIf(Datos.Tables(0).Rows(i).Item("tipo").ToString.ToUpper = "S", 0, 1)
                        ArtVent = 1
                        ArtCompra = 0
                        Bloqueado = 0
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
                        Serial = IIf(Datos.Tables(0).Rows(i).Item("maneja_serial"), "SI", "NO")
                        IdSubgrupo = ""
                        Subgrupo = ""
                        Departamento = "N/A"
                        Marca = "N/A"
                        NomMarca = "N/A"
                        Perecedero = 0
                        Lote = ""
                        FechaExpiracion = Date.Today
                        CostoUSD = 0
                        CostoBs = 0
                        AlicuotaTransporte = 0
                        AlicuotaImpuesto = 0
                        AlicuotaOtros = 0
                        CostoUnitarioTotalBs = 0
                        CostoUnitarioTotalOM = 0
                        IDGrpUndMedida = "DEFAULT"
                        UMCompra = "PZA"
                        FactorUMCompra = 1
                        CodMoneda = "USD"
                        Precio = 0
                        PrecioUsd = 0

                        CodBarra = CodArticulo

                        If Not IsDBNull(CodBarra_Ref) Then
                            If CodBarra_Ref.ToString.Trim <> "" Then
                                CodBarra = CodBarra_Ref.ToString.Trim
                            End If
                        End If

                        If CodBarra = CodArticulo And Not IsDBNull(CodBarra_Mod) Then

                            CodBarra_Mod = CodBarra_Mod.ToString.Trim
                            If CodBarra_Mod <> "" Then
                                CodBarra = CodBarra_Mod
                            End If
                        End If

                        ''Preparar los datos para el store procedure
                        CommandCabPedido.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        CommandCabPedido.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = NomArticulo
                        CommandCabPedido.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("co_lin").ToString.Trim
                        CommandCabPedido.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
                        CommandCabPedido.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = CodigoAlmacenDefault
                        CommandCabPedido.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio
                        CommandCabPedido.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
                        CommandCabPedido.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
                        CommandCabPedido.Parameters.Add("@Exento", SqlDbType.Bit).Value = Exento
                        CommandCabPedido.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Impuesto
                        CommandCabPedido.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = UMVenta
                        CommandCabPedido.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = FactorUM
                        CommandCabPedido.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = Pesable
                        CommandCabPedido.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = TIPO_DIST
                        CommandCabPedido.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = CANTVENT_AUT
                        CommandCabPedido.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
                        CommandCabPedido.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
                        CommandCabPedido.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = UsuarioSistema
                        CommandCabPedido.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = NomGrpArticulo
                        CommandCabPedido.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = PorcDescAuto
                        CommandCabPedido.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = ArtInv
                        CommandCabPedido.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = ArtVent
                        CommandCabPedido.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = ArtCompra
                        CommandCabPedido.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = Bloqueado
                        CommandCabPedido.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = Cod_Categoria
                        CommandCabPedido.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = Cod_Clase
                        CommandCabPedido.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
                        CommandCabPedido.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = NomCategoria
                        CommandCabPedido.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Tipo
                        CommandCabPedido.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = NomTipo
                        CommandCabPedido.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = Composicion
                        CommandCabPedido.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = NomComposicion
                        CommandCabPedido.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = FormGeom
                        CommandCabPedido.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = NomFormGeom
                        CommandCabPedido.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = Textura
                        CommandCabPedido.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = NomTextura
                        CommandCabPedido.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = DescAdicional
                        CommandCabPedido.Parameters.Add("@Color", SqlDbType.NVarChar).Value = Color
                        CommandCabPedido.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = NomColor
                        CommandCabPedido.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = Medida
                        CommandCabPedido.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = UndMedida
                        CommandCabPedido.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = CBM
                        CommandCabPedido.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
                        CommandCabPedido.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = IdSubgrupo
                        CommandCabPedido.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = Subgrupo
                        CommandCabPedido.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = Departamento
                        CommandCabPedido.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = Marca
                        CommandCabPedido.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = NomMarca
                        CommandCabPedido.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = Perecedero
                        CommandCabPedido.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = Lote
                        CommandCabPedido.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = FechaExpiracion
                        CommandCabPedido.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = CostoUSD
                        CommandCabPedido.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = CostoBs
                        CommandCabPedido.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = AlicuotaTransporte
                        CommandCabPedido.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = AlicuotaImpuesto
                        CommandCabPedido.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = AlicuotaOtros
                        CommandCabPedido.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = CostoUnitarioTotalBs
                        CommandCabPedido.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = CostoUnitarioTotalOM
                        CommandCabPedido.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = IDGrpUndMedida
                        CommandCabPedido.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = UMCompra
                        CommandCabPedido.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = FactorUMCompra
                        CommandCabPedido.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = CodMoneda
                        CommandCabPedido.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                        CommandCabPedido.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUsd

                        CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosProfit"
                        CommandCabPedido.CommandType = CommandType.StoredProcedure
                        CommandCabPedido.ExecuteNonQuery()

                        If Not IsDBNull(CodBarra_Mod) Then

                            If CodBarra_Mod <> "" Then
                                CommandCabPedido.Parameters.Clear()
                                CommandCabPedido.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                                CommandCabPedido.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra_Mod
                                CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateBarra"
                                CommandCabPedido.CommandType = CommandType.StoredProcedure
                                CommandCabPedido.ExecuteNonQuery()
                            End If
                        End If
                    Catch ex As Exception
                        CommandCabPedido.Connection.Close()
                        CommandCabPedido.Connection.Dispose()
                        Return "" & Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim & ": " & ex.Message
                    End Try
                Next
            End If
        End If

        If CommandCabPedido.Connection IsNot Nothing Then
            CommandCabPedido.Connection.Close()
            CommandCabPedido.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    <WebMethod(Description:="Obtiene los precios de PROFIT según la lista de precio")>
    Public Function ProfitGetPreciosByCodListaPrecio(ByVal CodListaPrecio As String, ByVal CodAlmacen As String) As String
        Dim webClient As New System.Net.WebClient
        webClient.Encoding = System.Text.Encoding.UTF8
        Dim parameters As New Dictionary(Of String, Object)

        Try

            Dim url As String
            Dim urlBase As String
            Dim response As String

            Dim jsonObject As JObject

            urlBase = UrlAPIProfit

            url = String.Format("{0}/ListaDePrecio?tipo_precio={1}&co_alma={2}", urlBase, CodListaPrecio, CodAlmacen)

            response = webClient.DownloadString(url)

            Return response
        Catch ex As Exception

            Return ex.Message
        End Try

    End Function

    <WebMethod(Description:="Sincroniza los precios de PROFIT con el POS")>
    Public Function ProfitSincronizarPrecios(
                                               ByVal Datos As DataSet,
                                               ByVal TasaUSD As Decimal
                                               ) As String

        Dim CommandCabPedido As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                CommandCabPedido.Connection = cnx
                CommandCabPedido.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        CommandCabPedido.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim Precio As Decimal
                        Dim PrecioUSD As Decimal
                        Dim Factor As Decimal

                        Factor = Datos.Tables(0).Rows(i).Item("monto")

                        If Datos.Tables(0).Rows(i).Item("incluye_imp") Then
                            Factor = Factor / (1 + (Datos.Tables(0).Rows(i).Item("porcentaje") / 100))
                        End If


                        PrecioUSD = Factor

                        Precio = PrecioUSD * TasaUSD

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim

                        ''Preparar los datos para el store procedure
                        CommandCabPedido.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        CommandCabPedido.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                        CommandCabPedido.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUSD


                        CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        CommandCabPedido.CommandType = CommandType.StoredProcedure
                        CommandCabPedido.ExecuteNonQuery()
                    Catch ex As Exception
                        CommandCabPedido.Connection.Close()
                        CommandCabPedido.Connection.Dispose()
                        Return ex.Message
                    End Try
                Next
            End If
        End If

        If CommandCabPedido.Connection IsNot Nothing Then
            CommandCabPedido.Connection.Close()
            CommandCabPedido.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    <WebMethod(Description:="Sincroniza los precios de PROFIT con el POS")>
    Public Function ProfitSincronizarPreciosTodos(
                                               ByVal Datos As DataSet,
                                               ByVal CodListaPrecio As String,
                                               ByVal TasaUSD As Decimal
                                               ) As String

        Dim CommandCabPedido As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                CommandCabPedido.Connection = cnx
                CommandCabPedido.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        CommandCabPedido.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim Precio As Decimal
                        Dim PrecioUSD As Decimal
                        Dim Factor As Decimal

                        Factor = Datos.Tables(0).Rows(i).Item("monto")

                        If Datos.Tables(0).Rows(i).Item("incluye_imp") Then
                            Factor = Factor / (1 + (Datos.Tables(0).Rows(i).Item("porcentaje") / 100))
                        End If


                        PrecioUSD = Factor

                        Precio = PrecioUSD * TasaUSD

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim

                        ''Preparar los datos para el store procedure
                        CommandCabPedido.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
                        CommandCabPedido.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        CommandCabPedido.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
                        CommandCabPedido.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUSD
                        CommandCabPedido.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                        CommandCabPedido.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = ""
                        CommandCabPedido.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                        CommandCabPedido.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                        CommandCabPedido.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = DateTime.Now

                        CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        CommandCabPedido.CommandType = CommandType.StoredProcedure
                        CommandCabPedido.ExecuteNonQuery()
                    Catch ex As Exception
                        CommandCabPedido.Connection.Close()
                        CommandCabPedido.Connection.Dispose()
                        Return "" & Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim & ": " & ex.Message
                    End Try
                Next
            End If
        End If

        If CommandCabPedido.Connection IsNot Nothing Then
            CommandCabPedido.Connection.Close()
            CommandCabPedido.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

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

            url = urlBase + "/Existencia?almacen=" + CodAlmacen

            response = webClient.DownloadString(url)

            Return response
        Catch ex As Exception

            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Sincroniza la existencia de PROFIT con el POS")>
    Public Function ProfitSincronizarExistencias(ByVal Datos As DataSet) As String

        Dim CommandCabPedido As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                CommandCabPedido.Connection = cnx
                CommandCabPedido.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        CommandCabPedido.Parameters.Clear()

                        Dim CodArticulo As String
                        Dim CodigoAlmacen As String

                        CodArticulo = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim
                        CodigoAlmacen = Datos.Tables(0).Rows(i).Item("co_alma").ToString.Trim


                        ''Preparar los datos para el store procedure
                        CommandCabPedido.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
                        CommandCabPedido.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
                        CommandCabPedido.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("stock")
                        CommandCabPedido.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                        CommandCabPedido.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                        CommandCabPedido.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario

                        CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateExistencia"
                        CommandCabPedido.CommandType = CommandType.StoredProcedure
                        CommandCabPedido.ExecuteNonQuery()
                    Catch ex As Exception
                        CommandCabPedido.Connection.Close()
                        CommandCabPedido.Connection.Dispose()
                        Return ex.Message
                    End Try
                Next
            End If
        End If

        If CommandCabPedido.Connection IsNot Nothing Then
            CommandCabPedido.Connection.Close()
            CommandCabPedido.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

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

    <WebMethod(Description:="Sincroniza los vendedores de PROFIT con el POS")>
    Public Function ProfitSincronizarVendedor(ByVal Datos As DataSet) As String

        Dim CommandCabPedido As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                CommandCabPedido.Connection = cnx
                CommandCabPedido.Connection.Open()
                CommandCabPedido.Transaction = CommandCabPedido.Connection.BeginTransaction()
                Try

                CommandCabPedido.CommandText = "DELETE NORVALOR_SAP_VENDEDOR"
                CommandCabPedido.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        CommandCabPedido.Parameters.Clear()

                        Dim CodigoVendedor As String
                        Dim NombreVendedor As String
                        Dim Activo As Object
                        Dim FechaCreacion As Date
                        Dim FechaModificacion As Date
                        Dim Usuario As Object

                        CodigoVendedor = Datos.Tables(0).Rows(i).Item("co_ven").ToString.Trim
                        NombreVendedor = Datos.Tables(0).Rows(i).Item("ven_des").ToString.Trim
                        Activo = Not Datos.Tables(0).Rows(i).Item("inactivo")
                        FechaCreacion = Date.Today
                        FechaModificacion = Date.Today
                        Usuario = Globales.usuario

                        ''Preparar los datos para el store procedure
                        CommandCabPedido.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = CodigoVendedor
                        CommandCabPedido.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = NombreVendedor
                        CommandCabPedido.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = Activo
                        CommandCabPedido.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
                        CommandCabPedido.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
                        CommandCabPedido.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

                        CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateVendedor"
                        CommandCabPedido.CommandType = CommandType.StoredProcedure
                        CommandCabPedido.ExecuteNonQuery()
                    Catch ex As Exception
                        Return ex.Message
                    End Try
                Next
                CommandCabPedido.Transaction.Commit()
                Finally
                    CommandCabPedido.Connection.Close()
                End Try
            End If
        End If

        If CommandCabPedido.Connection IsNot Nothing Then
            CommandCabPedido.Connection.Close()
            CommandCabPedido.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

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

    <WebMethod(Description:="Sincroniza los almacenes de PROFIT con el POS")>
    Public Function ProfitSincronizarAlmacen(ByVal Datos As DataSet) As String

        Dim CommandCabPedido As New SqlClient.SqlCommand
        Dim cnx As New SqlClient.SqlConnection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                CommandCabPedido.Connection = cnx
                CommandCabPedido.Connection.Open()
                CommandCabPedido.Transaction = CommandCabPedido.Connection.BeginTransaction()
                Try

                CommandCabPedido.CommandText = "DELETE NORVALOR_SAP_ALMACEN"
                CommandCabPedido.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1

                    CommandCabPedido.Parameters.Clear()

                    Dim CodigoAlmacen As String
                    Dim NombreAlmacen As String
                    Dim FechaCreacion As Date
                    Dim FechaModificacion As Date
                    Dim UsuarioSistema As String

                    CodigoAlmacen = Datos.Tables(0).Rows(i).Item("co_alma").ToString.Trim
                    NombreAlmacen = Datos.Tables(0).Rows(i).Item("des_alma").ToString.Trim
                    FechaCreacion = Date.Today
                    FechaModificacion = Date.Today
                    UsuarioSistema = usuario

                    ''Preparar los datos para el store procedure
                    CommandCabPedido.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
                    CommandCabPedido.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = NombreAlmacen
                    CommandCabPedido.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
                    CommandCabPedido.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
                    CommandCabPedido.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = UsuarioSistema

                    CommandCabPedido.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
                    CommandCabPedido.CommandType = CommandType.StoredProcedure
                    CommandCabPedido.ExecuteNonQuery()

                Next
                CommandCabPedido.Transaction.Commit()
                Finally
                    CommandCabPedido.Connection.Close()
                End Try
            End If
        End If

        If CommandCabPedido.Connection IsNot Nothing Then
            CommandCabPedido.Connection.Close()
            CommandCabPedido.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

End Class
