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

''' <summary>
''' What the SQL Server stand-in answers when a call fails: the caller gets a SqlException with the
''' message, and the same connection goes on working.
''' </summary>
<Collection("Servicio")>
Public Class ServidorSqlTests

    <Fact>
    Public Sub UnProcedimientoQueFallaLlegaComoSqlException()
        Using Conexion As New SqlClient.SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=NORVALOR_BACKOFICE;User ID=wspos;Password=wspos")
            Conexion.Open()
            Dim Comando As New SqlClient.SqlCommand("sp_NoExiste", Conexion) With {.CommandType = CommandType.StoredProcedure}
            Dim Fallo As SqlClient.SqlException = Assert.Throws(Of SqlClient.SqlException)(Function() Comando.ExecuteNonQuery())
            Assert.Contains("Could not find stored procedure 'sp_NoExiste'", Fallo.Message)
            Assert.Equal(1L, CLng(New SqlClient.SqlCommand("SELECT 1", Conexion).ExecuteScalar()))
        End Using
    End Sub

End Class
