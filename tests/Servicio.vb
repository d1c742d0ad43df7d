''' <summary>
''' Starts WSPOS once for the tests with the project's start command, on a data folder of the
''' tests' own, and calls its web methods the way the tills do: SOAP 1.1 over HTTP.
''' </summary>
Public Class Servicio
    Implements IDisposable

    Public Const Direccion As String = "http://127.0.0.1:8080/Service1.asmx"
    Public Const Espacio As String = "http://www.norvalor.com.ve/"
    ''' <summary>WSPOS_RUNNING=1 runs the tests on the service already started, on its data.</summary>
    Private Shared ReadOnly Compartido As Boolean = Environment.GetEnvironmentVariable("WSPOS_RUNNING") = "1"
    Public Shared ReadOnly Raiz As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Public Sub New()
        If Compartido Then Return
        Dim Datos As String = IO.Path.Combine(Raiz, "data", "tests")
        If IO.Directory.Exists(Datos) Then IO.Directory.Delete(Datos, True)
        Ejecutar(IO.Path.Combine(Raiz, "start"), "--data " & Datos)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Compartido Then Return
        Ejecutar(IO.Path.Combine(Raiz, "start"), "--stop")
    End Sub

    Private Shared Sub Ejecutar(Programa As String, Argumentos As String)
        Dim Proceso As Process = Process.Start(New ProcessStartInfo(Programa, Argumentos) With {.UseShellExecute = False})
        Proceso.WaitForExit()
        If Proceso.ExitCode <> 0 Then Throw New Exception(Programa & " " & Argumentos & " failed")
    End Sub

    ''' <summary>
    ''' Calls a web method with its arguments in pairs of name and value; a DataSet value is sent
    ''' as the service expects one (schema and diffgram). Returns the method's result element.
    ''' </summary>
    Public Shared Function Llamar(Metodo As String, ParamArray Argumentos() As Object) As XElement
        Dim Ns As XNamespace = Espacio
        Dim Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim Cuerpo As New XElement(Ns + Metodo)
        For i As Integer = 0 To Argumentos.Length - 1 Step 2
            Dim Valor As Object = Argumentos(i + 1)
            Dim Parametro As New XElement(Ns + CStr(Argumentos(i)))
            If TypeOf Valor Is DataSet Then
                Dim Esquema As New IO.StringWriter, Datos As New IO.StringWriter
                CType(Valor, DataSet).WriteXmlSchema(Esquema)
                CType(Valor, DataSet).WriteXml(Datos, XmlWriteMode.DiffGram)
                Parametro.Add(XElement.Parse(Esquema.ToString()), XElement.Parse(Datos.ToString()))
            ElseIf TypeOf Valor Is Date Then
                Parametro.Value = CDate(Valor).ToString("yyyy-MM-ddTHH:mm:ss")
            ElseIf TypeOf Valor Is Boolean Then
                Parametro.Value = If(CBool(Valor), "true", "false")
            ElseIf Valor IsNot Nothing Then
                Parametro.Value = Convert.ToString(Valor, Globalization.CultureInfo.InvariantCulture)
            End If
            Cuerpo.Add(Parametro)
        Next
        Dim Sobre As New XElement(Soap + "Envelope", New XElement(Soap + "Body", Cuerpo))
        Using Cliente As New Net.Http.HttpClient()
            Dim Pedido As New Net.Http.StringContent(Sobre.ToString(), Text.Encoding.UTF8, "text/xml")
            Pedido.Headers.Add("SOAPAction", """" & Espacio & Metodo & """")
            Dim Respuesta As Net.Http.HttpResponseMessage = Cliente.PostAsync(Direccion, Pedido).Result
            Dim Texto As String = Respuesta.Content.ReadAsStringAsync().Result
            If Not Respuesta.IsSuccessStatusCode Then Throw New Exception(Metodo & ": " & Texto)
            Return XElement.Parse(Texto).Descendants(Ns + (Metodo & "Result")).FirstOrDefault()
        End Using
    End Function

    ''' <summary>
    ''' The DataSet a web method returns.
    ''' </summary>
    Public Shared Function Tablas(Metodo As String, ParamArray Argumentos() As Object) As DataSet
        Return ComoDataSet(Llamar(Metodo, Argumentos))
    End Function

    ''' <summary>
    ''' The text a web method returns.
    ''' </summary>
    Public Shared Function Valor(Metodo As String, ParamArray Argumentos() As Object) As String
        Return Llamar(Metodo, Argumentos).Value
    End Function

    ''' <summary>
    ''' Adds a row with every column holding its type's empty value (text empty, figures 0, today, false)
    ''' and the given pairs of column and value set.
    ''' </summary>
    Public Shared Function Fila(Tabla As DataTable, ParamArray Valores() As Object) As DataRow
        Dim Nueva As DataRow = Tabla.Rows.Add()
        For Each Columna As DataColumn In Tabla.Columns
            Dim Tipo As Type = Columna.DataType
            Nueva(Columna) = If(Tipo Is GetType(String), "", If(Tipo Is GetType(Boolean), CObj(False), If(Tipo Is GetType(Date), CObj(Date.Today), If(Tipo Is GetType(TimeSpan), CObj(TimeSpan.Zero), CObj(0)))))
        Next
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Nueva(CStr(Valores(i))) = Valores(i + 1)
        Next
        Return Nueva
    End Function

    ''' <summary>
    ''' The company settings, made once through their own method when there are none.
    ''' </summary>
    Public Shared Function Ajustes() As DataSet
        Dim Datos As DataSet = Tablas("GetParametrizacionSelectAll")
        If Datos.Tables(0).Rows.Count > 0 Then Return Datos
        Fila(Datos.Tables(0))
        Assert.Equal("SUCCESSFULL", Valor("CreateUpdateParametrizaciones", "Usuario", "T", "DatosParametrizacion", Datos))
        Return Tablas("GetParametrizacionSelectAll")
    End Function

    ''' <summary>The company settings with a warehouse, made once through the settings' own method.</summary>
    Public Shared Function Almacen() As String
        Dim Ajustes As DataSet = Tablas("GetParametrizacionSelectAll")
        If Ajustes.Tables(1).Rows.Count = 0 Then
            If Ajustes.Tables(0).Rows.Count = 0 Then Fila(Ajustes.Tables(0))
            Fila(Ajustes.Tables(1))("CodigoAlmacen") = "W15"
            Assert.Equal("SUCCESSFULL", Valor("CreateUpdateParametrizaciones", "Usuario", "T", "DatosParametrizacion", Ajustes))
        End If
        Return CStr(Ajustes.Tables(1).Rows(0)("CodigoAlmacen"))
    End Function

    ''' <summary>
    ''' Runs one batch (values as @p0, @p1...) on a catalog of the SQL Server stand-in, as the outside
    ''' system that writes it would; returns the first value.
    ''' </summary>
    Public Shared Function EnCatalogo(Catalogo As String, Sql As String, ParamArray Valores() As Object) As Object
        Using Conexion As New SqlClient.SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=" & Catalogo & ";User ID=wspos;Password=wspos"), Comando As New SqlClient.SqlCommand(Sql, Conexion)
            For i As Integer = 0 To Valores.Length - 1
                Comando.Parameters.AddWithValue("@p" & i, Valores(i))
            Next
            Conexion.Open()
            Return Comando.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Reads a DataSet that a web method returned.
    ''' </summary>
    Public Shared Function ComoDataSet(Resultado As XElement) As DataSet
        Dim Datos As New DataSet
        Datos.ReadXml(Resultado.CreateReader())
        Return Datos
    End Function

End Class

<CollectionDefinition("Servicio")>
Public Class ColeccionServicio
    Implements ICollectionFixture(Of Servicio)
End Class
