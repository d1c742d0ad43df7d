Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports WSPOS.Utilities
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OracleClient

Imports System.Net.Mail
Imports System.Web.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports System.Transactions
Imports System.Web.Caching
Imports System.Web.HttpContext
Imports System.Data.Common
Imports System.Runtime.CompilerServices

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "MARCAS"


    ''' <summary>
    ''' Exposes SOAP web methods that read and maintain brand, department, category, texture and
    ''' composition master data by calling SQL Server stored procedures through
    ''' NORVALOR_BACKOFICE_ConnectionString. Each method builds its own connection and command, so
    ''' the methods share no state and can be called in any order. Read methods fill a DataSet
    ''' through a SqlDataAdapter, which opens and closes the connection itself, and let any
    ''' exception reach the caller. Write methods open the connection explicitly and report the
    ''' outcome as a status string, returning the exception message instead of raising it. The
    ''' assignment checks turn a number in the first cell of a result into a Boolean.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetMarcaAll() As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Every method in this file reads this same connection string member, so pointing it at
        ' another database moves all of them together.
        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        ' The procedure takes no parameters; the DataSet receives one DataTable for each result
        ' set the procedure returns.
        SqlCommand1.CommandText = "NORVALOR_MARCA_SelectAll"
        SqlCommand1.CommandType = CommandType.StoredProcedure

        Adaptador1.SelectCommand = SqlCommand1
        ' Fill opens the closed connection, reads all rows into memory and closes it again, so no
        ' explicit Open is needed before it.
        Adaptador1.Fill(ds)

        ' These lines are reached only when Fill succeeds; if Fill throws, the exception goes
        ' straight to the caller because there is no Try here.
        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Sends the four values to NORVALOR_MARCA_Update and returns "1" when at least one row was
    ''' affected, "0" when none was, or the exception text on failure, so callers must compare
    ''' against "1" rather than treat any non-empty result as success.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")>
    Public Function UpdateMarca(Codigo As String,
                                Nombre As String,
                               FechaModificacion As Date,
                               Usuario As String
                               ) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand


        Try

            SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            SqlCommand1.Connection = SqlConecction1
            SqlCommand1.CommandText = "NORVALOR_MARCA_Update"
            SqlCommand1.CommandType = CommandType.StoredProcedure

            SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            SqlCommand1.Parameters.Add("@Nombre", SqlDbType.NVarChar).Value = Nombre
            ' SqlDbType.Date carries only the calendar day, so a time part in FechaModificacion,
            ' e.g. 14:30, is not sent.
            SqlCommand1.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
            SqlCommand1.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario


            ' Opened explicitly because ExecuteNonQuery, unlike the adapter's Fill, requires an
            ' already open connection.
            SqlCommand1.Connection.Open()
            ' ExecuteNonQuery returns the rows affected; if the procedure suppresses row counts it
            ' returns -1, which also leads to "0" here.
            If SqlCommand1.ExecuteNonQuery > 0 Then

                Return "1"

            Else

                Return "0"

            End If

        Catch ex As Exception
            ' The failure comes back as an ordinary string response rather than a SOAP fault, so
            ' it is only recognisable by not being "1" or "0".
            Return ex.Message
        Finally
            ' Finally runs after either Return and after the Catch, so the connection is closed on
            ' success, on zero rows and on error; Close on a connection that never opened does
            ' nothing.
            SqlConecction1.Close()
            SqlConecction1.Dispose()
        End Try


    End Function


#End Region

#Region "DEPARTAMENTOS"

    ''' <summary>
    ''' Returns a department code as a string rather than a DataSet: a fixed first code when the
    ''' procedure yields no value, otherwise the value built by IncDecFunc from the procedure's
    ''' first cell.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro departamento")>
    Public Function GetNextDepartamentoNumber() As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_POSGetNextDepartamentoNumber"
        SqlCommand1.CommandType = CommandType.StoredProcedure

        Adaptador1.SelectCommand = SqlCommand1
        ' Fill leaves the connection closed again, as it found it, so the result can be read below
        ' without a live connection.
        Adaptador1.Fill(ds)


        ' The procedure must return at least one table with at least one row; otherwise this
        ' indexing throws and, with no Try, the exception reaches the caller. A DBNull first cell
        ' is treated as having no previous number, and "000001" is returned.
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then

            Return "000001"

        Else

            ' CStr turns the cell into text, e.g. a stored "000041", and IncDecFunc called with
            ' "SUMA" produces the code that is returned; its format is decided entirely by
            ' IncDecFunc.
            Return IncDecFunc(CStr(ds.Tables(0).Rows(0)(0)), "SUMA")

        End If

    End Function

    ''' <summary>
    ''' Returns whatever result sets sp_NORVALOR_DEPARTAMENTO_SelectRow produces for one code; when
    ''' nothing matches, the tables it returns have no rows rather than the call failing.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra departamento, Recibe como Parametro Id. del departamento")>
    Public Function GetDepartamentoSelect(CodDepartamento As String) As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "sp_NORVALOR_DEPARTAMENTO_SelectRow"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        ' A Nothing code is not sent as SQL NULL: ADO.NET treats a parameter whose Value is
        ' Nothing as not supplied, so either the procedure's default applies or the call fails.
        ' With no Size set, the NVarChar length is taken from the value.
        SqlCommand1.Parameters.Add("@CodDepartamento", SqlDbType.NVarChar).Value = CodDepartamento

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Same read pattern as GetMarcaAll, against the full department list.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra departamento")>
    Public Function GetDepartamentoSelectAll() As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "sp_NORVALOR_DEPARTAMENTO_SelectAll"
        SqlCommand1.CommandType = CommandType.StoredProcedure

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Reports "SUCCESSFULL" or "UNSUCCESSFULL" instead of the "1"/"0" used by DeleteCategoria and
    ''' DeleteTextura, so callers of the different deletes must check different strings; a failure
    ''' returns the exception message.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Departamento")>
    Public Function DeleteDepartamento(CodDepartamento As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand

        Try


            SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            SqlCommand1.Connection = SqlConecction1
            SqlCommand1.CommandText = "sp_NORVALOR_DEPARTAMENTO_DeleteRow"
            SqlCommand1.CommandType = CommandType.StoredProcedure
            SqlCommand1.Parameters.Add("@CodDepartamento", SqlDbType.NVarChar).Value = CodDepartamento


            ' Opened explicitly because ExecuteNonQuery needs an open connection; if Open throws,
            ' the Catch below handles it.
            SqlCommand1.Connection.Open()
            ' Any positive count means at least one row was removed; zero, or -1 when the
            ' procedure suppresses counts, is reported as unsuccessful.
            If SqlCommand1.ExecuteNonQuery() > 0 Then

                ' This Try has no Finally, so each branch clears the parameters and closes the
                ' connection itself before returning.
                SqlCommand1.Parameters.Clear()
                SqlCommand1.Connection.Close()
                SqlCommand1.Connection.Dispose()

                Return "SUCCESSFULL"

            Else

                SqlCommand1.Parameters.Clear()
                SqlCommand1.Connection.Close()
                SqlCommand1.Connection.Dispose()

                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            ' SqlConecction1 is the object assigned to SqlCommand1.Connection, so this closes the
            ' same connection the success paths close.
            SqlConecction1.Close()
            SqlConecction1.Dispose()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Upserts one department through NORVALOR_DEPARTAMENTO_InsertOrUpdateDepartamento and returns
    ''' "1" when rows were affected, "0" when none were, or the exception message.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un departamento")>
    Public Function CreateUpdateDepartamento(CodDepartamento As String,
                                            Descripcion As String,
                                            FechaCreacion As Date,
                                            FechaModificacion As Date,
                                            Usuario As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand


        Try

            SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            SqlCommand1.Connection = SqlConecction1
            SqlCommand1.CommandText = "NORVALOR_DEPARTAMENTO_InsertOrUpdateDepartamento"
            SqlCommand1.CommandType = CommandType.StoredProcedure

            SqlCommand1.Parameters.Add("@CodDepartamento", SqlDbType.NVarChar).Value = CodDepartamento
            SqlCommand1.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            ' Both date parameters are filled with Date.Today, i.e. today at 00:00 on the server
            ' clock; the FechaCreacion and FechaModificacion arguments of this method are not
            ' sent.
            SqlCommand1.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = Date.Today
            SqlCommand1.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Date.Today
            SqlCommand1.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario


            SqlCommand1.Connection.Open()
            ' Whether the procedure inserts or updates is decided in the database; here only the
            ' affected-row count is checked, e.g. 1 gives "1" and 0 gives "0".
            If SqlCommand1.ExecuteNonQuery > 0 Then

                Return "1"

            Else

                Return "0"

            End If

        Catch ex As Exception
            ' The message is returned as the result, and Finally still closes the connection
            ' afterwards.
            Return ex.Message
        Finally
            SqlConecction1.Close()
            SqlConecction1.Dispose()
        End Try


    End Function


    ''' <summary>
    ''' Returns the article rows that NORVALOR_SAP_ARTICULO_ByDepartamento selects for the given
    ''' department value; the filtering is done entirely by the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con  Departamentos")>
    Public Function GetListaArticuloByDepartamento(Departamento As String) As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet


        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_SAP_ARTICULO_ByDepartamento"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = Departamento

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Passes an old and a new department value to NORVALOR_SAP_ARTICULO_UPDATE_Departamento; the
    ''' count covers every changed row, e.g. five articles changed gives 5 and returns "1", while no
    ''' article holding the old value gives 0 and returns "0".
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")>
    Public Function UpdateDepartamentoEnNORVALOR_SAP_ARTICULO(Departamento As String,
                                                         DepartamentoNew As String
                                     ) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand


        Try

            SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            SqlCommand1.Connection = SqlConecction1
            SqlCommand1.CommandText = "NORVALOR_SAP_ARTICULO_UPDATE_Departamento"
            SqlCommand1.CommandType = CommandType.StoredProcedure

            SqlCommand1.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = Departamento
            SqlCommand1.Parameters.Add("@DepartamentoNew", SqlDbType.NVarChar).Value = DepartamentoNew

            SqlCommand1.Connection.Open()
            If SqlCommand1.ExecuteNonQuery > 0 Then

                Return "1"

            Else

                Return "0"

            End If

        Catch ex As Exception
            ' On error the exception text is returned and Finally still closes the connection.
            Return ex.Message
        Finally
            SqlConecction1.Close()
            SqlConecction1.Dispose()
        End Try

    End Function


#End Region

#Region "CATEGORIAS"

    ''' <summary>
    ''' Returns the rows NORVALOR_CATEGORIAS_Select_CategoriaByCodigo finds for one category code; a
    ''' code with no match yields empty tables, not an error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Categorias")>
    Public Function GetCategoriasByCodigo(Codigo As String) As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_CATEGORIAS_Select_CategoriaByCodigo"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Asks NORVALOR_SAP_ARTICULO_Select_CategoriaAsigned for a number and returns True only when
    ''' the first cell of its first row is greater than zero.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la categoria asignado a un articulo")>
    Public Function GetCategoriaAsignado(Codigo As String) As Boolean

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_SAP_ARTICULO_Select_CategoriaAsigned"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        ' The result is already held in the DataSet, so the connection is released before it is
        ' inspected.
        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        ' Each missing level gives False: no table, a table with no rows, or a first cell of zero
        ' or less; e.g. a cell of 3 gives True and 0 gives False.
        If ds.Tables.Count > 0 Then

            If ds.Tables(0).Rows.Count > 0 Then

                ' CInt needs a numeric cell; a DBNull or non-numeric value throws
                ' InvalidCastException, which reaches the caller because there is no Try.
                If CInt(ds.Tables(0).Rows(0)(0)) > 0 Then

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
    ''' Same read pattern as GetMarcaAll, returning the full category list from
    ''' NORVALOR_CATEGORIAS_SelectRowAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las Categorias")>
    Public Function GetCategoriasAll() As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_CATEGORIAS_SelectRowAll"
        SqlCommand1.CommandType = CommandType.StoredProcedure

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Upserts a category through NORVALOR_CATEGORIAS_INSERTorUPDATE and returns "1" whenever the
    ''' call completes, whatever the affected-row count, or the exception message when it fails.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una Categoria")>
    Public Function CreateUpdateCategoria(Codigo As String,
                                           Descripcion As String,
                                           IDUsuario As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand

        ' The connection is configured outside the Try; only Open and the steps after it are
        ' guarded.
        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1

        Try

            ' Opened before the parameters and command text are set; ADO.NET needs them in place
            ' only when ExecuteNonQuery runs.
            SqlCommand1.Connection.Open()

            SqlCommand1.Parameters.Clear()

            SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            SqlCommand1.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            SqlCommand1.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            SqlCommand1.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            SqlCommand1.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            SqlCommand1.Parameters("@Codigo").Value = Codigo
            SqlCommand1.Parameters("@Descripcion").Value = Descripcion
            ' FechaCreacion receives today at midnight while FechaModificacion receives the
            ' current time, e.g. a call at 10:15 sends 00:00 and 10:15 of the same day; whether
            ' the creation date is kept on update is up to the procedure.
            SqlCommand1.Parameters("@FechaCreacion").Value = Date.Today
            SqlCommand1.Parameters("@FechaModificacion").Value = Date.Now
            SqlCommand1.Parameters("@Usuario").Value = IDUsuario

            SqlCommand1.CommandText = "NORVALOR_CATEGORIAS_INSERTorUPDATE"
            SqlCommand1.CommandType = CommandType.StoredProcedure
            ' The affected-row count is discarded, so zero rows still leads to "1".
            SqlCommand1.ExecuteNonQuery()

            SqlCommand1.Connection.Close()
            SqlCommand1.Connection.Dispose()

            Return "1"

        Catch ex As Exception

            ' Close on a connection that Open failed to open does nothing, so this path also works
            ' when Open itself throws.
            SqlCommand1.Connection.Close()
            SqlCommand1.Connection.Dispose()

            ' Assigning to the function name sets the return value; inside this Catch
            ' Err.Description holds the caught exception's message, so the result matches
            ' ex.Message.
            CreateUpdateCategoria = Err.Description

        End Try

    End Function

    ''' <summary>
    ''' Deletes one category through NORVALOR_CATEGORIAS_DeleteRow and returns "1" when rows were
    ''' removed, "0" when none were, or the exception message.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de Categorias")>
    Public Function DeleteCategoria(Codigo As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand

        Try


            SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            SqlCommand1.Connection = SqlConecction1
            SqlCommand1.CommandText = "NORVALOR_CATEGORIAS_DeleteRow"
            SqlCommand1.CommandType = CommandType.StoredProcedure
            SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo


            SqlCommand1.Connection.Open()
            ' A positive count means rows were removed; zero, or -1 when the procedure suppresses
            ' counts, gives "0".
            If SqlCommand1.ExecuteNonQuery() > 0 Then

                SqlCommand1.Parameters.Clear()
                SqlCommand1.Connection.Close()
                SqlCommand1.Connection.Dispose()

                Return "1"

            Else

                SqlCommand1.Parameters.Clear()
                SqlCommand1.Connection.Close()
                SqlCommand1.Connection.Dispose()

                Return "0"

            End If

        Catch ex As Exception

            ' This Try has no Finally, so the error path closes the connection here before
            ' returning the message.
            SqlConecction1.Close()
            SqlConecction1.Dispose()
            Return ex.Message
        End Try


    End Function

#End Region

#Region "TEXTURAS"

    ''' <summary>
    ''' Same pattern as GetCategoriasByCodigo, against NORVALOR_TEXTURAS_Select_TexturaByCodigo.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Texturas")>
    Public Function GetTexturasByCodigo(Codigo As String) As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_TEXTURAS_Select_TexturaByCodigo"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns True only when NORVALOR_SAP_ARTICULO_Select_TexturaAsigned yields a first cell
    ''' greater than zero; a missing table or row gives False.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la Textura asignado a un articulo")>
    Public Function GetTexturaAsignado(Codigo As String) As Boolean

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_SAP_ARTICULO_Select_TexturaAsigned"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        If ds.Tables.Count > 0 Then

            If ds.Tables(0).Rows.Count > 0 Then

                ' A DBNull or non-numeric first cell makes CInt throw, and the exception reaches
                ' the caller.
                If CInt(ds.Tables(0).Rows(0)(0)) > 0 Then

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
    ''' Returns the full texture list from NORVALOR_TEXTURAS_SelectRowAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las Texturas")>
    Public Function GetTexturasAll() As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_TEXTURAS_SelectRowAll"
        SqlCommand1.CommandType = CommandType.StoredProcedure

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Upserts a texture with the same parameters, dates and result strings as
    ''' CreateUpdateCategoria, using NORVALOR_TEXTURAS_INSERTorUPDATE.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una Textura")>
    Public Function CreateUpdateTextura(Codigo As String,
                                           Descripcion As String,
                                           IDUsuario As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1

        Try

            SqlCommand1.Connection.Open()

            SqlCommand1.Parameters.Clear()

            SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            SqlCommand1.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            SqlCommand1.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            SqlCommand1.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            SqlCommand1.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            SqlCommand1.Parameters("@Codigo").Value = Codigo
            SqlCommand1.Parameters("@Descripcion").Value = Descripcion
            ' Creation date is today at 00:00 and modification date is the current time of the
            ' call.
            SqlCommand1.Parameters("@FechaCreacion").Value = Date.Today
            SqlCommand1.Parameters("@FechaModificacion").Value = Date.Now
            SqlCommand1.Parameters("@Usuario").Value = IDUsuario

            SqlCommand1.CommandText = "NORVALOR_TEXTURAS_INSERTorUPDATE"
            SqlCommand1.CommandType = CommandType.StoredProcedure
            ' The affected-row count is not checked, so a completed call always returns "1".
            SqlCommand1.ExecuteNonQuery()

            SqlCommand1.Connection.Close()
            SqlCommand1.Connection.Dispose()

            Return "1"

        Catch ex As Exception

            SqlCommand1.Connection.Close()
            SqlCommand1.Connection.Dispose()
            ' The function name receives the caught exception's message as the result.
            CreateUpdateTextura = Err.Description

        End Try

    End Function

    ''' <summary>
    ''' Deletes one texture through NORVALOR_TEXTURA_DeleteRow with the "1"/"0"/message results used
    ''' by DeleteCategoria.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de Texturas")>
    Public Function DeleteTextura(Codigo As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand

        Try


            SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            SqlCommand1.Connection = SqlConecction1
            SqlCommand1.CommandText = "NORVALOR_TEXTURA_DeleteRow"
            SqlCommand1.CommandType = CommandType.StoredProcedure
            SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo


            SqlCommand1.Connection.Open()
            ' Zero, or -1 when the procedure suppresses counts, is reported as "0".
            If SqlCommand1.ExecuteNonQuery() > 0 Then

                SqlCommand1.Parameters.Clear()
                SqlCommand1.Connection.Close()
                SqlCommand1.Connection.Dispose()

                Return "1"

            Else

                SqlCommand1.Parameters.Clear()
                SqlCommand1.Connection.Close()
                SqlCommand1.Connection.Dispose()

                Return "0"

            End If

        Catch ex As Exception

            ' The error path closes the connection itself because there is no Finally.
            SqlConecction1.Close()
            SqlConecction1.Dispose()
            Return ex.Message
        End Try


    End Function

#End Region

#Region "COMPOSICION"

    ''' <summary>
    ''' Same pattern as GetCategoriasByCodigo, against
    ''' NORVALOR_COMPOSICION_Select_ComposicionByCodigo.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Composicion")>
    Public Function GetComposicionByCodigo(Codigo As String) As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_COMPOSICION_Select_ComposicionByCodigo"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns True only when NORVALOR_SAP_ARTICULO_Select_ComposicionAsigned yields a first cell
    ''' greater than zero; a missing table or row gives False.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la Composicion asignado a un articulo")>
    Public Function GetComposicionAsignado(Codigo As String) As Boolean

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_SAP_ARTICULO_Select_ComposicionAsigned"
        SqlCommand1.CommandType = CommandType.StoredProcedure
        SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        If ds.Tables.Count > 0 Then

            If ds.Tables(0).Rows.Count > 0 Then

                ' A DBNull or non-numeric first cell makes CInt throw, and the exception reaches
                ' the caller.
                If CInt(ds.Tables(0).Rows(0)(0)) > 0 Then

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
    ''' Returns the full composition list from NORVALOR_COMPOSICION_SelectRowAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las Composiciones")>
    Public Function GetComposicionAll() As DataSet

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim Adaptador1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1
        SqlCommand1.CommandText = "NORVALOR_COMPOSICION_SelectRowAll"
        SqlCommand1.CommandType = CommandType.StoredProcedure

        Adaptador1.SelectCommand = SqlCommand1
        Adaptador1.Fill(ds)

        SqlCommand1.Connection.Close()
        SqlCommand1.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Upserts a composition through NORVALOR_COMPOSICION_INSERTorUPDATE with the same parameters,
    ''' dates and "1"-or-message result as CreateUpdateCategoria.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una Composicion")>
    Public Function CreateUpdateComposicion(Codigo As String,
                                           Descripcion As String,
                                           IDUsuario As String) As String

        Dim SqlConecction1 As New SqlClient.SqlConnection
        Dim SqlCommand1 As New SqlClient.SqlCommand

        SqlConecction1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCommand1.Connection = SqlConecction1

        Try

            SqlCommand1.Connection.Open()

            SqlCommand1.Parameters.Clear()

            SqlCommand1.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            SqlCommand1.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            SqlCommand1.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            SqlCommand1.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            SqlCommand1.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            SqlCommand1.Parameters("@Codigo").Value = Codigo
            SqlCommand1.Parameters("@Descripcion").Value = Descripcion
            ' Creation date is today at 00:00 and modification date is the current time, so both
            ' carry the same day.
            SqlCommand1.Parameters("@FechaCreacion").Value = Date.Today
            SqlCommand1.Parameters("@FechaModificacion").Value = Date.Now
            SqlCommand1.Parameters("@Usuario").Value = IDUsuario

            SqlCommand1.CommandText = "NORVALOR_COMPOSICION_INSERTorUPDATE"
            SqlCommand1.CommandType = CommandType.StoredProcedure
            ' Any completed execution returns "1", even when no row was affected.
            SqlCommand1.ExecuteNonQuery()

            SqlCommand1.Connection.Close()
            SqlCommand1.Connection.Dispose()

            Return "1"

        Catch ex As Exception

            SqlCommand1.Connection.Close()
            SqlCommand1.Connection.Dispose()
            ' The result is the caught exception's message, taken from Err.Description.
            CreateUpdateComposicion = Err.Description

        End Try

    End Function

#End Region

End Class
