Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Newtonsoft.Json
Imports System.Convert
Imports System.Net.Mail
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs the sales-by-category stored procedure for a date range and returns every result set it
    ''' produces in one DataSet. No Open call is needed: when the adapter is given a closed
    ''' connection, Fill opens it, runs the command and closes it again.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetCantidadesVendidasCategoria(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.CommandText = "UNIDADES_VENDIDAS_POR_CATEGORIA"
        comando.CommandType = CommandType.StoredProcedure
        ' Both bounds are sent as SqlDbType.Date, so any time of day in the arguments is dropped.
        ' A FechaFinal carrying 18:30 reaches the procedure as the bare day, and the procedure
        ' alone decides whether that day is included.
        comando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        comando.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal

        adapter.SelectCommand = comando
        adapter.Fill(ds)

        ' Fill has already closed the connection by this point, and Close on a closed connection
        ' does nothing. The Dispose call is what releases the connection object.
        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Follows the same flow as the category query but calls the global sold/returned pieces
    ''' procedure. The range is again typed as Date, so only the day part of each bound is used.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetArticuloMasVendido(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.CommandText = "PIEZAS_VENDIDAS_DEVUELTAS_GLOBAL"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        comando.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal

        adapter.SelectCommand = comando
        adapter.Fill(ds)

        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Returns stock entry and audit movements for one article code over a range. Unlike the sales
    ''' queries, the bounds are sent as DateTime, so hours and minutes survive and callers can cut
    ''' the range at a time of day.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas y el movimiento del producto ")>
    Public Function GetMovimientoPorProducto(ByVal CodArticulo As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date) As DataSet

        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim comando1 As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.CommandText = "NORVALOR_SAP_ENTRADA_AUDITORIA_STOCK"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        comando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        comando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta

        adapter.SelectCommand = comando
        adapter.Fill(ds)

        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Does the same as GetMovimientoPorProducto but filters by a group string instead of an
    ''' article code. It uses its own procedure and the same DateTime bounds.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas y el movimiento del producto ")>
    Public Function GetMovimientoPorProductoGrupo(ByVal Grupo As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date) As DataSet

        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim comando1 As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.CommandText = "NORVALOR_SAP_ENTRADA_AUDITORIA_STOCK_GRUPO"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@Grupo", SqlDbType.NVarChar).Value = Grupo
        comando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        comando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta

        adapter.SelectCommand = comando
        adapter.Fill(ds)

        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Reads the whole warehouse master through a parameterless select-all procedure. An empty
    ''' master still returns a DataSet, holding whatever empty table the procedure yields.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetAlmacenesMaestro() As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.CommandText = "NORVALOR_ALMACEN_SELECTALL"
        comando.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the branch list from the branch select-all procedure, with the same Fill, close and
    ''' dispose handling as the warehouse master query.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetSucursalesAlmacen() As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.CommandText = "NORVALOR_SUCURSAL_SELECTALL"
        comando.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Works out the next warehouse code to offer. Only the first column of the first row is read.
    ''' When that cell is DBNull, for example because no warehouse exists yet, the code starts at
    ''' "01". Otherwise the value is turned into a string and passed to IncDecFunc in mode "SUMA",
    ''' and its result is returned unchanged. If the procedure returns no table or no rows, indexing
    ''' Rows(0) throws instead of returning.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de Almacen")>
    Public Function GetNextAlmacenNumber() As String
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_POSGetNextAlmacenNumber"
        comando.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = comando

        adapter.Fill(ds)

        ' IsDBNull is checked before CStr because CStr throws on DBNull, so the null case must be
        ' handled first.
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            Return "01"
        Else
            Return IncDecFunc(CStr(ds.Tables(0).Rows(0)(0)), "SUMA")
        End If
    End Function
    ''' <summary>
    ''' Looks up one warehouse by its code. Adding parameters before setting CommandText is
    ''' harmless, because the command only reads both when Fill executes it.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetAlmacenByCodigo(ByVal codigo As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.Parameters.Add("@CodigoAlmacen ", SqlDbType.NVarChar).Value = codigo
        comando.CommandText = "NORVALOR_ALMACEN_SELECTALLByCodigo"
        comando.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Calls the procedure that creates stock rows for a newly created warehouse and records the
    ''' user with them. Any rows the procedure selects are returned as the DataSet, and an exception
    ''' from it propagates to the caller.
    ''' </summary>
    <WebMethod(Description:="Crea existencia en el nuevo almacen creado")>
    Public Function CreateExistenciasAlmacen(ByVal CodigoAlmacen As String, ByVal Usuario As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        comando.Connection = cnn
        comando.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
        comando.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
        comando.CommandText = "NORVALOR_POS_CreateExistenciaAlmacenNuevo"
        comando.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Inserts or updates a warehouse; the procedure decides which. The connection is opened
    ''' explicitly because ExecuteNonQuery, unlike Fill, needs an open connection. The result is "1"
    ''' on success and the exception message on any failure, so callers must compare against "1"
    ''' rather than expect an exception.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza un Almacen")>
    Public Function CreateUpdateAlmacen(ByVal CodigoAlmacen As String, ByVal NombreAlmacen As String,
                                        ByVal CodSucursal As String,
                                        ByVal User As String) As String

        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        Try
            comando.Connection.Open()

            comando.Parameters.Clear()
            comando.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
            comando.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = NombreAlmacen
            ' FechaCreacion is today's date at midnight and FechaModificacion is the current
            ' instant. Both are sent on every call, whether the row ends up inserted or updated.
            comando.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = Date.Today
            comando.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Date.Now
            comando.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = User
            comando.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
            comando.CommandText = "NORVALOR_ALMACEN_INSERTorUPDATE"
            comando.CommandType = CommandType.StoredProcedure
            comando.ExecuteNonQuery()

            comando.Connection.Close()
            comando.Connection.Dispose()
            Return "1"
        Catch ex As Exception
            ' This path also covers failures in Open itself. Close is a no-op on a connection that
            ' never opened, so cleanup here cannot throw for that reason.
            comando.Connection.Close()
            comando.Connection.Dispose()
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns every row of the warehouse parametrization procedure, which is a different source
    ''' from the warehouse master that GetAlmacenesMaestro reads.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetAlmacenesAll() As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comando.Connection = cnn
        comando.CommandText = "NORVALOR_PARAMETRIZACION_ALMACENES_SelectAll"
        comando.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = comando
        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Returns the parametrization row or rows for one warehouse code. The result is whatever the
    ''' ById procedure selects, and it may be an empty table.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla parametrizaciones line, Recibe como Parametro Id. del almacen")>
    Public Function GetParametrizacion_Almacenes_ById(ByVal CodigoAlmacen As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_PARAMETRIZACION_ALMACENES_ById"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodigoAlmacen ", SqlDbType.NVarChar).Value = CodigoAlmacen
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Reads the header of one unit-of-measure group by its code. The member units come separately
    ''' from GetUnidadesMedidaByGrupoUM.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupos de Unidades de Medida,Recibe como parametro el id del grupo")>
    Public Function GetGrupoUndMedidaMaestroByCodigo(ByVal CodGrpUM As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDA_Select_Grupo_UnidadMedidaByCodigo"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodGrpUM", SqlDbType.NVarChar).Value = CodGrpUM
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Reads the units belonging to one group, that is, the line side of the group data that
    ''' CreateUpdateGrupoUndMedida writes as Tables(1).
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Unidades de Medida pertenecientes a un grupo ,Recibe como parametro el id del grupo")>
    Public Function GetUnidadesMedidaByGrupoUM(ByVal CodGrpUM As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_UNIDADMEDIDA_Select_UnidadMedidaByCodigoGrupo"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodGrpUM", SqlDbType.NVarChar).Value = CodGrpUM
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Fetches a single unit of measure by its code through the unit select procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Unidades de Medida,Recibe como parametro el id de la Und. de Medida")>
    Public Function GetUndMedidaByCodigo(ByVal CodUndMed As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_UNIDADMEDIDA_Select_UnidadMedidaByCodigo"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodUndMed", SqlDbType.NVarChar).Value = CodUndMed
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Works like GetUndMedidaByCodigo, but the article code is also passed alongside the unit code
    ''' to a separate procedure, so the lookup is filtered by both values.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Unidades de Medida,Recibe como parametro el id de la Und. de Medida y el codigo del articulo porque los de profit son unos podridos")>
    Public Function GetUndMedidaByCodigoProfit(ByVal CodUndMed As String, ByVal CodArticulo As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_UNIDADMEDIDA_Select_UnidadMedidaByCodigoProfit"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodUndMed", SqlDbType.NVarChar).Value = CodUndMed
        comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the base sales unit row for an article, as selected by the article base-unit
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Unidad Base de venta")>
    Public Function GetUndMedidaDeVentaDefaultByCodigo(ByVal CodArticulo As String) As DataSet
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_SAP_ARTICULO_SelectUnidadMedidaBase"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        adapter.SelectCommand = comando

        adapter.Fill(ds)
        comando.Connection.Close()
        comando.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Turns the first cell of the procedure's result into a Boolean. A cell of 3 gives True and a
    ''' cell of 0 gives False. A result with no table or no rows also gives False, so "not found"
    ''' and "no data" cannot be told apart. The comparison with 0 is late-bound on an Object cell,
    ''' so the procedure must return something numeric there.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la unidad de medida perteneciente al grupo de unidades de medidad asignada a un articulo")>
    Public Function GetUndMedGrpUMAsignadaArticulo(ByVal CodGrpUndMed As String, ByVal CodUndMed As String) As Boolean
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_SAP_ARTICULO_Select_UnidadMedidaInGrpUndMedAsigned"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodGrpUndMed", SqlDbType.NVarChar).Value = CodGrpUndMed
        comando.Parameters.Add("@CodUndMed", SqlDbType.NVarChar).Value = CodUndMed
        adapter.SelectCommand = comando
        adapter.Fill(ds)

        comando.Connection.Close()
        comando.Connection.Dispose()

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                If ds.Tables(0).Rows(0)(0) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reports whether a unit-of-measure group is in use, with the same nested checks as
    ''' GetUndMedGrpUMAsignadaArticulo. It returns True only when a first row exists and its first
    ''' cell is greater than zero.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra El grupo de unidad de medida asignado a un articulo")>
    Public Function GetGrupoUndMedidaAsignado(ByVal CodGrpUndMed As String) As Boolean
        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        comando.CommandText = "NORVALOR_SAP_ARTICULO_Select_GrpUnidadMedidaAsigned"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@CodGrpUndMed", SqlDbType.NVarChar).Value = CodGrpUndMed
        adapter.SelectCommand = comando
        adapter.Fill(ds)

        comando.Connection.Close()
        comando.Connection.Dispose()

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                If ds.Tables(0).Rows(0)(0) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Saves a unit-of-measure group as a header plus lines inside one transaction.
    ''' Tables(0).Rows(0) supplies Id_GrpUndMd, NombreGrpUndMedida, Bloquedo and Usuario, and each
    ''' row of Tables(1) supplies Id_UndMd and NombreUndMedida. The result is "1" after commit, "2"
    ''' when there is no table or no header row (nothing is written in that case), or the error
    ''' text.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza un Grupo de unidades de medida")>
    Public Function CreateUpdateGrupoUndMedida(ByVal DatosGrpUndMed As DataSet) As String

        Dim cnn As New SqlConnection
        Dim comando As New SqlCommand
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        comando.Connection = cnn
        Try
            comando.Connection.Open()

            If DatosGrpUndMed.Tables.Count > 0 Then
                If DatosGrpUndMed.Tables(0).Rows.Count > 0 Then
                    ' The transaction is attached to the command, and every later ExecuteNonQuery
                    ' reuses this command. SqlClient requires each command on a connection with a
                    ' pending transaction to carry that transaction.
                    comando.Transaction = comando.Connection.BeginTransaction()
                    'Actualizo o inserto HDR
                    comando.Parameters.Clear()
                    ' Only row 0 of the header table is used. Extra header rows are ignored.
                    comando.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar)
                    comando.Parameters.Add("@NombreGrpUndMedida", SqlDbType.NVarChar)
                    comando.Parameters.Add("@Bloquedo", SqlDbType.Bit)
                    comando.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
                    comando.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
                    comando.Parameters.Add("@Usuario", SqlDbType.NVarChar)

                    comando.Parameters("@Id_GrpUndMd").Value = DatosGrpUndMed.Tables(0).Rows(0)("Id_GrpUndMd")
                    comando.Parameters("@NombreGrpUndMedida").Value = DatosGrpUndMed.Tables(0).Rows(0)("NombreGrpUndMedida")
                    comando.Parameters("@Bloquedo").Value = DatosGrpUndMed.Tables(0).Rows(0)("Bloquedo")
                    comando.Parameters("@FechaCreacion").Value = Date.Today
                    comando.Parameters("@FechaModificacion").Value = Date.Now
                    comando.Parameters("@Usuario").Value = DatosGrpUndMed.Tables(0).Rows(0)("Usuario")
                    comando.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDAHDR_INSERTorUPDATE"
                    comando.CommandType = CommandType.StoredProcedure
                    comando.ExecuteNonQuery()

                    'Borro las lineas
                    comando.Parameters.Clear()
                    ' The lines are replaced wholesale. Every existing line of the group is
                    ' deleted and then rewritten from Tables(1), so a unit missing from the
                    ' incoming table disappears from the group.
                    comando.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar).Value = DatosGrpUndMed.Tables(0).Rows(0)("Id_GrpUndMd")
                    comando.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDALINE_DeleteRow"
                    comando.CommandType = CommandType.StoredProcedure
                    comando.ExecuteNonQuery()

                    'Inserto las lineas
                    comando.Parameters.Clear()
                    ' The line parameters are declared once and only their values change on each
                    ' pass of the loop. The group id always comes from the header row, not from
                    ' the line rows.
                    comando.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar)
                    comando.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar)
                    comando.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar)

                    comando.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDALINE_INSERT"
                    comando.CommandType = CommandType.StoredProcedure

                    ' With three rows in Tables(1), the loop runs for 0 to 2 and performs three
                    ' inserts. With zero rows, the loop body never runs and the group is left with
                    ' no lines. If Tables(1) is absent, indexing it throws and control goes to the
                    ' Catch.
                    For lineas As Integer = 0 To DatosGrpUndMed.Tables(1).Rows.Count - 1
                        comando.Parameters("@Id_GrpUndMd").Value = DatosGrpUndMed.Tables(0).Rows(0)("Id_GrpUndMd")
                        comando.Parameters("@Id_UndMd").Value = DatosGrpUndMed.Tables(1).Rows(lineas)("Id_UndMd")
                        comando.Parameters("@NombreUndMedida").Value = DatosGrpUndMed.Tables(1).Rows(lineas)("NombreUndMedida")
                        comando.ExecuteNonQuery()
                    Next

                    ' This is the only commit point. The header upsert, the line delete and the
                    ' line inserts become permanent together here.
                    comando.Transaction.Commit()
                    comando.Connection.Close()
                    comando.Connection.Dispose()
                    Return "1"
                Else
                    comando.Connection.Close()
                    comando.Connection.Dispose()
                    Return "2"
                End If
            Else
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "2"
            End If



        Catch ex As Exception
            comando.Connection.Close()
            comando.Connection.Dispose()
            ' In VB, Err.Description carries the message of the exception just caught, so the
            ' caller receives the same text as ex.Message.
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Deletes a unit-of-measure group by its code. The result is "1" when the procedure reports at
    ''' least one affected row and "0" otherwise. That includes the -1 ExecuteNonQuery returns when
    ''' row counts are suppressed with SET NOCOUNT ON, so a delete that did happen can still yield
    ''' "0".
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro articulos")>
    Public Function DeleteGrupoUndMedida(ByVal CodGrpUndMed As String) As String
        Dim cnn As New SqlConnection
        Try
            Dim comando As New SqlCommand
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comando.Connection = cnn

            comando.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDA_DeleteRow"
            comando.CommandType = CommandType.StoredProcedure
            comando.Parameters.Add("@CodGrpUndMed", SqlDbType.NVarChar).Value = CodGrpUndMed


            comando.Connection.Open()
            ' ExecuteNonQuery is called here without parentheses, which VB allows. The value
            ' compared is the affected-row count from the procedure.
            If comando.ExecuteNonQuery > 0 Then
                comando.Parameters.Clear()
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "1"
            Else

                comando.Parameters.Clear()
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "0"
            End If

        Catch ex As Exception
            ' The command is declared inside the Try block and is out of scope here, so cleanup
            ' goes through cnn directly. If the failure came from a bad connection string, cnn was
            ' never opened and Close does nothing.
            cnn.Close()
            cnn.Dispose()
            Return ex.Message
        End Try
    End Function


End Class
