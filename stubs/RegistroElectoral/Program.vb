' Stand-in for the electoral-registry page that WSPOS reads ID-card holders' names from, for tests
' and local runs. It answers GET <path>?nacionalidad=V&cedula=N on 127.0.0.1 with a page that names
' the holder, from the lines "nacionalidad;cedula;nombre" of electores.txt beside this file; for an
' unknown ID the page says so and names no one.
' Usage: dotnet RegistroElectoral.dll [--port 8092]

Module Program

    Sub Main(args As String())
        Dim Puerto As String = If(args.Length > 1 AndAlso args(0) = "--port", args(1), "8092")
        Dim Datos As String = IO.Path.Combine(AppContext.BaseDirectory, "..", "electores.txt")
        Dim Servidor As New Net.HttpListener()
        Servidor.Prefixes.Add("http://127.0.0.1:" & Puerto & "/")
        Servidor.Start()
        Console.WriteLine("Electoral-registry stand-in on 127.0.0.1:" & Puerto)
        Do
            Dim Pedido As Net.HttpListenerContext = Servidor.GetContext()
            Dim Nacionalidad As String = If(Pedido.Request.QueryString("nacionalidad"), "").Trim()
            Dim Cedula As String = If(Pedido.Request.QueryString("cedula"), "").Trim()
            Dim Nombre As String = IO.File.ReadLines(Datos).Select(Function(l) l.Split(";"c)).
                Where(Function(c) c.Length = 3 AndAlso c(0) = Nacionalidad AndAlso c(1) = Cedula).Select(Function(c) c(2)).FirstOrDefault()
            Dim Pagina As String = If(Nombre Is Nothing,
                "<html><body><b>Cédula:</b> " & Nacionalidad & "-" & Cedula & " <b>no está inscrita</b></body></html>",
                "<html><body><b>Cédula:</b><b>" & Nacionalidad & "-" & Cedula & "</b><br><b>Nombre:</b><b>" & Nombre & "</b></body></html>")
            Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Pagina)
            Pedido.Response.ContentType = "text/html; charset=utf-8"
            Pedido.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Pedido.Response.Close()
        Loop
    End Sub

End Module
