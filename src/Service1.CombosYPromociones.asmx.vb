Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Math

Imports Newtonsoft.Json
Imports System.Web.Script.Serialization

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Writes a combo's stock quantity through a stored procedure and reports the outcome as a
    ''' string, not as an exception, so callers must compare the returned text with "SUCCESSFULL" to
    ''' know whether the write happened.
    ''' </summary>
    <WebMethod(Description:="Actualiza la existencia de un combo")> _
    Public Function InsertOrUpdateExistenciaCombo(ByVal CodCombo As String, ByVal Cantidad As Decimal, ByVal Usuario As String) As String

        ' Both objects are created outside the Try so the Catch block can still dispose the
        ' connection when opening it or running the procedure fails.
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


            cmd.Connection = cn
            ' The connection is opened explicitly here because ExecuteNonQuery, unlike the
            ' adapter-based readers below, needs an already open connection.
            cmd.Connection.Open()

            cmd.CommandText = "NORVALOR_SAP_EXISTENCIA_InsertOrUpdateExistenciaCombo"

            ' Each input goes in as a typed parameter, so codes and user names reach the procedure
            ' as values and are never spliced into SQL text.
            cmd.Parameters.Add("@CodCombo", SqlDbType.NVarChar).Value = CodCombo
            cmd.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            ' Only the current date is sent, with midnight as its time, so two updates on the same
            ' day carry the same modification stamp.
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Today

            cmd.CommandType = Data.CommandType.StoredProcedure

            ' ExecuteNonQuery returns the number of rows the procedure reports as affected, so
            ' zero, or -1 when no count is reported, is returned as "UNSUCCESSFULL" even though no
            ' error occurred.
            If cmd.ExecuteNonQuery() > 0 Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If


        Catch ex As Exception
            ' On any failure the connection is released and the exception text is returned in
            ' place of the status word.
            cn.Dispose()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns every result set of the article-selection procedure for combos; it takes no filter,
    ''' so the full list comes back on each call.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos para las promociones y descuentos")> _
    Public Function GetArticuloAltComboBusqueda() As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        ' The connection is never opened here: SqlDataAdapter.Fill opens a closed connection
        ' itself, fills the DataSet and closes it again.
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_ARTICULOALT_SelectAllCombo"


        cmd.CommandType = Data.CommandType.StoredProcedure


        da.SelectCommand = cmd
        ' Each result set the procedure emits becomes its own DataTable in the DataSet, named
        ' Table, Table1 and so on.
        da.Fill(ds)

        ' Fill has already closed the connection, so these calls only release it; an exception
        ' thrown by Fill propagates to the caller as a fault, because the method has no Try block.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    <WebMethod(Description:="Devuelve de la tabla NORVALOR_LISTA_MATERIALES_LINE")> _
       Public Function GetComboGrupoReemplazoArticulo(ByVal CodGrupo As String, ByVal CodArticulo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_GET_ComboGrupoReemplazoArticulo"


        ' Both codes are passed as NVarChar with no length, so SqlClient sizes each parameter from
        ' the string it receives.
        cmd.Parameters.Add("@CodGrupo", SqlDbType.NVarChar).Value = CodGrupo
        cmd.Parameters.Add("@CodArticuloReemplazo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.CommandType = Data.CommandType.StoredProcedure


        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Narrows the replacement lookup to one combo, one article in it and one alternative-article
    ''' list; all three codes go to the procedure unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve de la tabla NORVALOR_LISTA_MATERIALES_LINE")> _
     Public Function GetComboGrupoReemplazo(ByVal CodCombo As String, ByVal CodArticulo As String, ByVal CodListaArtAlt As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_GET_ComboGrupoReemplazo"


        ' A Nothing argument leaves the parameter without a value, which SqlClient reports as a
        ' missing parameter instead of sending SQL NULL.
        cmd.Parameters.Add("@CodCombo", SqlDbType.NVarChar).Value = CodCombo
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar).Value = CodListaArtAlt
        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Fetches the line of one combo that refers to one article, using the same fill-and-release
    ''' pattern as the lookups above.
    ''' </summary>
    <WebMethod(Description:="Devuelve de la tabla NORVALOR_LISTA_MATERIALES_LINE")> _
     Public Function GetLineaCombo(ByVal CodCombo As String, ByVal CodArticulo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_GET_ComboLinea"


        cmd.Parameters.Add("@CodCombo", SqlDbType.NVarChar).Value = CodCombo
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Loads the main data of every promotion in a single unfiltered call.
    ''' </summary>
    <WebMethod(Description:="Cargar los datos principales de la promociones")> _
     Public Function GetPromocionHdrSelectTodas() As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_PROMOCION_HDR_SelectTodas"
        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the full result of the promotion-header select procedure, which the caller can use
    ''' to learn the header table's columns.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Promociones HDR")> _
    Public Function GetConsultarPromocionHDR() As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_PROMOCION_HDR_SelectAll"

        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Same shape as GetArticuloAltComboBusqueda, but it calls the article procedure used when
    ''' building promotions and discounts instead of combos.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos para las promociones y descuentos")> _
       Public Function GetArticuloPromocionBusqueda() As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_ARTICULO_SelectAllPromocion"


        cmd.CommandType = Data.CommandType.StoredProcedure


        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Returns the promotion types, presumably the source for the CodTipoPromo value later passed
    ''' to CreateUpdatePromocion.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Los tipos de Promocion")> _
     Public Function GetTipoPromocion() As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_PROMOCIONTIPO_SelectAll"

        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Saves a promotion in one transaction with three ordered steps: upsert the header, delete
    ''' every line stored under Codigo, then insert the lines in the first table of DatosLineas.
    ''' Because lines are removed before insertion, the DataSet must carry the complete line set,
    ''' not only changed rows.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una promocion")> _
    Public Function CreateUpdatePromocion(ByVal Codigo As String, ByVal descripcion As String, ByVal MensajePromo As String, ByVal Estatus As Boolean, _
                                          ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal HoraInicio As Date, ByVal HoraFin As Date, _
                                           ByVal Lunes As Boolean, ByVal Martes As Boolean, ByVal Miercoles As Boolean, ByVal Jueves As Boolean, ByVal Viernes As Boolean, ByVal Sabado As Boolean, ByVal Domingo As Boolean, _
                                           ByVal CodTipoPromo As String, ByVal PorGrupo As Boolean, ByVal PorArticulo As Boolean, ByVal EntrePrecios As Boolean, ByVal PrecioMin As Decimal, ByVal PrecioMax As Decimal, _
                                           ByVal CodGrupoArticulo As String, ByVal CodSubGrupo As String, ByVal CodMarca As String, ByVal CodDepartamento As String, ByVal CodCategoria As String, ByVal CodComposicion As String, _
                                           ByVal CantidadVenta1 As Decimal, ByVal CantidadPagar1 As Decimal, ByVal PorcDescuento1 As Decimal, ByVal PrecioPagar1 As Decimal, _
                                           ByVal CantidadVenta2 As Decimal, ByVal CantidadPagar2 As Decimal, ByVal PorcDescuento2 As Decimal, ByVal PrecioPagar2 As Decimal, _
                                           ByVal CantidadVenta3 As Decimal, ByVal CantidadPagar3 As Decimal, ByVal PorcDescuento3 As Decimal, ByVal PrecioPagar3 As Decimal, _
                                           ByVal CantidadVenta4 As Decimal, ByVal CantidadPagar4 As Decimal, ByVal PorcDescuento4 As Decimal, ByVal PrecioPagar4 As Decimal, _
                                           ByVal CantidadVenta5 As Decimal, ByVal CantidadPagar5 As Decimal, ByVal PorcDescuento5 As Decimal, ByVal PrecioPagar5 As Decimal, _
                                           ByVal CantidadVenta6 As Decimal, ByVal CantidadPagar6 As Decimal, ByVal PorcDescuento6 As Decimal, ByVal PrecioPagar6 As Decimal, _
                                           ByVal CantidadVenta7 As Decimal, ByVal CantidadPagar7 As Decimal, ByVal PorcDescuento7 As Decimal, ByVal PrecioPagar7 As Decimal, ByVal usuario As String, _
                                           ByVal PorExistencia As Boolean, ByVal PorExistenciaStockTotal As Boolean, ByVal CodGrupoPromo As String, _
                                           ByVal SoloaListasPrecio As Boolean, ByVal ListasPrecios As String, ByVal TipoCondAplicar As String, ByVal SoloClientesFidelizados As Boolean, _
                                           ByVal CantidadListaPrecio As Decimal, ByVal CodigoListaPrecio As String, ByVal DatosLineas As DataSet) As String


        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim mensaje As String
        ' The transaction starts as Nothing so the Catch block can tell whether it was ever begun
        ' before trying to roll it back.
        Dim tran As SqlTransaction = Nothing

        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()
            ' Every command below runs on this transaction, so the header, the line deletion and
            ' the line insertion become visible together or not at all.
            tran = cn.BeginTransaction()
            cmd.Transaction = tran

            ' mensaje records the current step and is appended to any error text, telling the
            ' caller which of the three steps failed.
            mensaje = "PROMOCION HDR"

            cmd.CommandText = "NORVALOR_POS_InsertOrUpdatePromociones"

            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            cmd.Parameters.Add("@descripcion", SqlDbType.NVarChar).Value = descripcion
            cmd.Parameters.Add("@MensajePromo", SqlDbType.NVarChar).Value = MensajePromo
            cmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
            cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
            cmd.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
            ' The start moment is built from the date of FechaInicio plus only the time of day of
            ' HoraInicio: a start date with zero time and a HoraInicio whose time part is 14:30
            ' yields that start date at 14:30, and HoraInicio's own date part is dropped.
            cmd.Parameters.Add("@HoraInicio", SqlDbType.DateTime).Value = FechaInicio.Add(HoraInicio.TimeOfDay)
            ' The end moment is built the same way from FechaFin and the time part of HoraFin, so
            ' the window's final day ends at HoraFin.
            cmd.Parameters.Add("@HoraFin", SqlDbType.DateTime).Value = FechaFin.Add(HoraFin.TimeOfDay)
            cmd.Parameters.Add("@Lunes", SqlDbType.Bit).Value = Lunes
            cmd.Parameters.Add("@Martes", SqlDbType.Bit).Value = Martes
            cmd.Parameters.Add("@Miercoles", SqlDbType.Bit).Value = Miercoles
            cmd.Parameters.Add("@Jueves", SqlDbType.Bit).Value = Jueves
            cmd.Parameters.Add("@Viernes", SqlDbType.Bit).Value = Viernes
            cmd.Parameters.Add("@Sabado", SqlDbType.Bit).Value = Sabado
            cmd.Parameters.Add("@Domingo", SqlDbType.Bit).Value = Domingo
            cmd.Parameters.Add("@CodTipoPromo", SqlDbType.NVarChar).Value = CodTipoPromo
            cmd.Parameters.Add("@PorGrupo", SqlDbType.Bit).Value = PorGrupo
            cmd.Parameters.Add("@PorArticuloSeleccionado", SqlDbType.Bit).Value = PorArticulo
            cmd.Parameters.Add("@EntrePrecios", SqlDbType.Bit).Value = EntrePrecios
            cmd.Parameters.Add("@PrecioMin", SqlDbType.Decimal).Value = PrecioMin
            cmd.Parameters.Add("@PrecioMax", SqlDbType.Decimal).Value = PrecioMax
            cmd.Parameters.Add("@CodGrupoArticulo", SqlDbType.NVarChar).Value = CodGrupoArticulo
            cmd.Parameters.Add("@CodSubGrupo", SqlDbType.NVarChar).Value = CodSubGrupo
            cmd.Parameters.Add("@CodMarca", SqlDbType.NVarChar).Value = CodMarca
            cmd.Parameters.Add("@CodDepartamento", SqlDbType.NVarChar).Value = CodDepartamento
            cmd.Parameters.Add("@CodCategoria", SqlDbType.NVarChar).Value = CodCategoria
            cmd.Parameters.Add("@CodComposicion", SqlDbType.NVarChar).Value = CodComposicion

            ' Seven fixed tiers of sale quantity, quantity to pay, discount percentage and price
            ' to pay are sent as separate parameters; tiers the caller does not use still have to
            ' be passed.
            cmd.Parameters.Add("@CantidadVenta1", SqlDbType.Decimal).Value = CantidadVenta1
            cmd.Parameters.Add("@CantidadPagar1", SqlDbType.Decimal).Value = CantidadPagar1
            cmd.Parameters.Add("@PorcDescuento1", SqlDbType.Decimal).Value = PorcDescuento1
            cmd.Parameters.Add("@PrecioPagar1", SqlDbType.Decimal).Value = PrecioPagar1

            cmd.Parameters.Add("@CantidadVenta2", SqlDbType.Decimal).Value = CantidadVenta2
            cmd.Parameters.Add("@CantidadPagar2", SqlDbType.Decimal).Value = CantidadPagar2
            cmd.Parameters.Add("@PorcDescuento2", SqlDbType.Decimal).Value = PorcDescuento2
            cmd.Parameters.Add("@PrecioPagar2", SqlDbType.Decimal).Value = PrecioPagar2

            cmd.Parameters.Add("@CantidadVenta3", SqlDbType.Decimal).Value = CantidadVenta3
            cmd.Parameters.Add("@CantidadPagar3", SqlDbType.Decimal).Value = CantidadPagar3
            cmd.Parameters.Add("@PorcDescuento3", SqlDbType.Decimal).Value = PorcDescuento3
            cmd.Parameters.Add("@PrecioPagar3", SqlDbType.Decimal).Value = PrecioPagar3

            cmd.Parameters.Add("@CantidadVenta4", SqlDbType.Decimal).Value = CantidadVenta4
            cmd.Parameters.Add("@CantidadPagar4", SqlDbType.Decimal).Value = CantidadPagar4
            cmd.Parameters.Add("@PorcDescuento4", SqlDbType.Decimal).Value = PorcDescuento4
            cmd.Parameters.Add("@PrecioPagar4", SqlDbType.Decimal).Value = PrecioPagar4

            cmd.Parameters.Add("@CantidadVenta5", SqlDbType.Decimal).Value = CantidadVenta5
            cmd.Parameters.Add("@CantidadPagar5", SqlDbType.Decimal).Value = CantidadPagar5
            cmd.Parameters.Add("@PorcDescuento5", SqlDbType.Decimal).Value = PorcDescuento5
            cmd.Parameters.Add("@PrecioPagar5", SqlDbType.Decimal).Value = PrecioPagar5

            cmd.Parameters.Add("@CantidadVenta6", SqlDbType.Decimal).Value = CantidadVenta6
            cmd.Parameters.Add("@CantidadPagar6", SqlDbType.Decimal).Value = CantidadPagar6
            cmd.Parameters.Add("@PorcDescuento6", SqlDbType.Decimal).Value = PorcDescuento6
            cmd.Parameters.Add("@PrecioPagar6", SqlDbType.Decimal).Value = PrecioPagar6

            cmd.Parameters.Add("@CantidadVenta7", SqlDbType.Decimal).Value = CantidadVenta7
            cmd.Parameters.Add("@CantidadPagar7", SqlDbType.Decimal).Value = CantidadPagar7
            cmd.Parameters.Add("@PorcDescuento7", SqlDbType.Decimal).Value = PorcDescuento7
            cmd.Parameters.Add("@PrecioPagar7", SqlDbType.Decimal).Value = PrecioPagar7


            ' Creation and modification dates are both today; the upsert procedure decides which
            ' one it actually stores.
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
            cmd.Parameters.Add("@usuario", SqlDbType.NVarChar).Value = usuario
            cmd.Parameters.Add("@PorExistencia", SqlDbType.Bit).Value = PorExistencia
            cmd.Parameters.Add("@PorExistenciaStockTotal", SqlDbType.Bit).Value = PorExistenciaStockTotal
            cmd.Parameters.Add("@CodGrupoPromo", SqlDbType.NVarChar).Value = CodGrupoPromo
            cmd.Parameters.Add("@SoloaListasPrecio", SqlDbType.Bit).Value = SoloaListasPrecio
            cmd.Parameters.Add("@ListasPrecios", SqlDbType.NVarChar).Value = ListasPrecios

            cmd.Parameters.Add("@TipoCondAplicar", SqlDbType.NVarChar).Value = TipoCondAplicar
            cmd.Parameters.Add("@SoloClientesFidelizados", SqlDbType.NVarChar).Value = SoloClientesFidelizados
            cmd.Parameters.Add("@CantidadListaPrecio", SqlDbType.Decimal).Value = CantidadListaPrecio
            cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = CodigoListaPrecio

            ' The header must be written before any line is touched, so a failure here leaves the
            ' existing lines in place once the transaction rolls back.
            cmd.ExecuteNonQuery()

            ' Clearing is required because the next procedure takes only @Codigo; the header
            ' parameters left on the command would otherwise be sent to it as extra arguments.
            cmd.Parameters.Clear()

            'elimino todas las lineas de la promocion
            mensaje = "PROMOCION LINE - ELIMINACION"
            cmd.CommandText = "NORVALOR_ELIMINAR_PROMOCION_LINE_BY_CODIGO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            ' Removes every stored line of this promotion, so lines dropped in the caller's
            ' DataSet disappear from the database.
            cmd.ExecuteNonQuery()

            ' An empty DataSet or an empty first table skips insertion, so the promotion is
            ' committed with no lines at all.
            If DatosLineas.Tables.Count > 0 Then
                If DatosLineas.Tables(0).Rows.Count > 0 Then

                    ' The deletion's @Codigo parameter is cleared before the line parameters are
                    ' declared, because declaring @Codigo again would put two parameters with that
                    ' name on the command.
                    cmd.Parameters.Clear()

                    mensaje = "PROMOCION LINE - INSERCION"


                    ' The line parameters are declared once without values and then refilled for
                    ' each row, so the same command object is reused across the loop.
                    cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar)
                    cmd.Parameters.Add("@NroLinea", SqlDbType.Int)
                    cmd.Parameters.Add("@CantidadVenta", SqlDbType.Decimal)
                    cmd.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
                    cmd.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
                    cmd.Parameters.Add("@PrecioPagar", SqlDbType.Decimal)

                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "NORVALOR_INSERT_PROMOCION_ARTICULO_LINE"
                    ' Rows are read from the first table only; any further tables in DatosLineas
                    ' are ignored.
                    For I As Integer = 0 To DatosLineas.Tables(0).Rows.Count - 1
                        ' Rows marked Deleted are still counted in Rows.Count, and reading their
                        ' values would throw, so they are skipped; since all lines were already
                        ' deleted, skipping them is enough to remove them.
                        If DatosLineas.Tables(0).Rows(I).RowState <> DataRowState.Deleted Then

                            ' Each row must have Codigo, NroLinea, CantidadVenta, CantidadPagar,
                            ' PorcDescuento and PrecioPagar columns; a missing column throws and
                            ' rolls back the whole save. The line's own Codigo is used, not the
                            ' header's, so it should match the header code.
                            cmd.Parameters("@Codigo").Value = DatosLineas.Tables(0).Rows(I)("Codigo")
                            cmd.Parameters("@NroLinea").Value = DatosLineas.Tables(0).Rows(I)("NroLinea")


                            cmd.Parameters("@CantidadVenta").Value = DatosLineas.Tables(0).Rows(I)("CantidadVenta")
                            cmd.Parameters("@CantidadPagar").Value = DatosLineas.Tables(0).Rows(I)("CantidadPagar")
                            cmd.Parameters("@PorcDescuento").Value = DatosLineas.Tables(0).Rows(I)("PorcDescuento")
                            cmd.Parameters("@PrecioPagar").Value = DatosLineas.Tables(0).Rows(I)("PrecioPagar")

                            cmd.ExecuteNonQuery()

                        End If
                    Next
                End If
            End If

            ' Commit runs only after every step succeeded; after it, the transaction's Connection
            ' is Nothing, which keeps the Catch block from rolling back a committed save.
            tran.Commit()
            cmd.Connection.Close()
            cmd.Connection.Dispose()


            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Rollback happens only when the transaction was begun and is still pending; if Open
            ' failed, tran is still Nothing and there is nothing to undo.
            If tran IsNot Nothing AndAlso tran.Connection IsNot Nothing Then tran.Rollback()
            cn.Dispose()
            ' The result is the exception text followed by a space and the step name, for example
            ' an error text followed by "PROMOCION LINE - INSERCION" when a line insert failed.
            Return ex.Message & " " & mensaje
        End Try

    End Function


    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
   Public Function GetPromocionesSelectRow(ByVal FechaDesde As Date) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_BuscarPromocionSelectRow"

        cmd.CommandType = CommandType.StoredProcedure
        ' The parameter type is Date, so any time part of FechaDesde is dropped before it reaches
        ' the procedure.
        cmd.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the detailed lines of one promotion, looked up by its code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> _
    Public Function GetPromocionLineDetalleByCodigo(ByVal CodigoPromocion As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_PROMOCIONLINE_SelectRowByCodigo"

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = CodigoPromocion


        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Reads the stored lines of one promotion; this is the same column set CreateUpdatePromocion
    ''' expects back in DatosLineas.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra PromocionLine, Recibe como Parametro el Id promocion")> _
    Public Function GetPromocionLineSelect(ByVal Codigo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_PROMOCION_LINE_SelectRow"

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo


        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Reads one promotion header by code, mirroring GetPromocionLineSelect for the header table.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra PromocionLine, Recibe como Parametro el Id promocion")> _
     Public Function GetPromocionHdrSelect(ByVal Codigo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_PROMOCION_HDR_SelectRow"

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo


        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Computes the code to offer for a new promotion from the value the procedure returns in the
    ''' first column of its first row.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de promocion y descuento")> _
      Public Function GetNextPromocionNumber() As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_POSGetNextPromocionNumber"

        cmd.CommandType = CommandType.StoredProcedure


        da.SelectCommand = cmd
        ' The connection is left to the adapter here as well; Fill opens and closes it around the
        ' query.
        da.Fill(ds)

        ' A database NULL in that cell is treated as no promotion existing yet, and the first
        ' code, with an eight-digit zero-padded counter, is returned. An empty result with no rows
        ' makes Rows(0) throw instead.
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            Return "PRMO-00000001"
        Else

            ' Otherwise the stored value is converted to a String and passed to IncDecFunc with
            ' the mode "SUMA", and its result is returned as the next code.
            Return IncDecFunc(CType(ds.Tables(0).Rows(0).Item(0), String), "SUMA")
        End If

    End Function

End Class
