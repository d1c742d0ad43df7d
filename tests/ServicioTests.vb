''' <summary>
''' The started service answers its WSDL and its calls.
''' </summary>
<Collection("Servicio")>
Public Class ServicioTests

    <Fact>
    Public Sub ElWsdlListaLosMetodos()
        Using Cliente As New Net.Http.HttpClient()
            Dim Wsdl As String = Cliente.GetStringAsync(Servicio.Direccion & "?wsdl").Result
            Assert.Contains("name=""FormatoCadena""", Wsdl)
            Assert.Contains("name=""CreateUpdateCotizacion""", Wsdl)
        End Using
    End Sub

    <Fact>
    Public Sub FormatoCadenaInvierteLaFecha()
        Assert.Equal("2026-03-05", Servicio.Llamar("FormatoCadena", "Fecha", "5/3/2026").Value)
    End Sub

End Class
