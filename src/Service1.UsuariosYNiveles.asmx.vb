Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    'FUNCIONES PARA TABLA MAESTRA NOTIFICACIONES SMS 



    ' ###############################################
    ' ###############################################
    ' #####PARAMETRIZACION DE NOTIFICACIONES SMS#####
    ' ###############################################
    ' ###############################################

    <WebMethod(Description:="Crea o Actualiza un Registro de Parametrizaciones para envio de notificaciones SMS")> _
    Public Function CreateUpdateParametrizacionNotificacionesSMS(ByVal DatosNotificacion As DataSet, ByVal IdUsuario As String) As String
        ' Synchronizes the SMS notification table with the client's DataSet in two passes over one
        ' open connection. First, each stored phone that is missing from the first table of
        ' DatosNotificacion is deleted. Then every row not marked Deleted is sent to the
        ' insert-or-update procedure. Success yields "SUCCESSFULL"; any exception yields its
        ' message instead, so callers must check the returned string rather than catch errors. No
        ' transaction wraps the passes, so deletions already executed stay in place if a later
        ' upsert fails.
        Dim SqlConn As New SqlClient.SqlConnection
        Try
            Dim cmd As New SqlClient.SqlCommand
            Dim DatosBorrar As New DataSet
            SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = SqlConn
            cmd.Connection.Open()
            ' Primer borro los registros que el usuario pueda haber borrado en el dataset
            Try
                ' The current phone list comes from GetNumerosNotificacionSMSAll; only its first
                ' table and that table's Telefono column are read here.
                DatosBorrar = GetNumerosNotificacionSMSAll()
                If DatosBorrar.Tables(0).Rows.Count > 0 Then
                    For j As Integer = 0 To DatosBorrar.Tables(0).Rows.Count - 1
                        ' Builds one filter per stored phone; for example, Telefono 5551234 gives
                        ' "Telefono = '5551234'". DataTable.Select by default searches only
                        ' current rows, so a row the client marked Deleted in the DataSet does not
                        ' match, and its phone falls into the delete branch.
                        Dim drs As DataRow() = DatosNotificacion.Tables(0).Select("Telefono = '" & DatosBorrar.Tables(0).Rows(j)("Telefono") & "'")
                        ' A match means the phone is still wanted, so nothing is done now and the
                        ' row is left for the upsert pass.
                        If drs.Count > 0 Then

                        Else
                            'Borro el Renglon si no lo encuentro en el dataset
                            cmd.CommandText = "NORVALOR_NOTIFICACIONES_SMS_DeleteSMS"
                            cmd.CommandType = CommandType.StoredProcedure
                            ' The parameter is added inside the loop and cleared right after
                            ' execution, so each delete carries exactly one @Telefono; without the
                            ' Clear, the next pass would add a second parameter with the same
                            ' name.
                            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
                            cmd.Parameters("@Telefono").Value = DatosBorrar.Tables(0).Rows(j)("Telefono")
                            cmd.ExecuteNonQuery()
                            cmd.Parameters.Clear()
                        End If
                    Next
                    ' Leaves the command with no parameters before the upsert pass declares its
                    ' own set.
                    cmd.Parameters.Clear()
                End If
            Catch ex As Exception
                ' Clears the parameters before rethrowing; the outer Catch then turns the
                ' exception into the returned message.
                cmd.Parameters.Clear()
                Throw
            End Try

            ' The same command and open connection are reused here; the eleven parameters are
            ' declared once and only their values change for each row.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateNOTIFICACIONES_SMS"
            cmd.Parameters.Add("@Nombre", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ClaveDescuentoMayorParametrizado", SqlDbType.Bit)
            cmd.Parameters.Add("@PagoEnOM", SqlDbType.Bit)
            cmd.Parameters.Add("@FacturacionconDescuento", SqlDbType.Bit)
            cmd.Parameters.Add("@CambiodePrecio", SqlDbType.Bit)
            cmd.Parameters.Add("@FacturacionenNegativo", SqlDbType.Bit)
            cmd.Parameters.Add("@InicioSesionGerente", SqlDbType.Bit)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            ' Rows are sent in table order, one ExecuteNonQuery each; an empty table sends nothing
            ' and still returns "SUCCESSFULL".
            For i As Integer = 0 To DatosNotificacion.Tables(0).Rows.Count - 1
                ' Deleted rows are skipped because their current values cannot be read, and their
                ' phones were already removed in the first pass.
                If DatosNotificacion.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@Nombre").Value = DatosNotificacion.Tables(0).Rows(i)("Nombre")
                    cmd.Parameters("@Telefono").Value = DatosNotificacion.Tables(0).Rows(i)("Telefono")
                    cmd.Parameters("@ClaveDescuentoMayorParametrizado").Value = DatosNotificacion.Tables(0).Rows(i)("ClaveDescuentoMayorParametrizado")
                    cmd.Parameters("@PagoEnOM").Value = DatosNotificacion.Tables(0).Rows(i)("PagoEnOM")
                    cmd.Parameters("@FacturacionconDescuento").Value = DatosNotificacion.Tables(0).Rows(i)("FacturacionconDescuento")
                    cmd.Parameters("@CambiodePrecio").Value = DatosNotificacion.Tables(0).Rows(i)("CambiodePrecio")
                    cmd.Parameters("@FacturacionenNegativo").Value = DatosNotificacion.Tables(0).Rows(i)("FacturacionenNegativo")
                    cmd.Parameters("@InicioSesionGerente").Value = DatosNotificacion.Tables(0).Rows(i)("InicioSesionGerente")
                    ' FechaCreacion receives only today's date, while FechaModificacion gets the
                    ' full timestamp; both are sent on every call, whether the procedure inserts
                    ' or updates.
                    cmd.Parameters("@FechaCreacion").Value = DateTime.Today
                    cmd.Parameters("@FechaModificacion").Value = DateTime.Now
                    ' IdUsuario is stamped on each upserted row as the user who made the change.
                    cmd.Parameters("@Usuario").Value = IdUsuario
                    cmd.ExecuteNonQuery()
                End If
            Next
            ' On the success path the parameters are cleared and the connection closed here; on
            ' failure the Catch closes the connection instead.
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Runs for any failure, including failures after some rows were already deleted or
            ' written.
            SqlConn.Close()
            Return ex.Message
        End Try
    End Function

    'FIN DE FUCIONES PARA TABLA MAESTRA NOTIFICACIONES SMS 

    <WebMethod(Description:="Devuelve Booleano indicando si 'UserID' tiene acceso a 'Window'")> _
    Public Function HasAccess(ByVal UserID As String, ByVal Window As String) As Boolean
        ' Grants access in two steps. SPGetUsersByIDHasAccess must return at least one row for
        ' UserID. Then SPGetUsersSecurityByIDHasAccess, given UserID as @nivel together with
        ' Window, must return a first row whose second column equals True. When the user is
        ' unknown or no security row exists, execution reaches End Function without a Return, and
        ' the method yields False, the default for Boolean.
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd1 As New SqlClient.SqlCommand
        Dim cmd2 As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd1.Connection = SqlConn
        cmd1.CommandText = "SPGetUsersByIDHasAccess"
        cmd1.CommandType = CommandType.StoredProcedure
        cmd1.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = UserID
        adp.SelectCommand = cmd1
        ' Fill opens the closed connection itself and closes it again afterwards, so no explicit
        ' Open is needed.
        adp.Fill(ds)
        ' Only the presence of a user row matters here; its contents are never read.
        If ds.Tables(0).Rows.Count > 0 Then
            cmd2.Connection = SqlConn
            cmd2.CommandText = "SPGetUsersSecurityByIDHasAccess"
            cmd2.CommandType = CommandType.StoredProcedure
            ' The user id is passed as @nivel; how that value is matched is up to the procedure.
            cmd2.Parameters.Add("@nivel", SqlDbType.NVarChar).Value = UserID
            cmd2.Parameters.Add("@Window", SqlDbType.NVarChar).Value = Window
            adp.SelectCommand = cmd2
            adp.Fill(ds2)
            If ds2.Tables(0).Rows.Count > 0 Then
                ' Item(1) is compared late-bound to True, so the column must hold a value that
                ' converts to Boolean.
                If ds2.Tables(0).Rows(0).Item(1) = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        ' Reached only on the paths that found no security row; cmd1 and cmd2 share SqlConn.
        cmd1.Connection.Close()
        cmd1.Connection.Dispose()
        ' cmd2.Connection is assigned only when the user was found, so it is Nothing when the
        ' first query returned no rows.
        If cmd2.Connection IsNot Nothing Then
            cmd2.Connection.Close()
            cmd2.Connection.Dispose()
        End If
    End Function

    <WebMethod(Description:="Devuelve Booleano indicando si 'UserID' tiene acceso a 'Window'")> _
    Public Function HasAccessFRONT(ByVal UserID As String, ByVal Window As String) As Boolean
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd1 As New SqlClient.SqlCommand
        Dim cmd2 As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd2.Connection = SqlConn
        cmd2.CommandText = "SPGetUsersSecurityByIDHasAccessFRONT"
        cmd2.CommandType = CommandType.StoredProcedure
        cmd2.Parameters.Add("@nivel", SqlDbType.NVarChar).Value = UserID
        cmd2.Parameters.Add("@Window", SqlDbType.NVarChar).Value = Window
        adp.SelectCommand = cmd2
        adp.Fill(ds2)
        If ds2.Tables(0).Rows.Count > 0 Then
            If ds2.Tables(0).Rows(0).Item(1) = True Then
                Return True
            Else
                Return False
            End If
        Else
            cmd2.Connection.Close()
            cmd2.Connection.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Returns the rows of SPGetClassSecurityDistinct unchanged; Fill opens and closes the
    ''' connection itself, so the later Close acts on an already closed connection before it is
    ''' disposed.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los Id de Autorizaciones que tienen seguridad configurada sin duplicados")> _
    Public Function GetClassSecurityDistinct() As DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "SPGetClassSecurityDistinct"
        cmd.CommandType = CommandType.StoredProcedure
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns whatever NORVALOR_USUARIOS_SelectRow yields for one Id_Usuario; the row count is not
    ''' checked here, so callers must inspect it themselves.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Usuarios, Recibe como Parametro el Id de usuario")> _
    Public Function GetUsuariosSelect(ByVal Id_Usuario As String) As System.Data.DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "NORVALOR_USUARIOS_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Niveles de  Usuarios, Recibe como Parametro el Id de usuario")> _
    Public Function GetNivelUsuariosSelect(ByVal Id_Usuario As String) As System.Data.DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "NORVALOR_SEGURIDAD_NIVEL_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Looks users up by the password value alone through sp_NORVALOR_USUARIOS_SelectRow; no user
    ''' id is sent, so the procedure alone decides which rows match.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Usuarios, Recibe como Parametro el Password del usuario")> _
    Public Function GetUsuariosSelectPassword(ByVal Password1 As String) As System.Data.DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "sp_NORVALOR_USUARIOS_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Password1", SqlDbType.NVarChar).Value = Password1
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Sends all eleven user fields to one insert-or-update procedure, which chooses between insert
    ''' and update. The result is "SUCCESSFULL" when ExecuteNonQuery reports at least one affected
    ''' row, "UNSUCCESSFULL" when it reports zero or less (it reports -1 when the procedure turns
    ''' off row counts with SET NOCOUNT ON), or the exception message on failure.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Usuarios")> _
    Public Function CreateUpdateUsuarios(ByVal Id_usuario As String, ByVal Nombre As String, ByVal Telefono As String, ByVal Correo_Electronico As String, ByVal Password1 As String, ByVal Bloqueado As Boolean, ByVal Nivel As String, ByVal NomVenSap As String, ByVal CodVenSap As String, ByVal AutorizaTrans As Boolean, ByVal ModificaPermiso As Boolean) As String
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim row As Integer
        Try
            SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = SqlConn
            cmd.CommandText = "sp_NORVALOR_USUARIOS_InsertOrUpdateUsuarios"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_usuario
            cmd.Parameters.Add("@Nombre", SqlDbType.NVarChar).Value = Nombre
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            cmd.Parameters.Add("@Correo_Electronico", SqlDbType.NVarChar).Value = Correo_Electronico
            cmd.Parameters.Add("@Password1", SqlDbType.NVarChar).Value = Password1
            cmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = Bloqueado
            cmd.Parameters.Add("@Nivel", SqlDbType.NVarChar).Value = Nivel
            cmd.Parameters.Add("@NomVenSap", SqlDbType.NVarChar).Value = NomVenSap
            cmd.Parameters.Add("@CodVenSap", SqlDbType.NVarChar).Value = CodVenSap
            cmd.Parameters.Add("@AutorizaTrans", SqlDbType.Bit).Value = AutorizaTrans
            cmd.Parameters.Add("@ModificaPermiso", SqlDbType.Bit).Value = ModificaPermiso
            ' Opened explicitly because ExecuteNonQuery, unlike Fill, needs an open connection.
            cmd.Connection.Open()
            row = cmd.ExecuteNonQuery()
            ' For example, an update that touches one row returns 1 and leads to "SUCCESSFULL".
            If row > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Disposing also closes the connection if Open had succeeded before the failure.
            SqlConn.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Upserts a level record with its Jerarquia number and ModificaPermiso flag. It keeps the same
    ''' return contract as CreateUpdateUsuarios: "SUCCESSFULL", "UNSUCCESSFULL" or the exception
    ''' message.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Niveles de Usuarios")> _
    Public Function CreateUpdateNivelUsuarios(ByVal Id_usuario As String, ByVal Jerarquia As Integer, ByVal ModificaPermiso As Boolean) As String
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim row As Integer
        Try
            SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = SqlConn
            cmd.CommandText = "sp_NORVALOR_SEGURIDAD_NIVEL_InsertOrUpdateNivelUsuario"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_usuario
            cmd.Parameters.Add("@Jerarquia", SqlDbType.Int).Value = Jerarquia
            cmd.Parameters.Add("@ModificaPermiso", SqlDbType.Bit).Value = ModificaPermiso
            cmd.Connection.Open()
            row = cmd.ExecuteNonQuery()
            If row > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            SqlConn.Dispose()
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Deletes one user by Id_Usuario. An id that matches nothing gives zero affected rows and so
    ''' returns "UNSUCCESSFULL" rather than an error, as long as the procedure reports its row
    ''' count.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Usuarios")> _
    Public Function DeleteUsuarios(ByVal Id_Usuario As String) As String
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim row As Integer
        Try
            SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = SqlConn
            cmd.CommandText = "sp_NORVALOR_USUARIOS_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
            cmd.Connection.Open()
            row = cmd.ExecuteNonQuery()
            If row > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            SqlConn.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Applies the same deletion contract to the level table: at least one affected row gives
    ''' "SUCCESSFULL", zero or -1 gives "UNSUCCESSFULL", and an exception gives its message.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de Niveles de Usuarios")> _
    Public Function DeleteNivelUsuarios(ByVal Id_Usuario As String) As String
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim row As Integer
        Try
            SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = SqlConn
            cmd.CommandText = "sp_NORVALOR_SEGURIDAD_NIVEL_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
            cmd.Connection.Open()
            row = cmd.ExecuteNonQuery()
            If row > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            SqlConn.Dispose()
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns True when the first cell of the first row returned by
    ''' NORVALOR_USUARIOS_ExisteNivelUsuarioAsignado is greater than zero; for example, 3 gives True
    ''' and 0 gives False. The procedure must return at least one row, because Rows(0) on an empty
    ''' table throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve un booleano si el nivel se encuentra asignado a un usuario")> _
    Public Function GetNivelUsuariosAsignado(ByVal Id_Usuario As String) As Boolean
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "NORVALOR_USUARIOS_ExisteNivelUsuarioAsignado"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
        ' Because the connection is opened here, Fill leaves it open, so the Finally block is what
        ' closes it, even when Fill throws.
        cmd.Connection.Open()
        adp.SelectCommand = cmd
        Try
            adp.Fill(ds)
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
        ' The cell is compared late-bound with 0, so it must hold a value that converts to a
        ' number.
        If ds.Tables(0).Rows(0).Item(0) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the full result of sp_NORVALOR_USUARIOS_SelectAll unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Id_Usuario,Nombre de la Tabla Maestra Usuarios")> _
    Public Function GetUsuariosAll() As DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "sp_NORVALOR_USUARIOS_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the full result of sp_NORVALOR_SEGURIDAD_NIVEL_SelectAll unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los Niveles de usuario de la Tabla Maestra de Niveles de Seguridad")> _
    Public Function GetNivelUsuariosAll() As DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "sp_NORVALOR_SEGURIDAD_NIVEL_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns True when SPGetUserLevelBoolFRONT yields any row for userid, whatever that row
    ''' contains; an empty first table gives False.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano con informacion de una autorización si existe o no")> _
    Public Function GetuserlevelboolFRONT(ByVal userid As String) As Boolean
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "SPGetUserLevelBoolFRONT"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@userid", SqlDbType.NVarChar).Value = userid
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        If ds.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs the same row-existence test against the BACKOFFICE procedure, so this method and
    ''' GetuserlevelboolFRONT differ only in which procedure decides.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano con informacion de una autorización si existe o no")> _
    Public Function GetuserlevelboolBackOffice(ByVal userid As String) As Boolean
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "SPGetUserLevelBoolBACKOFFICE"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@userid", SqlDbType.NVarChar).Value = userid
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        If ds.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the FRONT security rows for UserID; unlike most methods here, the parameter is sent
    ''' as VarChar rather than NVarChar.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la Autorizaciones de Usuario")> _
    Public Function GetUserSecurityFront(ByVal UserID As String) As DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "SPGetUsersSecurityFRONT"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = UserID
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Works like GetUserSecurityFront but calls the BACKOFFICE procedure, again with a VarChar
    ''' parameter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la Autorizaciones de Usuario")> _
    Public Function GetUserSecurityBackOffice(ByVal UserID As String) As DataSet
        Dim SqlConn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        SqlConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = SqlConn
        cmd.CommandText = "SPGetUsersSecurityBACKOFFICE"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = UserID
        adp.SelectCommand = cmd
        adp.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

End Class
