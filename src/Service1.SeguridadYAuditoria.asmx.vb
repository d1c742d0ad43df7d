Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports Newtonsoft.Json
Imports System.Data.OracleClient


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "FRONT OFFICE"

    ''' <summary>
    ''' Applies a batch of front-office permission changes. Only the first table of Cambios is read,
    ''' and it must have UserID, WindowName and Mark columns. Rows are sent one at a time on one
    ''' open connection with no transaction. If row 3 of 5 fails, rows 1 and 2 stay written, the
    ''' rest are not sent, and the exception message is returned instead of "1".
    ''' </summary>
    <WebMethod(Description:="Guarda Seguridad Autorizaciones recibiendo como parametro DataSet con los cambios")> _
    Public Function SaveUserSecurityFRONT(ByVal Cambios As DataSet) As String
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        Dim Index As Integer = 0
        Try
            cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdTrab.Connection = cnTrab
            cmdTrab.Connection.Open()
            ' The three parameters are created once outside the loop, and only their values change
            ' per row; adding them inside the loop would pile up duplicate parameters on the
            ' command.
            cmdTrab.Parameters.Add("@UserID", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@WindowName", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@Mark", SqlDbType.Bit)

            For Index = 0 To Cambios.Tables(0).Rows.Count - 1
                ' Deleted rows are skipped because reading fields of a row in the Deleted state
                ' throws. A deletion in the client's table therefore removes nothing on the
                ' server.
                If Cambios.Tables(0).Rows(Index).RowState <> DataRowState.Deleted Then
                    cmdTrab.Parameters("@UserID").Value = Cambios.Tables(0).Rows(Index).Item("UserID")
                    cmdTrab.Parameters("@WindowName").Value = Cambios.Tables(0).Rows(Index).Item("WindowName")
                    cmdTrab.Parameters("@Mark").Value = Cambios.Tables(0).Rows(Index).Item("Mark")
                    cmdTrab.CommandText = "NORVALOR_InsertOrUpdate_SecurityFront"
                    cmdTrab.CommandType = System.Data.CommandType.StoredProcedure
                    cmdTrab.ExecuteNonQuery()
                End If
            Next
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
            ' "1" means every non-deleted row was sent. A first table with no rows also returns
            ' "1" without running the procedure.
            Return "1"
        Catch ex As Exception
            ' A missing first table or column, or a failing row, ends up here; the connection is
            ' disposed and rows already executed are not undone.
            cnTrab.Dispose()
            Return ex.Message
        End Try
    End Function

#End Region
#Region "BACK OFFICE"

    ''' <summary>
    ''' Back-office counterpart of SaveUserSecurityFRONT, with identical columns, loop, skipping of
    ''' deleted rows and return values. It differs only in the procedure run for each row.
    ''' </summary>
    <WebMethod(Description:="Guarda Seguridad Autorizaciones recibiendo como parametro DataSet con los cambios")> _
    Public Function SaveUserSecurityBACKOFFICE(ByVal Cambios As DataSet) As String
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        Dim Index As Integer = 0
        Try
            cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdTrab.Connection = cnTrab
            cmdTrab.Connection.Open()
            cmdTrab.Parameters.Add("@UserID", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@WindowName", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@Mark", SqlDbType.Bit)

            For Index = 0 To Cambios.Tables(0).Rows.Count - 1
                If Cambios.Tables(0).Rows(Index).RowState <> DataRowState.Deleted Then
                    cmdTrab.Parameters("@UserID").Value = Cambios.Tables(0).Rows(Index).Item("UserID")
                    cmdTrab.Parameters("@WindowName").Value = Cambios.Tables(0).Rows(Index).Item("WindowName")
                    cmdTrab.Parameters("@Mark").Value = Cambios.Tables(0).Rows(Index).Item("Mark")
                    cmdTrab.CommandText = "NORVALOR_InsertOrUpdate_SecurityBackofice"
                    cmdTrab.CommandType = System.Data.CommandType.StoredProcedure
                    cmdTrab.ExecuteNonQuery()
                End If
            Next
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
            Return "1"
        Catch ex As Exception
            cnTrab.Dispose()
            Return ex.Message
        End Try
    End Function

#End Region
#Region "COMO NIVELES"

    ''' <summary>
    ''' Returns the user-level rows of the parameterless procedure as they come. Fill opens and
    ''' closes the connection, and database errors are not caught.
    ''' </summary>
    <WebMethod(Description:="Devuelve dataset con informacion de un usuario y su autorización")> _
    Public Function Getuserlevels() As DataSet

        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet

        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPGetUserLevels"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt
        
    End Function

    ''' <summary>
    ''' Follows the same pattern as Getuserlevels, against the system user-level procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve dataset con informacion de un usuario y su autorización")> _
    Public Function GetSystem_userlevels() As DataSet

        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet

        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPGetSystem_UserLevels"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt

    End Function

    ''' <summary>
    ''' Looks up by the value passed as Pass alone. The method returns the DataSet and makes no
    ''' yes-or-no decision itself, so whether a match exists is read from the returned tables. The
    ''' connection is opened before Fill, so Fill leaves it open, and the Finally block closes it
    ''' even when Fill throws; the exception then continues to the caller. A failure while opening
    ''' happens before the Try and also reaches the caller.
    ''' </summary>
    <WebMethod(Description:="Recibe ID de Usuario y Devuelve Dataset si existe o no")> _
    Public Function Login(ByVal Pass As String) As DataSet
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPLogin"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        cmdTrab.Parameters.Add("@Pass", SqlDbType.NVarChar).Value = Pass
        cmdTrab.Connection.Open()
        da.SelectCommand = cmdTrab
        Try
            da.Fill(dt)
        Finally
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
        End Try
        Return dt
    End Function

    <WebMethod(Description:="Recibe ID de Usuario y Devuelve Dataset si existe o no")> _
    Public Function ValidaClave(ByVal Pass As String, ByVal Usuario As String) As DataSet
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPValidaClave"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        cmdTrab.Parameters.Add("@pass", SqlDbType.NVarChar).Value = Pass
        cmdTrab.Parameters.Add("@IdUsuario", SqlDbType.NVarChar).Value = Usuario
        cmdTrab.Connection.Open()
        da.SelectCommand = cmdTrab
        Try
            da.Fill(dt)
        Finally
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns the permissions for one user.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la Autorizaciones de Usuario")> _
    Public Function GetUserSecurity(ByVal UserID As String) As DataSet
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPGetUsersSecurity"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        ' The identifier is bound as VarChar rather than the NVarChar used elsewhere in these
        ' files, so it reaches the procedure as a non-Unicode string.
        cmdTrab.Parameters.Add("@UserID", SqlDbType.VarChar).Value = UserID
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Turns the level lookup into a boolean: True when the first returned table has at least one
    ''' row, False when it is empty. A procedure that returns no result set at all makes Tables(0)
    ''' throw, and that error reaches the caller as a SOAP fault rather than as False.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano con informacion de una autorización si existe o no")> _
    Public Function Getuserlevelbool(ByVal userid As String) As Boolean

        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet

        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPGetUserLevelBool"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        cmdTrab.Parameters.Add("@userid", SqlDbType.NVarChar).Value = userid
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        If dt.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    <WebMethod(Description:="Guarda Seguridad Autorizaciones recibiendo como parametro DataSet con los cambios")> _
    Public Function SaveUserSecurity(ByVal Cambios As DataSet) As String
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        Dim Index As Integer = 0
        Try
            cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdTrab.Connection = cnTrab
            cmdTrab.Connection.Open()
            cmdTrab.Parameters.Add("@UserID", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@WindowName", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@Mark", SqlDbType.Bit)

            For Index = 0 To Cambios.Tables(0).Rows.Count - 1
                If Cambios.Tables(0).Rows(Index).RowState <> DataRowState.Deleted Then
                    cmdTrab.Parameters("@UserID").Value = Cambios.Tables(0).Rows(Index).Item("UserID")
                    cmdTrab.Parameters("@WindowName").Value = Cambios.Tables(0).Rows(Index).Item("WindowName")
                    cmdTrab.Parameters("@Mark").Value = Cambios.Tables(0).Rows(Index).Item("Mark")
                    cmdTrab.CommandText = "NORVALOR_InsertOrUpdate_SecurityBackoficeAssigned"
                    cmdTrab.CommandType = System.Data.CommandType.StoredProcedure
                    cmdTrab.ExecuteNonQuery()
                End If
            Next
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
            Return "1"
        Catch ex As Exception
            cnTrab.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Performs a row-by-row save through the general security procedure. Its success text is the
    ''' literal SUSSESFULL, which differs from both the "1" and the SUCCESSFULL used by neighbouring
    ''' methods, so callers must match this exact spelling.
    ''' </summary>
    <WebMethod(Description:="Guarda Seguridad Autorizaciones recibiendo como parametro DataSet con los cambios")> _
    Public Function SaveUserSecurityNivel(ByVal Cambios As DataSet) As String
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        Dim Index As Integer = 0
        Try
            cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdTrab.Connection = cnTrab
            cmdTrab.Connection.Open()
            cmdTrab.Parameters.Add("@UserID", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@WindowName", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@Mark", SqlDbType.Bit)

            For Index = 0 To Cambios.Tables(0).Rows.Count - 1
                If Cambios.Tables(0).Rows(Index).RowState <> DataRowState.Deleted Then
                    cmdTrab.Parameters("@UserID").Value = Cambios.Tables(0).Rows(Index).Item("UserID")
                    cmdTrab.Parameters("@WindowName").Value = Cambios.Tables(0).Rows(Index).Item("WindowName")
                    cmdTrab.Parameters("@Mark").Value = Cambios.Tables(0).Rows(Index).Item("Mark")
                    cmdTrab.CommandText = "NORVALOR_InsertOrUpdate_Security"
                    cmdTrab.CommandType = System.Data.CommandType.StoredProcedure
                    cmdTrab.ExecuteNonQuery()
                End If
            Next
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
            Return "SUSSESFULL"
        Catch ex As Exception
            cnTrab.Dispose()
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Guarda Seguridad Autorizaciones recibiendo como parametro DataSet con los cambios")> _
    Public Function SaveUserSecurityBackoficeAssigned(ByVal Cambios As DataSet) As String
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        Dim Index As Integer = 0
        Try
            cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdTrab.Connection = cnTrab
            cmdTrab.Connection.Open()
            cmdTrab.Parameters.Add("@UserID", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@WindowName", SqlDbType.NVarChar)
            cmdTrab.Parameters.Add("@assigned", SqlDbType.Bit)

            For Index = 0 To Cambios.Tables(0).Rows.Count - 1
                If Cambios.Tables(0).Rows(Index).RowState <> DataRowState.Deleted Then
                    cmdTrab.Parameters("@UserID").Value = Cambios.Tables(0).Rows(Index).Item("UserID")
                    cmdTrab.Parameters("@WindowName").Value = Cambios.Tables(0).Rows(Index).Item("WindowName")
                    ' The source column is still named Mark even though the procedure parameter is
                    ' @assigned, so the incoming table keeps the same layout as for the other
                    ' savers.
                    cmdTrab.Parameters("@assigned").Value = Cambios.Tables(0).Rows(Index).Item("Mark")
                    cmdTrab.CommandText = "NORVALOR_InsertOrUpdate_SecurityBackoficeAssigned"
                    cmdTrab.CommandType = System.Data.CommandType.StoredProcedure
                    cmdTrab.ExecuteNonQuery()
                End If
            Next
            cmdTrab.Connection.Close()
            cmdTrab.Connection.Dispose()
            Return "SUSSESFULL"
        Catch ex As Exception
            cnTrab.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the user-master security lookup finds at least one row for userid, and
    ''' False when the first table is empty. Nothing beyond that row count is interpreted.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano con informacion de una autorización si existe o no en el maestro de usuarios")> _
    Public Function GetAutorizacionesBool(ByVal userid As String) As Boolean

        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet

        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "sp_NORVALOR_USUARIOS_SelectRowSeguridad"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        cmdTrab.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = userid
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        If dt.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    <WebMethod(Description:="Elimina un Elemento del Modulo de Autorizaciones")> _
    Public Function DeleteAutorizaciones(ByVal Autorizacion As String) As String
        Try
            Dim Conexion As New SqlConnection
            Dim Comm As New SqlCommand
            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comm.Connection = Conexion
            Comm.CommandText = "sp_NORVALOR_SEGURIDAD_DeleteRow"
            Comm.CommandType = CommandType.StoredProcedure
            Comm.Parameters.Add("@UserId", SqlDbType.NVarChar).Value = Autorizacion
            Comm.Connection.Open()
            Dim resultado As Integer
            Try
                resultado = Comm.ExecuteNonQuery
            Finally
                Conexion.Dispose()
            End Try
            If resultado > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Devuelve DataSet con la Autorizaciones de Usuario")> _
    Public Function GetModulosSecurity(ByVal ID_APP As String) As DataSet
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "SPGetModulosSecurity"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        cmdTrab.Parameters.Add("@Id_App", SqlDbType.NVarChar).Value = ID_APP
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt
    End Function

#End Region
#Region "AUDITORIA"

    ''' <summary>
    ''' Inserts one audit entry using the date the caller supplies, unlike the vault audit, which
    ''' stamps the server clock. Otherwise the usual SUCCESSFULL or UNSUCCESSFULL follows from the
    ''' row count.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la Tabla de Auditoria")> _
    Public Function CreateAuditoria(ByVal IdUsuario As String, ByVal Fecha As Date, ByVal Modulo As String, ByVal Accion As String, ByVal TipoAccion As String, ByVal AprobadoPor As String) As String
        Try
            Dim Conexion As New SqlConnection
            Dim Comm As New SqlCommand
            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comm.Connection = Conexion
            Comm.CommandText = "sp_NORVALOR_USUARIOS_InsertAuditoria"
            Comm.CommandType = CommandType.StoredProcedure
            Comm.Parameters.Add("@IdUsuario", SqlDbType.NVarChar).Value = IdUsuario
            Comm.Parameters.Add("@Fecha", SqlDbType.Date).Value = Fecha
            Comm.Parameters.Add("@Modulo", SqlDbType.NVarChar).Value = Modulo
            Comm.Parameters.Add("@Accion", SqlDbType.NVarChar).Value = Accion
            Comm.Parameters.Add("@TipoAccion", SqlDbType.NVarChar).Value = TipoAccion
            Comm.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar).Value = AprobadoPor
            Comm.Connection.Open()
            Dim resultado As Integer
            Try
                resultado = Comm.ExecuteNonQuery
            Catch
                Conexion.Dispose()
                Throw
            End Try
            If resultado > 0 Then
                Comm.Parameters.Clear()
                Comm.Connection.Close()
                Comm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Comm.Parameters.Clear()
                Comm.Connection.Close()
                Comm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Despite the attribute text, this records an inventory shortfall rather than an audit entry,
    ''' sending branch, warehouse, item, quantity, stock and difference as given. Diferencia is not
    ''' computed here: with Cantidad 10 and Existencia 7, the caller must pass 3 itself. Results
    ''' follow the same three-way string pattern, with the same dispose-and-rethrow handling around
    ''' the execution.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la Tabla de Auditoria")> _
    Public Function CrearInsuficiencia(ByVal IdSucursal As String, ByVal Sucursal As String, ByVal Almacen As String, ByVal Articulo As String, ByVal Descripcion As String, ByVal Cantidad As Decimal, ByVal Existencia As Decimal, ByVal Diferencia As Decimal, ByVal Fecha As Date) As String
        Try
            Dim Conexion As New SqlConnection
            Dim Comm As New SqlCommand
            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comm.Connection = Conexion
            Comm.CommandText = "sp_NORVALOR_SAP_INSUFICIENCIA_Insert"
            Comm.CommandType = CommandType.StoredProcedure
            Comm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
            Comm.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
            Comm.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
            Comm.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
            Comm.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            Comm.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            Comm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            Comm.Parameters.Add("@Diferencia", SqlDbType.Decimal).Value = Diferencia
            Comm.Parameters.Add("@Fecha", SqlDbType.Date).Value = Fecha
            Comm.Connection.Open()
            Dim resultado As Integer
            Try
                resultado = Comm.ExecuteNonQuery
            Catch
                Conexion.Dispose()
                Throw
            End Try
            If resultado > 0 Then
                Comm.Parameters.Clear()
                Comm.Connection.Close()
                Comm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Comm.Parameters.Clear()
                Comm.Connection.Close()
                Comm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns audit rows for a date range and an action type. The procedure decides how the bounds
    ''' and the action filter are applied; the method only forwards them.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la auditoria del sistema")> _
    Public Function GetAuditoriaSistema(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal TipoAccion As String) As Data.DataSet

        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet

        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "sp_NORVALOR_AUDITORIA_SelectRow"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        ' Both dates go as SqlDbType.Date, so only their calendar days are sent and any time part
        ' of FechaInicio or FechaFin is dropped.
        cmdTrab.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmdTrab.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        cmdTrab.Parameters.Add("@TipoAccion", SqlDbType.NVarChar).Value = TipoAccion
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt

    End Function

    ''' <summary>
    ''' Performs a parameterless read of the recorded action types. Fill opens and closes the
    ''' connection, and errors are not trapped.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipo de accion registradas en la auditoria del sistema")> _
    Public Function GetAuditoriaSistemaTipoAccionALL() As Data.DataSet

        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet

        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "sp_NORVALOR_AUDITORIA_SelectTipoAccion"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt

    End Function

#End Region
#Region "NUMERADOR"

    ''' <summary>
    ''' Loads one invoice by number and till code. The procedure must return at least three result
    ''' sets, because the lines below rename them in order so callers can address them by name.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasFacturasByCodigo(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet
        Dim cnTrab As New SqlConnection
        Dim cmdTrab As New Data.SqlClient.SqlCommand
        Dim cmdTrab2 As New Data.SqlClient.SqlCommand
        Dim da As New Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataSet
        cnTrab.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdTrab.Connection = cnTrab
        cmdTrab.CommandText = "sp_NORVALOR_FACTURA_SelectRow"
        cmdTrab.CommandType = Data.CommandType.StoredProcedure
        cmdTrab.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        cmdTrab.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        da.SelectCommand = cmdTrab
        da.Fill(dt)
        ' With fewer than three sets, one of these renamings throws and the caller gets a SOAP
        ' fault. Any sets beyond the third keep the default names Fill gave them.
        dt.Tables(0).TableName = "HDR"
        dt.Tables(1).TableName = "LINE"
        dt.Tables(2).TableName = "IMPUESTO"
        cmdTrab.Connection.Close()
        cmdTrab.Connection.Dispose()
        Return dt
    End Function

#End Region

End Class
