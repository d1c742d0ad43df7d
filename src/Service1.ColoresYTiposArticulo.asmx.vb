Imports System.Web
Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.EnterpriseServices
Imports Newtonsoft
Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' The procedure deletes by Codigo. The result is "1" when it reports affected rows and "0"
    ''' when it reports none, including -1 when row counts are suppressed. Any exception returns its
    ''' message, so callers must treat every other text as an error.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de Composicion")> Public Function DeleteComposicion(ByVal Codigo As String) As String
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_COMPOSICION_DeleteRow"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            ' The connection is opened inside Try, so a failure to open also comes back as message
            ' text rather than an exception.
            cms.Connection.Open()
            If (cms.ExecuteNonQuery > 0) Then
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "1"
            Else
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "0"
            End If
        Catch ex As Exception
            ' The message is copied before the connection is closed, so cleanup cannot replace the
            ' text that is returned.
            Dim message = ex.Message
            cn.Close()
            cn.Dispose()
            Return message
        End Try
    End Function

    ''' <summary>
    ''' All result sets of the procedure are returned as Fill produced them. The connection is
    ''' opened and closed by Fill, and the later Close has no effect on a closed connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Forma Geometricas")> Public Function GetFormaGeometricaByCodigo(ByVal Codigo As String) As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_FORMAGEOMETRICA_Select_FormaGeometricaByCodigo"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' The first column of the first row is read as a count. The method returns True only when that
    ''' count is greater than zero. No table, no row or a count of 0 gives False. Example: 3 returns
    ''' True, 0 returns False.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la Forma Geometrica asignado a un articulo")> Public Function GetFormaGeometricaAsignado(ByVal Codigo As String) As Boolean
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_SAP_ARTICULO_Select_FormaGeometricaAsigned"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        If (mydt.Tables.Count > 0) Then
            If (mydt.Tables(0).Rows.Count > 0) Then
                If (mydt.Tables(0).Rows(0).Item(0) > 0) Then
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
    ''' No parameters are sent, so the returned DataSet holds every row the procedure selects.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las Forma Geometricas")> Public Function GetFormaGeometricaAll() As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_FORMAGEOMETRICA_SelectRowAll"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' The procedure chooses between insert and update. "1" is returned whenever it runs without an
    ''' exception, whatever the number of rows affected. On failure the text from Err.Description is
    ''' returned.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una Forma Geometrica")> Public Function CreateUpdateFormaGeometrica(ByVal Codigo As String, ByVal Descripcion As String, ByVal IDUsuario As String) As String
        Dim sqlcn As New SqlConnection
        Dim sqlcm As New SqlCommand
        sqlcn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcm.Connection = sqlcn
        Try
            ' Opening inside Try makes connection failures return text as well. Closing in the
            ' Catch is harmless when the open itself failed.
            sqlcm.Connection.Open()
            sqlcm.Parameters.Clear()
            sqlcm.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            sqlcm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            sqlcm.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            sqlcm.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            sqlcm.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            sqlcm.Parameters.Item("@Codigo").Value = Codigo
            sqlcm.Parameters.Item("@Descripcion").Value = Descripcion
            ' FechaCreacion gets midnight of the current date and FechaModificacion the full
            ' current time. Example: a call at 14:30 sends 00:00 and 14:30 of the same day.
            sqlcm.Parameters.Item("@FechaCreacion").Value = System.DateTime.Today
            sqlcm.Parameters.Item("@FechaModificacion").Value = System.DateTime.Now
            sqlcm.Parameters.Item("@Usuario").Value = IDUsuario
            sqlcm.CommandText = "NORVALOR_FORMAGEOMETRICA_INSERTorUPDATE"
            sqlcm.CommandType = CommandType.StoredProcedure
            sqlcm.ExecuteNonQuery()
            sqlcm.Connection.Close()
            sqlcm.Connection.Dispose()
            Return "1"
        Catch
            sqlcm.Connection.Close()
            sqlcm.Connection.Dispose()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as DeleteComposicion: "1" for affected rows, "0" for none, or the
    ''' exception message.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de FormaGeometrica")> Public Function DeleteFormaGeometrica(ByVal Codigo As String) As String
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_FORMAGEOMETRICA_DeleteRow"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            cms.Connection.Open()
            If (cms.ExecuteNonQuery > 0) Then
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "1"
            Else
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "0"
            End If
        Catch ex As Exception
            Dim message = ex.Message
            cn.Close()
            cn.Dispose()
            Return message
        End Try
    End Function

    ''' <summary>
    ''' The code is passed as NVarChar. The result sets come back unnamed and unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de Colores")> Public Function GetColoresByCodigo(ByVal Codigo As String) As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_COLORES_Select_ColoresByCodigo"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' Works like GetFormaGeometricaAsignado: True only when the first value returned is greater
    ''' than zero. Missing tables or rows count as not assigned.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la Colores asignado a un articulo")> Public Function GetColorAsignado(ByVal Codigo As String) As Boolean
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_SAP_ARTICULO_Select_ColorAsigned"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        If (mydt.Tables.Count > 0) Then
            If (mydt.Tables(0).Rows.Count > 0) Then
                If (mydt.Tables(0).Rows(0).Item(0) > 0) Then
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
    ''' Returns every color the procedure selects, with no filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las Colores")> Public Function GetColoresAll() As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_COLORES_SelectRowAll"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' Both dates are stamped on every call, whether the procedure inserts or updates. Success is
    ''' "1" and failure is the Err.Description text.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una Colores")> Public Function CreateUpdateColores(ByVal Codigo As String, ByVal Descripcion As String, ByVal IDUsuario As String) As String
        Dim sqlcn As New SqlConnection
        Dim sqlcm As New SqlCommand
        sqlcn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcm.Connection = sqlcn
        Try
            sqlcm.Connection.Open()
            sqlcm.Parameters.Clear()
            sqlcm.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            sqlcm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            sqlcm.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            sqlcm.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            sqlcm.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            sqlcm.Parameters.Item("@Codigo").Value = Codigo
            sqlcm.Parameters.Item("@Descripcion").Value = Descripcion
            sqlcm.Parameters.Item("@FechaCreacion").Value = System.DateTime.Today
            sqlcm.Parameters.Item("@FechaModificacion").Value = System.DateTime.Now
            sqlcm.Parameters.Item("@Usuario").Value = IDUsuario
            sqlcm.CommandText = "NORVALOR_COLORES_INSERTorUPDATE"
            sqlcm.CommandType = CommandType.StoredProcedure
            sqlcm.ExecuteNonQuery()
            sqlcm.Connection.Close()
            sqlcm.Connection.Dispose()
            Return "1"
        Catch
            sqlcm.Connection.Close()
            sqlcm.Connection.Dispose()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' A result of "0" means the procedure ran but reported no affected rows. It is not an error.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de Colores")> Public Function DeleteColores(ByVal Codigo As String) As String
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_COLORES_DeleteRow"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            cms.Connection.Open()
            If (cms.ExecuteNonQuery > 0) Then
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "1"
            Else
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "0"
            End If
        Catch ex As Exception
            Dim message = ex.Message
            cn.Close()
            cn.Dispose()
            Return message
        End Try
    End Function

    ''' <summary>
    ''' Looks up one article type by code and returns the procedure's result sets unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra de TipoArticulo")> Public Function GetTipoArticuloByCodigo(ByVal Codigo As String) As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_TIPOARTICULO_Select_TipoByCodigo"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' A positive first value means the type is linked to at least one article. Zero, no row or no
    ''' table returns False.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra el Tipo Articulo asignado a un articulo")> Public Function GetTipoArticuloAsignado(ByVal Codigo As String) As Boolean
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_SAP_ARTICULO_Select_TipoAsigned"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        If (mydt.Tables.Count > 0) Then
            If (mydt.Tables(0).Rows.Count > 0) Then
                If (mydt.Tables(0).Rows(0).Item(0) > 0) Then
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
    ''' Returns all article types, with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las TipoArticulo")> Public Function GetTipoArticuloAll() As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_TIPOARTICULO_SelectRowAll"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' Follows the same insert-or-update pattern and return values as CreateUpdateFormaGeometrica.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una TipoArticulo")> Public Function CreateUpdateTipoArticulo(ByVal Codigo As String, ByVal Descripcion As String, ByVal IDUsuario As String) As String
        Dim sqlcn As New SqlConnection
        Dim sqlcm As New SqlCommand
        sqlcn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcm.Connection = sqlcn
        Try
            sqlcm.Connection.Open()
            sqlcm.Parameters.Clear()
            sqlcm.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            sqlcm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            sqlcm.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            sqlcm.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            sqlcm.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            sqlcm.Parameters.Item("@Codigo").Value = Codigo
            sqlcm.Parameters.Item("@Descripcion").Value = Descripcion
            sqlcm.Parameters.Item("@FechaCreacion").Value = System.DateTime.Today
            sqlcm.Parameters.Item("@FechaModificacion").Value = System.DateTime.Now
            sqlcm.Parameters.Item("@Usuario").Value = IDUsuario
            sqlcm.CommandText = "NORVALOR_TIPOARTICULO_INSERTorUPDATE"
            sqlcm.CommandType = CommandType.StoredProcedure
            sqlcm.ExecuteNonQuery()
            sqlcm.Connection.Close()
            sqlcm.Connection.Dispose()
            Return "1"
        Catch
            sqlcm.Connection.Close()
            sqlcm.Connection.Dispose()
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Deletes one article type. It returns "1", "0" or the exception message, like the other
    ''' delete methods here.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de TipoArticulo")> Public Function DeleteTipoArticulo(ByVal Codigo As String) As String
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_TIPOARTICULO_DeleteRow"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            cms.Connection.Open()
            If (cms.ExecuteNonQuery > 0) Then
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "1"
            Else
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "0"
            End If
        Catch ex As Exception
            Dim message = ex.Message
            cn.Close()
            cn.Dispose()
            Return message
        End Try
    End Function

    ''' <summary>
    ''' Both the article code and the price list code are sent to the procedure. Its result sets are
    ''' returned without renaming.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Artículos,Recibe como parametro el codigo de artículo")> Public Function GetMaestroArticuloByCodigo(ByVal CodArticulo As String, ByVal CodListaPrecio As String) As DataSet
        Dim mySqlConnection As New SqlConnection
        Dim mySqlCommand As New SqlCommand
        Dim mySqlDa As New SqlDataAdapter
        Dim mydt As New DataSet
        mySqlConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        mySqlCommand.Connection = mySqlConnection
        mySqlCommand.CommandText = "NORVALOR_SAP_ARTICULO_Select_MaestroArticuloByCodigo"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        mySqlCommand.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        mySqlDa.SelectCommand = mySqlCommand
        mySqlDa.Fill(mydt)
        mySqlCommand.Connection.Close()
        mySqlCommand.Connection.Dispose()
        Return mydt
    End Function

    ''' <summary>
    ''' Unlike the other delete methods in this class, success and no rows are reported as
    ''' "SUCCESSFULL" and "UNSUCCESSFULL" rather than "1" and "0". Exceptions still return their
    ''' message.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro articulos")> Public Function DeleteArticulos(ByVal CodArticulo As String) As String
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_Articulo_DeleteRow"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo

            cms.Connection.Open()
            If (cms.ExecuteNonQuery > 0) Then
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cms.Parameters.Clear()
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Dim message = ex.Message
            cn.Close()
            cn.Dispose()
            Return message
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the first value is exactly zero, or when no table or row comes back.
    ''' A positive or negative value returns False, and so does any exception. Example: 0 gives
    ''' True, while 5 and -2 give False.
    ''' </summary>
    <WebMethod> Public Function VerificaExistenciaCero(ByVal CodArticulo As String) As Boolean
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            Dim SqlDa = New SqlDataAdapter
            Dim dt = New DataSet
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_ARTICULO_VerificaExistenciaCero"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            ' The connection is opened before Fill. Fill then leaves it open, which is why each
            ' branch below closes and disposes it.
            cms.Connection.Open()
            SqlDa.SelectCommand = cms
            SqlDa.Fill(dt)
            If dt.Tables.Count > 0 Then
                If (dt.Tables(0).Rows.Count > 0) Then
                    If (dt.Tables(0).Rows(0).Item(0) > 0) Then
                        cms.Connection.Close()
                        cms.Connection.Dispose()
                        Return False
                    ElseIf (dt.Tables(0).Rows(0).Item(0) < 0) Then
                        cms.Connection.Close()
                        cms.Connection.Dispose()
                        Return False
                    Else
                        cms.Connection.Close()
                        cms.Connection.Dispose()
                        Return True
                    End If
                Else
                    cms.Connection.Close()
                    cms.Connection.Dispose()
                    Return True
                End If
            Else
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return True
            End If
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            ' An exception returns False, the same as a nonzero value, so callers cannot tell the
            ' two apart.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 when the first value is positive and 0 when it is zero or negative or when nothing
    ''' comes back. An exception returns 2. Example: a value of 4 returns 1.
    ''' </summary>
    <WebMethod(Description:="Verifica si  el articulo a tenido cualquier tipo de movimiento")> Public Function GetVerifacaAnyTransactionArticulo(ByVal CodArticulo As String) As Integer
        Dim cn = New SqlConnection
        Dim cms As New SqlCommand
        Try
            Dim SqlDa = New SqlDataAdapter
            Dim dt = New DataSet
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_ARTICULO_Verifica_AnyTransaction"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cms.Connection.Open()
            SqlDa.SelectCommand = cms
            SqlDa.Fill(dt)
            If dt.Tables.Count > 0 Then
                If (dt.Tables(0).Rows.Count > 0) Then
                    If (dt.Tables(0).Rows(0).Item(0) > 0) Then
                        cms.Connection.Close()
                        cms.Connection.Dispose()
                        Return 1
                    Else
                        cms.Connection.Close()
                        cms.Connection.Dispose()
                        Return 0
                    End If
                Else
                    cms.Connection.Close()
                    cms.Connection.Dispose()
                    Return 0
                End If
            Else
                cms.Connection.Close()
                cms.Connection.Dispose()
                Return 0
            End If
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            ' The value 2 is kept apart from 0 and 1, so callers can tell a failed check from an
            ' article with no movements.
            Return 2
        End Try
    End Function


End Class
