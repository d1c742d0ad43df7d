' Stand-in for Profit's REST API used by WSPOS for tests and local runs: answers on 127.0.0.1 the paths
' the service calls (UrlAPIProfit), reading the masters from and writing the posted documents into the
' PROFIT catalog of the SQL Server stand-in. Usage: dotnet ProfitApi.dll [--port N] [--sql CONNECTIONSTRING]
Module Program
    Dim Cadena As String = "Data Source=127.0.0.1,1433;Initial Catalog=PROFIT;User ID=wspos;Password=wspos;Encrypt=False"

    ' GET: path -> query; its @parameters come from the query string ("" when absent). Answers a JSON array.
    ReadOnly Consultas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Seriales", "SELECT serial, co_alma, co_art FROM saSerial WHERE @almacen = '' OR co_alma = @almacen"},
        {"Articulos", "SELECT a.co_art, a.art_des, a.co_lin, l.lin_des AS nombre_linea, ISNULL(a.tipo, 'V') AS tipo, a.tipo_iva, ISNULL(i.porc_vent, 0) AS porcentaje, a.uni_venta, ISNULL(a.equivalencia, 1) AS equivalencia, ISNULL(a.maneja_serial, 0) AS maneja_serial, a.codigoBarra_Ref, a.codigoBarra_Mod FROM saArticulo a LEFT JOIN saLineaArticulo l ON l.co_lin = a.co_lin LEFT JOIN saImpuesto i ON i.tipo_imp = a.tipo_iva"},
        {"ListaDePrecio", "SELECT p.co_art, p.co_alma, p.monto, ISNULL(p.incluye_imp, 0) AS incluye_imp, ISNULL(i.porc_vent, 0) AS porcentaje FROM saArtPrecio p JOIN saArticulo a ON a.co_art = p.co_art LEFT JOIN saImpuesto i ON i.tipo_imp = a.tipo_iva WHERE p.co_precio = @tipo_precio AND (@co_alma = '' OR p.co_alma = @co_alma)"},
        {"Existencia", "SELECT co_art, co_alma, stock FROM saStockAlmacen WHERE @almacen = '' OR co_alma = @almacen"},
        {"Vendedores", "SELECT co_ven, ven_des, inactivo, comisionv FROM saVendedor"},
        {"Almacen", "SELECT co_alma, des_alma FROM saAlmacen"},
        {"integracion/despacho", "SELECT tipo_imp, porc_vent FROM saImpuesto"},
        {"ListaDeImpuestos", "SELECT co_precio, des_precio FROM saTipoPrecio"},
        {"TipoPrecio", "SELECT co_precio, des_precio FROM saTipoPrecio"},
        {"Cuentas", "SELECT c.cod_cta, c.co_ban, b.des_ban, c.co_mone FROM saCuentaBancaria c LEFT JOIN saBanco b ON b.co_ban = c.co_ban"},
        {"Tasa", "SELECT TOP 1 co_mone, fecha, tasa_v FROM saTasa WHERE co_mone = @moneda ORDER BY fecha DESC"},
        {"Tarjeta", "SELECT co_tar, des_tar FROM saTarjetaCredito"},
        {"Bancos", "SELECT co_ban, des_ban FROM saBanco"},
        {"PlanDeCuenta", "SELECT co_cta_ingr_egr, descrip FROM saCuentaIngEgr"},
        {"Monedas", "SELECT co_mone, mone_des FROM saMoneda"},
        {"Sucursal", "SELECT co_sucur, sucur_des FROM saSucursal"}}

    ' POST: path -> table and its key field. The body is one document or an array of them.
    ReadOnly Documentos As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"Clientes", {"saCliente", "co_cli"}},
        {"FacturaVenta", {"saFacturaVenta", "doc_num"}},
        {"Cobro", {"saCobro", "cob_num"}},
        {"DevolucionVenta", {"saDevolucionVenta", "doc_num"}},
        {"NotaDespachoVenta", {"saNotaDespachoVenta", "doc_num"}}}

    Sub Main(args As String())
        Dim Puerto As Integer = 8091
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--port" Then Puerto = CInt(args(i + 1))
            If args(i) = "--sql" Then Cadena = args(i + 1)
        Next
        Dim Oyente As New HttpListener()
        Oyente.Prefixes.Add("http://127.0.0.1:" & Puerto & "/")
        Oyente.Start()
        Console.WriteLine("Profit REST API stand-in on http://127.0.0.1:" & Puerto & "/")
        Do
            Dim Contexto As HttpListenerContext = Oyente.GetContext()
            Threading.Tasks.Task.Run(Sub() Atender(Contexto))
        Loop
    End Sub

    Private Sub Atender(c As HttpListenerContext)
        Dim Estado As Integer = 200, Texto As String
        Try
            Dim Ruta As String = c.Request.Url.AbsolutePath.Trim("/"c)
            If Consultas.ContainsKey(Ruta) AndAlso c.Request.HttpMethod = "GET" Then
                Texto = Leer(Consultas(Ruta), c.Request.QueryString)
            ElseIf Documentos.ContainsKey(Ruta) AndAlso c.Request.HttpMethod = "POST" Then
                Dim Cuerpo As String = New StreamReader(c.Request.InputStream, Encoding.UTF8).ReadToEnd()
                Texto = Recibir(Documentos(Ruta)(0), Documentos(Ruta)(1), Cuerpo)
            Else
                Estado = If(Consultas.ContainsKey(Ruta) OrElse Documentos.ContainsKey(Ruta), 405, 404)
                Texto = Mensaje(c.Request.HttpMethod & " /" & Ruta & " no existe")
            End If
        Catch ex As Rechazo
            Estado = 400 : Texto = Mensaje(ex.Message)
        Catch ex As Exception
            Estado = 500 : Texto = Mensaje(ex.Message)
            Console.WriteLine(ex.ToString())
        End Try
        Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Texto)
        c.Response.StatusCode = Estado
        c.Response.ContentType = "application/json; charset=utf-8"
        c.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        c.Response.Close()
    End Sub

    Private Class Rechazo
        Inherits Exception
        Sub New(m As String)
            MyBase.New(m)
        End Sub
    End Class

    Private Function Mensaje(m As String) As String
        Return New JsonObject From {{"status", "ERROR"}, {"mensaje", m}}.ToJsonString()
    End Function

    ''' <summary>Runs a query and answers its rows as a JSON array of objects named by column.</summary>
    Private Function Leer(Sql As String, Valores As Specialized.NameValueCollection) As String
        Dim Filas As New JsonArray
        Using Cn As New SqlConnection(Cadena), Cmd As New SqlCommand(Sql, Cn)
            For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Sql, "@\w+")
                If Not Cmd.Parameters.Contains(m.Value) Then Cmd.Parameters.AddWithValue(m.Value, If(Valores(m.Value.Substring(1)), ""))
            Next
            Cn.Open()
            Using r As SqlDataReader = Cmd.ExecuteReader()
                While r.Read()
                    Dim Fila As New JsonObject
                    For i As Integer = 0 To r.FieldCount - 1
                        Dim v As Object = r.GetValue(i)
                        Fila(r.GetName(i)) = If(IsDBNull(v), Nothing, JsonValue.Create(v))
                    Next
                    Filas.Add(Fila)
                End While
            End Using
        End Using
        Return Filas.ToJsonString()
    End Function

    ''' <summary>
    ''' Takes posted documents into Tabla. Refused (400, nothing written) when one lacks its key, repeats one
    ''' already held, names a customer (co_cli) Profit does not have, or a line names an unknown article (co_art).
    ''' </summary>
    Private Function Recibir(Tabla As String, Clave As String, Cuerpo As String) As String
        Dim Nodo As JsonNode
        Try
            Nodo = JsonNode.Parse(Cuerpo)
        Catch ex As JsonException
            Throw New Rechazo("JSON no válido: " & ex.Message)
        End Try
        Dim Lista As New List(Of JsonObject)
        If TypeOf Nodo Is JsonArray Then
            For Each d As JsonNode In Nodo.AsArray()
                If TypeOf d IsNot JsonObject Then Throw New Rechazo("Se esperaba un objeto")
                Lista.Add(d.AsObject())
            Next
        ElseIf TypeOf Nodo Is JsonObject Then
            Lista.Add(Nodo.AsObject())
        Else
            Throw New Rechazo("Se esperaba un objeto")
        End If
        If Lista.Count = 0 Then Throw New Rechazo("No hay documentos")
        Dim Claves As New JsonArray
        Using Cn As New SqlConnection(Cadena)
            Cn.Open()
            For Each d As JsonObject In Lista
                Dim Numero As String = Campo(d, Clave)
                If Numero = "" Then Throw New Rechazo("Falta " & Clave)
                If Existe(Cn, Tabla, Clave, Numero) OrElse Claves.Any(Function(k) k.ToString() = Numero) Then Throw New Rechazo(Clave & " " & Numero & " ya existe")
                If Tabla <> "saCliente" AndAlso Not Existe(Cn, "saCliente", "co_cli", Campo(d, "co_cli")) Then Throw New Rechazo("Cliente '" & Campo(d, "co_cli") & "' no existe")
                For Each p In d
                    If TypeOf p.Value IsNot JsonArray Then Continue For
                    For Each Linea As JsonNode In p.Value.AsArray()
                        If TypeOf Linea Is JsonObject AndAlso Linea("co_art") IsNot Nothing AndAlso Not Existe(Cn, "saArticulo", "co_art", Campo(Linea, "co_art")) Then Throw New Rechazo("Artículo '" & Campo(Linea, "co_art") & "' no existe")
                    Next
                Next
                Claves.Add(Numero)
            Next
            For Each d As JsonObject In Lista
                Dim Sql As String = If(Tabla = "saCliente", "INSERT INTO saCliente (co_cli, cli_des, rif) VALUES (@k, @des, @rif)",
                                       "INSERT INTO " & Tabla & " (" & Clave & ", co_cli, datos) VALUES (@k, @cli, @datos)")
                Using Cmd As New SqlCommand(Sql, Cn)
                    Cmd.Parameters.AddWithValue("@k", Campo(d, Clave))
                    If Tabla = "saCliente" Then
                        Cmd.Parameters.AddWithValue("@des", Campo(d, "cli_des"))
                        Cmd.Parameters.AddWithValue("@rif", Campo(d, "rif"))
                    Else
                        Cmd.Parameters.AddWithValue("@cli", Campo(d, "co_cli"))
                        Cmd.Parameters.AddWithValue("@datos", d.ToJsonString())
                    End If
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return New JsonObject From {{"status", "OK"}, {Clave, Claves}}.ToJsonString()
    End Function

    Private Function Campo(d As JsonNode, Nombre As String) As String
        Dim v As JsonNode = d(Nombre)
        Return If(v Is Nothing, "", v.ToString().Trim())
    End Function

    Private Function Existe(Cn As SqlConnection, Tabla As String, Columna As String, Valor As String) As Boolean
        Using Cmd As New SqlCommand("SELECT COUNT(*) FROM " & Tabla & " WHERE " & Columna & " = @v", Cn)
            Cmd.Parameters.AddWithValue("@v", Valor)
            Return CInt(Cmd.ExecuteScalar()) > 0
        End Using
    End Function
End Module
