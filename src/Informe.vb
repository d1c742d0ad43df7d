Namespace Informe

    ''' <summary>
    ''' Sales reports of the back office: each runs its procedure with the caller's filters.
    ''' </summary>
    Public Class ConsultaVenta

        ''' <summary>
        ''' The three text filters go to the procedure unchanged, so how an empty or unknown value
        ''' filters is decided there, not here. Every result set comes back in the DataSet.
        ''' </summary>
        Public Shared Function ConsultarVentasGenerales(FechaDesde As DateTime, FechaHasta As DateTime, CodigoCaja As String, Moneda As String, Tipo As String) As DataSet
            Return Ejecutar(NORVALOR_BACKOFICE_ConnectionString, "sp_NORVALOR_INFORME_VentasGenerales", "@FechaDesde", FechaDesde, "@FechaHasta", FechaHasta, "@CodCaja", CodigoCaja, "@Moneda", Moneda, "@Tipo", Tipo)
        End Function

        ''' <summary>
        ''' This is the only report here that uses the branch connection string, so its procedure
        ''' must exist in that database.
        ''' </summary>
        Public Shared Function ConsultarVentasGeneralesSucursal(FechaDesde As DateTime, FechaHasta As DateTime, CodigoCaja As String, IDSucursal As String) As DataSet
            Return Ejecutar(NORVALOR_BACKOFICE_ConnectionString_Sucursal, "sp_NORVALOR_INFORME_VentasGeneralesSucursal", "@FechaDesde", FechaDesde, "@FechaHasta", FechaHasta, "@CodCaja", CodigoCaja, "@IdSucursal", IDSucursal)
        End Function

        ''' <summary>
        ''' Only Tables(0) is returned. If the procedure yields no result set, the DataSet is empty
        ''' and Tables(0) throws.
        ''' </summary>
        Public Shared Function ConsultarVentasDetalle(CodigoCaja As String, FechaDesde As DateTime, FechaHasta As DateTime) As DataTable
            Return Ejecutar(NORVALOR_BACKOFICE_ConnectionString, "sp_NORVALOR_INFORME_VentasDetalle", "@CodCaja", CodigoCaja, "@FechaDesde", FechaDesde, "@FechaHasta", FechaHasta).Tables(0)
        End Function

        Public Shared Function ConsultarVentasConDescuento(FechaDesde As DateTime, FechaHasta As DateTime, CodigoCaja As String, TipoDescuento As String, Moneda As String) As DataSet
            Return Ejecutar(NORVALOR_BACKOFICE_ConnectionString, "sp_NORVALOR_INFORME_VentasConDescuento", "@FechaDesde", FechaDesde, "@FechaHasta", FechaHasta, "@CodCaja", CodigoCaja, "@TipoDescuento", TipoDescuento, "@Moneda", Moneda)
        End Function

        ''' <summary>
        ''' This also returns only the first result set. Here the till code comes first, before the
        ''' dates.
        ''' </summary>
        Public Shared Function ConsultarVentasProductos(CodigoCaja As String, FechaDesde As DateTime, FechaHasta As DateTime, CodigoSeleccionado As String, TipoBusqueda As String) As DataTable
            Return Ejecutar(NORVALOR_BACKOFICE_ConnectionString, "sp_NORVALOR_INFORME_VentasProductos", "@CodCaja", CodigoCaja, "@FechaDesde", FechaDesde, "@FechaHasta", FechaHasta, "@CodigoSeleccionado", CodigoSeleccionado, "@TipoBusqueda", TipoBusqueda).Tables(0)
        End Function

        ''' <summary>
        ''' Runs a report procedure; the parameters come in pairs of name and value.
        ''' </summary>
        Friend Shared Function Ejecutar(Conexion As String, Procedimiento As String, ParamArray Parametros() As Object) As DataSet
            Dim Datos As New DataSet
            Using Comando As New SqlClient.SqlCommand(Procedimiento, New SqlClient.SqlConnection(Conexion))
                Comando.CommandType = CommandType.StoredProcedure
                ' Parameters are read in pairs, so ("@CodCaja", "01", "@Moneda", "USD") adds two
                ' parameters. An odd count makes Parametros(i + 1) throw on the last step, and an
                ' empty array adds none.
                For i As Integer = 0 To Parametros.Length - 1 Step 2
                    ' AddWithValue infers each SQL type from the .NET type of the value, so a
                    ' DateTime argument is sent as a date-time parameter.
                    Comando.Parameters.AddWithValue(Parametros(i), Parametros(i + 1))
                Next
                Dim Adaptador As New SqlClient.SqlDataAdapter(Comando)
                ' Fill opens the closed connection and closes it again when done, which is why no
                ' Open call appears.
                Adaptador.Fill(Datos)
                ' Using disposes only the command, not the connection built inline with it, so
                ' that connection is disposed here.
                Comando.Connection.Dispose()
            End Using
            Return Datos
        End Function

    End Class

    ''' <summary>
    ''' Credit note reports of the back office.
    ''' </summary>
    Public Class ConsultaNotasCredito

        ''' <summary>
        ''' This goes through ConsultaVenta.Ejecutar, so the pairing rule there applies. Ejecutar is
        ''' Friend, which limits it to this assembly.
        ''' </summary>
        Public Shared Function ConsultarNotasCreditoGenerales(FechaDesde As Date, FechaHasta As Date, CodigoCaja As String, Moneda As String) As DataSet
            Return ConsultaVenta.Ejecutar(NORVALOR_BACKOFICE_ConnectionString, "sp_NORVALOR_INFORME_NotasCreditoGenerales", "@FechaDesde", FechaDesde, "@FechaHasta", FechaHasta, "@CodCaja", CodigoCaja, "@Moneda", Moneda)
        End Function

    End Class

End Namespace
