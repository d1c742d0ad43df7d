Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.Security
Imports System.Data
Imports WSPOS.Globales
Imports WSPOS.General
Imports WSPOS.ProcesosVarios
Imports WSPOS.Agentes
Imports WSPOS.AccesoSistema
Imports WSPOS.Movimientos
Imports WSPOS.Enlace
Imports WSPOS.Administracion
Imports WSPOS.ConexionDirecta
Imports WSPOS.Reportes
Imports Newtonsoft.Json
Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.UI
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Passes an article code, a warehouse code and a user ID unchanged to the price procedure, and
    ''' returns all of its result sets.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con todos los precios que maneja un articulo en especifico")>
    Public Function GetPreciosArticulo(ByVal CodArticulo As String, ByVal CodigoAlmacen As String, ByVal IdUsuario As String) As DataSet
        Dim SqlConexion As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim SqlComando2 As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        ' Each call builds its own connection from the shared NORVALOR_BACKOFICE_ConnectionString,
        ' so no connection is held between web requests.
        SqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlConexion

        SqlComando.CommandText = "NORVALOR_GET_PRECIOS_ARTICULO"
        SqlComando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        SqlComando.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
        SqlComando.Parameters.Add("@IdUsuario", SqlDbType.NVarChar).Value = IdUsuario
        SqlComando.CommandType = CommandType.StoredProcedure

        Sdat.SelectCommand = SqlComando
        ' Fill opens and closes the connection itself. With no Try, database errors reach the
        ' caller as a SOAP fault.
        Sdat.Fill(Ds)

        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Loads the price-list authorisations stored for one user ID.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la Autorizaciones de Usuario (Listas de Precios)")>
    Public Function GetUserSecurityPrecios(ByVal UserID As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "SPGetUsersSecurityPrecios"
        SqlComando.CommandType = CommandType.StoredProcedure

        ' This method sends the user ID as VarChar, while the save and check methods below send it
        ' as NVarChar.
        SqlComando.Parameters.Add("@UserID", SqlDbType.VarChar).Value = UserID

        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)

        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Writes each row of the first table back through an insert-or-update procedure, one call per
    ''' row. It returns "1" on success or the exception message on failure. There is no transaction:
    ''' if row 3 fails, rows 0 to 2 stay saved and the later rows are not attempted.
    ''' </summary>
    <WebMethod(Description:="Guarda Seguridad Autorizaciones recibiendo como parametro DataSet con los cambios")>
    Public Function SaveUserSecurityPrecios(ByVal Cambios As DataSet) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet
        Dim intI As Integer = 0

        Try
            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon
            ' Opened once so that all per-row calls reuse the same connection.
            SqlComando.Connection.Open()

            ' The parameters are declared once, and their values are overwritten for each row.
            SqlComando.Parameters.Add("@UserID", SqlDbType.NVarChar)
            SqlComando.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)

            SqlComando.Parameters.Add("@Mark", SqlDbType.Bit)

            ' An empty table makes no calls and still returns "1".
            For intI = 0 To Cambios.Tables(0).Rows.Count - 1
                ' Deleted rows are skipped because their current values cannot be read, so this
                ' method removes nothing. Every other row is written, whether changed or not.
                If Cambios.Tables(0).Rows(intI).RowState <> DataRowState.Deleted Then
                    SqlComando.Parameters("@UserID").Value = Cambios.Tables(0).Rows(intI)("UserID")
                    SqlComando.Parameters("@CodigoListaPrecio").Value = Cambios.Tables(0).Rows(intI)("CodigoListaPrecio")

                    SqlComando.Parameters("@Mark").Value = Cambios.Tables(0).Rows(intI)("Mark")

                    SqlComando.CommandText = "NORVALOR_InsertOrUpdate_SecurityPrecios"
                    SqlComando.CommandType = CommandType.StoredProcedure
                    SqlComando.ExecuteNonQuery()
                End If
            Next

            SqlComando.Connection.Close()
            SqlComando.Connection.Dispose()
            ' Success is reported as "1", not "SUCCESSFULL", so callers of this method must test
            ' for that string.
            Return "1"

        Catch ex As Exception
            ' The Finally block still runs after this Return and closes the connection that the
            ' failed row left open.
            Return ex.Message
        Finally
            ' Runs after either Return. Closing a connection that is already closed or disposed
            ' has no effect.
            SqlCon.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns true when the procedure's first result table has at least one row, and false when it
    ''' is empty. The row contents are never inspected.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano con informacion de una autorización si existe o no")>
    Public Function GetuserlevelboolPrecios(ByVal userid As String) As Boolean
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon
        SqlComando.CommandText = "SPGetUserLevelBoolPrecios"
        SqlComando.CommandType = CommandType.StoredProcedure
        SqlComando.Parameters.Add("@userid", SqlDbType.NVarChar).Value = userid

        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        ' If the procedure returns no result set, Tables(0) throws and the caller receives a fault
        ' instead of false.
        If Ds.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Returns the article groups that the procedure reports as used on the article master.
    ''' </summary>
    <WebMethod(Description:="Obtiene los Grupos de articulo asignados a articulos en la maestra de articulos")>
    Public Function GetArticulosGrupos() As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectGrupo"
        SqlComando.CommandType = CommandType.StoredProcedure


        Sdat.SelectCommand = SqlComando
        ' No explicit Close is needed here, because Fill has already closed the connection it
        ' opened.
        Sdat.Fill(Ds)
        Return Ds
    End Function



    ''' <summary>
    ''' Produces the next article-group code as a string. The procedure's first value is read, and
    ''' the result depends on whether it is null.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de Grupos de Articulos")>
    Public Function GetNextGrupoArticuloNumber() As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_POSGetNextGrupoArticuloNumber"
        SqlComando.CommandType = CommandType.StoredProcedure


        Sdat.SelectCommand = SqlComando
        ' The procedure must return at least one row; an empty first table makes Rows(0) throw,
        ' and the caller gets a fault.
        Sdat.Fill(Ds)
        ' A null first value yields the starting code "000001".
        If IsDBNull(Ds.Tables(0).Rows(0)(0)) Then
            Return "000001"
        Else
            ' Otherwise the value is handed to IncDecFunc with "SUMA", and IncDecFunc's result is
            ' returned as the new code.
            Return IncDecFunc(Ds.Tables(0).Rows(0)(0), "SUMA")
        End If

    End Function

    ''' <summary>
    ''' Lists the whole POS article-group master through a parameterless procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los grupos de articulo del maestro de grupos de articulo del pos")>
    Public Function GetGrupoArticuloSAPB1All() As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_GRUPOARTICULO_SelectAll"
        SqlComando.CommandType = CommandType.StoredProcedure


        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Loads the group master row or rows for one group code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupo de articulo, Recibe como Parametro su id")>
    Public Function GetGrupoArticulo_SelectAllByCodigo(ByVal CodGrpArt As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_GRUPOARTICULO_SelectAllByCodigo"
        SqlComando.CommandType = CommandType.StoredProcedure

        SqlComando.Parameters.Add("@CodGrpArt", SqlDbType.NVarChar).Value = CodGrpArt

        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Returns the procedure's result for articles on the master that carry the given group code,
    ''' one DataTable per result set.
    ''' </summary>
    <WebMethod(Description:="Obtener el un conteo de registros del maestro de articulos segun el grupo de articulos suministrado")>
    Public Function GetGrupoAsignado(ByVal Grupo As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_SAP_ARTICULO_GetGrupo"
        SqlComando.CommandType = CommandType.StoredProcedure

        SqlComando.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Grupo

        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Deletes one group by code. This method does not itself consult GetGrupoAsignado before
    ''' deleting.
    ''' </summary>
    <WebMethod(Description:="Elimina el registro del maestro de grupo de articulos segun el id suministrado")>
    Public Function DeleteGrupoArticulo(ByVal CodGrpArt As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon


            SqlComando.CommandText = "NORVALOR_GRUPOARTICULO_DeleteRow"
            SqlComando.CommandType = CommandType.StoredProcedure

            SqlComando.Parameters.Add("@CodGrpArt", SqlDbType.NVarChar).Value = CodGrpArt


            SqlComando.Connection.Open()
            ' A zero count, meaning no group with that code, gives "UNSUCCESSFULL". A procedure
            ' that suppresses row counts returns -1 and ends up here too.
            If SqlComando.ExecuteNonQuery > 0 Then
                SqlComando.Parameters.Clear()
                SqlComando.Connection.Close()
                SqlComando.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                SqlComando.Parameters.Clear()
                SqlComando.Connection.Close()
                SqlComando.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            ' Runs on every exit path, including after the Return statements above and after an
            ' exception.
            SqlCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Inserts a group or updates its description through one procedure. Both outcomes return from
    ''' inside the Try and rely on Finally to close the connection.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la maestra de Grupo de Articulos")>
    Public Function CreateUpdateGrupoArticulo(ByVal CodGrpArt As String, ByVal Descripcion As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon


            SqlComando.CommandText = "NORVALOR_POS_InsertOrUpdateGrupoArticulo"
            SqlComando.CommandType = CommandType.StoredProcedure


            SqlComando.Parameters.Add("@CodGrpArt", SqlDbType.NVarChar).Value = CodGrpArt
            SqlComando.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion



            SqlComando.Connection.Open()
            ' "SUCCESSFULL" needs a positive affected-row count from the procedure. A count of 0
            ' or -1 reports "UNSUCCESSFULL" even when no error occurred.
            If SqlComando.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            ' Closes the connection after either the success Return or the failure Return.
            SqlCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Passes one article code to a group-lookup procedure and returns its result sets.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla parametrizaciones line, Recibe como Parametro Id. del almacen")>
    Public Function sp_NORVALOR_GetGrupoArticulos_ByCodArticulo(ByVal CodArticulo As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "sp_NORVALOR_GetGruposArticulos"
        SqlComando.CommandType = CommandType.StoredProcedure

        SqlComando.Parameters.Add("@CodArticulo ", SqlDbType.NVarChar).Value = CodArticulo

        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Same next-code rule as GetNextGrupoArticuloNumber, applied to the subgroup procedure. A null
    ''' first value gives "000001"; otherwise IncDecFunc is called with "SUMA". An empty result
    ''' throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de subGrupoArticulo")>
    Public Function GetNextSubgrupoNumber() As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_POSGetNextSubgrupoNumber"
        SqlComando.CommandType = CommandType.StoredProcedure


        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        If IsDBNull(Ds.Tables(0).Rows(0)(0)) Then
            Return "000001"
        Else
            Return IncDecFunc(Ds.Tables(0).Rows(0)(0), "SUMA")
        End If

    End Function

    ''' <summary>
    ''' Lists the whole subgroup master through a parameterless procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra subGrupoArticulo")>
    Public Function GetSubgrupo_SelectAll() As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "sp_NORVALOR_SUBGRUPO_GET"
        SqlComando.CommandType = CommandType.StoredProcedure


        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Loads the subgroup row or rows for one code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra subGrupoArticulo, Recibe como Parametro su id")>
    Public Function GetSUBGRUPO_SelectAllByCodigo(ByVal Codigo As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_SUBGRUPOBYCODIGO"
        SqlComando.CommandType = CommandType.StoredProcedure

        SqlComando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Returns the procedure's result for articles on the master that carry the given subgroup
    ''' code.
    ''' </summary>
    <WebMethod(Description:="Obtener el registro por IdPerfil")>
    Public Function GetSubGrupoAsignado(ByVal Grupo As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_SAP_ARTICULO_GetSubGrupo"
        SqlComando.CommandType = CommandType.StoredProcedure

        SqlComando.Parameters.Add("@SubGrupo", SqlDbType.NVarChar).Value = Grupo

        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    <WebMethod(Description:="Elimina un Elemento del Maestro Clientes")>
    Public Function DeleteSUBGRUPO(ByVal CodServicio As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon


            SqlComando.CommandText = "NORVALOR_DeleteSubgrupo"
            SqlComando.CommandType = CommandType.StoredProcedure

            SqlComando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = CodServicio

            SqlComando.Connection.Open()
            ' When no row matches, nothing is deleted and "UNSUCCESSFULL" is returned. Exceptions
            ' return their message instead.
            If SqlComando.ExecuteNonQuery > 0 Then
                SqlComando.Parameters.Clear()
                SqlComando.Connection.Close()
                SqlComando.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                SqlComando.Parameters.Clear()
                SqlComando.Connection.Close()
                SqlComando.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlCon.Close()
        End Try

    End Function

    <WebMethod(Description:="Crea o Actualiza la maestra de Tipo de Articulos")>
    Public Function CreateUpdateSubgrupo(ByVal CodServicio As String, ByVal Descripcion As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon

            SqlComando.CommandText = "NORVALOR_POS_InsertOrUpdateSubgrupo"
            SqlComando.CommandType = CommandType.StoredProcedure

            SqlComando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = CodServicio
            SqlComando.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion


            SqlComando.Connection.Open()
            ' Same row-count rule as CreateUpdateGrupoArticulo: only a positive count gives
            ' "SUCCESSFULL".
            If SqlComando.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns the article-master rows that the procedure selects for one brand value.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetListaArticuloByMarca(ByVal Marca As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_SAP_ARTICULO_ByMarca"
        SqlComando.CommandType = CommandType.StoredProcedure


        SqlComando.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = Marca
        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Loads the brand record or records for one code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetMarcaByCodigo(ByVal Codigo As String) As DataSet
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet

        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_MARCA_ByCodigo"
        SqlComando.CommandType = CommandType.StoredProcedure


        SqlComando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        SqlComando.Connection.Close()
        SqlComando.Connection.Dispose()
        Return Ds
    End Function
    ''' <summary>
    ''' Creates a brand record using the dates and user supplied by the caller; no server date is
    ''' applied. It reports "1" when a row was affected, "0" otherwise, and the exception message on
    ''' failure.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")>
    Public Function CreateMarca(ByVal Codigo As String, ByVal Nombre As String, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon
            SqlComando.CommandText = "NORVALOR_MARCA_Create"
            SqlComando.CommandType = CommandType.StoredProcedure
            SqlComando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            SqlComando.Parameters.Add("@Nombre", SqlDbType.NVarChar).Value = Nombre
            SqlComando.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
            SqlComando.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
            SqlComando.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

            SqlComando.Connection.Open()
            ' A count of 0, or -1 from a procedure that suppresses row counts, returns "0".
            If SqlComando.ExecuteNonQuery > 0 Then
                Return "1"
            Else
                Return "0"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Replaces the old brand value with the new one on the article master by passing both values
    ''' to one procedure.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")>
    Public Function UpdateMarcaEnNORVALOR_SAP_ARTICULO(ByVal Marca As String, ByVal MarcaNew As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon
            SqlComando.CommandText = "NORVALOR_SAP_ARTICULO_UPDATE_Marca"
            SqlComando.CommandType = CommandType.StoredProcedure
            SqlComando.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = Marca
            SqlComando.Parameters.Add("@MarcaNew", SqlDbType.NVarChar).Value = MarcaNew

            SqlComando.Connection.Open()
            ' "0" means no article row was affected. A brand with no articles therefore reports
            ' "0" even though nothing failed.
            If SqlComando.ExecuteNonQuery > 0 Then
                Return "1"
            Else
                Return "0"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Deletes a brand by code, with the same "1"/"0"/message result convention as CreateMarca.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")>
    Public Function DeleteMarcaByCodigo(ByVal Codigo As String) As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand

        Try

            SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlComando.Connection = SqlCon
            SqlComando.CommandText = "NORVALOR_MARCA_Delete"
            SqlComando.CommandType = CommandType.StoredProcedure
            SqlComando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            SqlComando.Connection.Open()
            ' Only a positive affected-row count returns "1". An unknown code returns "0".
            If SqlComando.ExecuteNonQuery > 0 Then
                Return "1"
            Else
                Return "0"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlCon.Close()
        End Try

    End Function
    ''' <summary>
    ''' Same next-code rule as GetNextGrupoArticuloNumber, applied to the brand procedure. The
    ''' procedure must return at least one row.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de modulo de traslado")>
    Public Function GetNextMarcaNumber() As String
        Dim SqlCon As New SqlConnection
        Dim SqlComando As New SqlCommand
        Dim Sdat As New SqlDataAdapter
        Dim Ds As New DataSet


        SqlCon.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlComando.Connection = SqlCon

        SqlComando.CommandText = "NORVALOR_MARCA_NextId"
        SqlComando.CommandType = CommandType.StoredProcedure


        Sdat.SelectCommand = SqlComando
        Sdat.Fill(Ds)
        ' A null first value gives "000001". Otherwise IncDecFunc with "SUMA" produces the
        ' returned code.
        If IsDBNull(Ds.Tables(0).Rows(0)(0)) Then
            Return "000001"
        Else
            Return IncDecFunc(Ds.Tables(0).Rows(0)(0), "SUMA")
        End If

    End Function

End Class
