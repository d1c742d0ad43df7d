Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Exposes the stored procedure PORTAL_SALDODISPONIBLE_TOTAL as a SOAP operation. Each method
    ''' shown here follows the same steps: it builds a connection from a connection string held in
    ''' Globales, binds its arguments by name to a stored procedure, lets a SqlDataAdapter fill a
    ''' new DataSet, and returns that DataSet to the caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve El Saldo Disponible por FechaInicio, FechaFinal, TipoMoneda")> _
    Public Function GetSaldoDisponibleTotalMoneda(FechaInicio As DateTime, FechaFinal As DateTime, DescripMoneda As String) As DataSet
        ' The four objects are created for each call, so requests share no connection or command
        ' state.
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        ' Most methods read this _Sucursal connection string; only
        ' GetTablasBovedaHDRByCodigoConsolidado uses the other one.
        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        ' The command only references the connection here; nothing opens it yet, because Fill does
        ' that.
        cmd.Connection = con

        cmd.CommandText = "PORTAL_SALDODISPONIBLE_TOTAL"
        ' With CommandType.StoredProcedure, CommandText is taken as a procedure name and the
        ' parameters below bind by their @ names, so each name must match a parameter the
        ' procedure declares.
        cmd.CommandType = Data.CommandType.StoredProcedure

        ' SqlDbType.Date carries only the calendar day, so a DateTime at 18:45 is sent as that day
        ' with the time dropped. The range therefore covers whole days, unlike the DateTime
        ' parameters in the Inicio methods.
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        ' NVarChar is added without a size, so SqlClient sizes it from the string passed. If
        ' DescripMoneda is Nothing the Value stays null, which SqlClient treats as a parameter not
        ' supplied rather than as DBNull.
        cmd.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda

        da.SelectCommand = cmd
        ' Fill opens the closed connection, runs the procedure, adds one DataTable per result set
        ' (named Table, Table1 and so on), and closes the connection again. An exception from the
        ' procedure escapes the WebMethod, and ASMX returns it to the caller as a SOAP fault.
        da.Fill(dataset)

        ' Fill has already closed the connection it opened; Dispose then releases the
        ' SqlConnection object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' The DataSet is serialized into the SOAP response, so callers receive the tables exactly
        ' as the procedure shaped them.
        Return dataset
    End Function

    ''' <summary>
    ''' Uses the same call shape as GetSaldoDisponibleTotalMoneda with one extra filter, and runs
    ''' PORTAL_SALDODISPONIBLE_SUCURSALES instead.
    ''' </summary>
    <WebMethod(Description:="Devuelve El Saldo Disponible por FechaInicio, FechaFinal, TipoMoneda, IDSucursal")> _
    Public Function GetSaldoDisponibleSucursal(FechaInicio As DateTime, FechaFinal As DateTime, DescripMoneda As String, IDSucursal As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_SALDODISPONIBLE_SUCURSALES"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        ' The branch identifier is bound as NVarChar text, not as a number, so any leading zeros
        ' or spaces in the string reach the procedure unchanged.
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

        da.SelectCommand = cmd
        ' Because both saldo methods use Date parameters, the same two DateTime values sent to
        ' either one give the procedures identical day bounds.
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

#Region "Perfil de Usuario"

    ''' <summary>
    ''' PORTAL_INSERT_UPDATE_PERFIL decides inside the database whether to insert or update. This
    ''' method only forwards IdPerfil and the other fields, and returns whatever result set the
    ''' procedure selects, if any.
    ''' </summary>
    <WebMethod(Description:="Insert Or Update Perfiles de Usuarios")> _
    Public Function InsertOrUpdatePerfil(IdPerfil As Integer, PerfilUsuario As String, Accesos As String, FechaCreacion As DateTime, FechaModificacion As DateTime, Usuario As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INSERT_UPDATE_PERFIL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@IdPerfil", SqlDbType.Int).Value = IdPerfil
        cmd.Parameters.Add("@PerfilUsuario", SqlDbType.NVarChar).Value = PerfilUsuario
        ' Accesos travels as a single NVarChar value; no part of it is parsed or checked in this
        ' method.
        cmd.Parameters.Add("@Accesos", SqlDbType.NVarChar).Value = Accesos
        ' Date is a Visual Basic keyword, so the enum member is written [Date] in brackets. It is
        ' the same SqlDbType.Date used elsewhere, and it likewise drops the time of day from both
        ' timestamps.
        cmd.Parameters.Add("@FechaCreacion", SqlDbType.[Date]).Value = FechaCreacion
        cmd.Parameters.Add("@FechaModificacion", SqlDbType.[Date]).Value = FechaModificacion
        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

        da.SelectCommand = cmd
        ' Fill still works for a write procedure: if the procedure selects nothing, the DataSet
        ' comes back with zero tables rather than failing.
        da.Fill(dataset)


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' The deletion happens entirely in PORTAL_ELIMINAR_PERFIL; the returned DataSet holds only
    ''' what that procedure selects.
    ''' </summary>
    <WebMethod(Description:="Eliminar Perfil")> _
    Public Function EliminarPerfil(IdPerfil As Integer) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_ELIMINAR_PERFIL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        ' IdPerfil is an Integer, so zero or a negative value is sent as it is; the procedure
        ' decides what happens for an id with no row.
        cmd.Parameters.Add("@IdPerfil", SqlDbType.Int).Value = IdPerfil

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' Takes no arguments, so the command runs with an empty Parameters collection.
    ''' </summary>
    <WebMethod(Description:="Todos los perfiles")> _
    Public Function GetPerfil() As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_PERFILES_ALL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' The DataSet is returned whatever it holds, so callers must check the table and row counts
    ''' themselves to detect an unknown IdPerfil.
    ''' </summary>
    <WebMethod(Description:="Obtener el registro por IdPerfil")>
    Public Function Get_Perfil_ById(IdPerfil As Integer) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_PERFIL_BY_ID"
        cmd.CommandType = Data.CommandType.StoredProcedure
        cmd.Parameters.Add("@IdPerfil", SqlDbType.Int).Value = IdPerfil

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function
#End Region


#Region "Usuarios Del sistema"
    ''' <summary>
    ''' Mirrors InsertOrUpdatePerfil for users, and PORTAL_INSERT_UPDATE_USUARIO decides whether to
    ''' insert or update. Perfil is sent here as text, while the profile methods in this class key
    ''' profiles by an Integer IdPerfil.
    ''' </summary>
    <WebMethod(Description:="Insert Or Update Perfiles de Usuarios")> _
    Public Function InsertOrUpdateUsuario(Id_Usuario As Integer, Usuario As String, Password As String, Perfil As String, FechaCreacion As DateTime, FechaModificacion As DateTime, UsuarioSistema As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INSERT_UPDATE_USUARIO"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@Id_Usuario", SqlDbType.Int).Value = Id_Usuario
        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
        ' Password is forwarded exactly as received; this method applies no transformation to it.
        cmd.Parameters.Add("@Password", SqlDbType.NVarChar).Value = Password
        cmd.Parameters.Add("@Perfil", SqlDbType.NVarChar).Value = Perfil
        cmd.Parameters.Add("@FechaCreacion", SqlDbType.[Date]).Value = FechaCreacion
        cmd.Parameters.Add("@FechaModificacion", SqlDbType.[Date]).Value = FechaModificacion
        ' UsuarioSistema and Usuario are separate parameters of the same type, so swapping them at
        ' a call site would still bind without any error.
        cmd.Parameters.Add("@UsuarioSistema", SqlDbType.NVarChar).Value = UsuarioSistema

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function


    ''' <summary>
    ''' Lists users through PORTAL_USUARIOS_ALL with no filter arguments.
    ''' </summary>
    <WebMethod(Description:="Todos los Usuarios")> _
    Public Function Get_Usuario_all() As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_USUARIOS_ALL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function
    <WebMethod(Description:="Eliminar Perfil")> _
 Public Function EliminarUsuario(IdUsuario As Integer) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_ELIMINAR_USUARIO"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@IdUsuario", SqlDbType.Int).Value = IdUsuario

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function
    <WebMethod(Description:="Obtener el registro por IdPerfil")> _
    Public Function Get_Usuario_ById(IdUsuario As Integer) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_USUARIO_BY_ID"
        cmd.CommandType = Data.CommandType.StoredProcedure
        cmd.Parameters.Add("@IdUsuario", SqlDbType.Int).Value = IdUsuario

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' Sends the name and password to PORTAL_LOGIN and returns its result unchanged. This method
    ''' makes no accept or reject decision, so the caller has to read the outcome from the returned
    ''' tables.
    ''' </summary>
    <WebMethod(Description:="validando si los usuarios existen")> _
    Public Function Get_Login(NombreUsuario As String, Password As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_LOGIN"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@NombreUsuario", SqlDbType.NVarChar).Value = NombreUsuario
        ' Both values are plain NVarChar sized from the strings, so matching rules such as case
        ' sensitivity come from the procedure and the database collation.
        cmd.Parameters.Add("@Password", SqlDbType.NVarChar).Value = Password

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

#End Region
    ''' <summary>
    ''' Returns dollar figures by branch over a date range. It uses Date parameters, so the time of
    ''' day is ignored exactly as in the saldo methods.
    ''' </summary>
    <WebMethod(Description:="Dolares global")> _
    Public Function GetDolaresGlobal(FechaInicio As DateTime, FechaFinal As DateTime, IDSucursal As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_DOLARES_BY_GLOBAL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' Takes the same three arguments as GetDolaresGlobal but runs PORTAL_TOTALDOLARES_GLOBAL, so
    ''' the two methods differ only in the procedure they call.
    ''' </summary>
    <WebMethod(Description:="Dolares global")> _
    Public Function GetTotalDolaresGlobal(FechaInicio As DateTime, FechaFinal As DateTime, IDSucursal As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_TOTALDOLARES_GLOBAL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' Adds a warehouse filter to GetUnidadesDisponiblesPorSucursal. Rango is a String here, while
    ''' GetAllInterfazInventarioPorGrupo takes it as an Integer.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades disponibles en todos los almacenes")> _
    Public Function GetUnidadesDisponiblesPorSucursal2(Rango As String, CodigoAlmacen As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_EXISTENCIA_ARTICULO_TODOS_ALMACENES2"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango
        ' The argument is named CodigoAlmacen but binds to @CodAlmacen; only the @ name has to
        ' match the procedure.
        cmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset

    End Function
    ''' <summary>
    ''' This single-argument version calls PORTAL_EXISTENCIA_ARTICULO_TODOS_ALMACENES without any
    ''' warehouse code.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades disponibles en todos los almacenes")> _
    Public Function GetUnidadesDisponiblesPorSucursal(Rango As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_EXISTENCIA_ARTICULO_TODOS_ALMACENES"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset

    End Function

    ''' <summary>
    ''' Adds ComentarioUSD to the date and branch filters used by the dollar methods and runs
    ''' PORTAL_TOTALDOLARES_POR_SUCURSAL.
    ''' </summary>
    <WebMethod(Description:="Cae en dolares por tienda en caso de no conseguir data en el campo TasaUSD")> _
    Public Function GetTotalDolaresPorTienda(FechaInicio As DateTime, FechaFinal As DateTime, IDSucursal As String, ComentarioUSD As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con

        cmd.CommandText = "PORTAL_TOTALDOLARES_POR_SUCURSAL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
        cmd.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar).Value = ComentarioUSD

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

#Region "Boveda"
    ''' <summary>
    ''' Returns a header and its lines together in one DataSet, selected by transaction number and
    ''' the EnviadoASAP flag.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura total TANTO HDR COMO LINE")>
    Public Function GetTablasBovedaHDRByCodigoConsolidado(NroTransaccion As String, EnviadoASAP As Boolean) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        ' This is the one method here that uses the connection string without the _Sucursal
        ' suffix, so it runs against a different configured connection from the other methods.
        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con

        cmd.CommandText = "sp_NORVALOR_BOVEDA_SelectRowConsolidado"
        cmd.CommandType = Data.CommandType.StoredProcedure
        cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        ' SqlDbType.Bit sends True as 1 and False as 0.
        cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP
        da.SelectCommand = cmd
        ' Fill names the result sets Table and Table1 by default, before they are renamed below.
        da.Fill(dataset)

        ' The renaming relies on the procedure returning at least two result sets, header first
        ' and lines second. With fewer than two, Tables(1) throws IndexOutOfRangeException before
        ' the DataSet is returned. Once renamed, callers can address the tables by the names HDR
        ' and LINE.
        dataset.Tables(0).TableName = "HDR"
        dataset.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset

    End Function
#End Region

#Region "Inicio Actual"
    ''' <summary>
    ''' Feeds the start screen from PORTAL_INTERFAZ_INICIO across all branches, and passes
    ''' ComentarioUSD through to the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve Toda la data de la interfaz de inicio")> _
    Public Function GetAllInterfazInicio(FechaInicio As DateTime, FechaFinal As DateTime, ComentarioUSD As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        ' CommandTimeout defaults to 30 seconds; 300 gives this procedure five minutes before
        ' SqlClient aborts it with a timeout exception. The connection timeout is separate and
        ' stays unchanged.
        cmd.CommandTimeout = 300
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INTERFAZ_INICIO"
        cmd.CommandType = Data.CommandType.StoredProcedure

        ' These parameters use SqlDbType.DateTime, so unlike the Date parameters of the saldo and
        ' dollar methods they keep the time of day: a FechaInicio at 08:00 and a FechaFinal at
        ' 20:00 reach the procedure with those times intact.
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar).Value = ComentarioUSD

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function


    ''' <summary>
    ''' A per-branch version of GetAllInterfazInicio that also takes a time window.
    ''' </summary>
    <WebMethod(Description:="Devuelve Toda la data de la interfaz de inicio")> _
    Public Function GetAllInterfazInicioPorSucursal(FechaInicio As DateTime, FechaFinal As DateTime, ComentarioUSD As String, IDSucursal As String, HoraInicio As String, HoraFinal As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.CommandTimeout = 300
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INTERFAZ_INICIO_POR_SUCURSAL"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar).Value = ComentarioUSD
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
        ' HoraInicio and HoraFinal are passed as text, separate from the DateTime bounds. No
        ' parsing or validation happens here, so a malformed time string reaches the procedure as
        ' it is.
        cmd.Parameters.Add("@HoraInicio", SqlDbType.NVarChar).Value = HoraInicio
        cmd.Parameters.Add("@HoraFinal", SqlDbType.NVarChar).Value = HoraFinal

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function

    ''' <summary>
    ''' Supplies inventory screen data for a date range, with the same five-minute timeout and
    ''' DateTime precision as the Inicio methods.
    ''' </summary>
    <WebMethod(Description:="Devuelve Toda la data de la interfaz de inventario")> _
    Public Function GetAllInterfazInventario(FechaInicio As DateTime, FechaFinal As DateTime) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.CommandTimeout = 300
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INTERFAZ_INVENTARIO"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function
#End Region

#Region "Interfaz Inventario Por Grupo"
    ''' <summary>
    ''' Narrows the inventory data by branch and group, and takes an Integer Rango in addition to
    ''' the date range.
    ''' </summary>
    <WebMethod(Description:="Devuelve Toda la data de la interfaz de inventario")> _
    Public Function GetAllInterfazInventarioPorGrupo(FechaInicio As DateTime, FechaFinal As DateTime, IdSucursal As String, IdGrupo As String, Rango As Integer) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.CommandTimeout = 300
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INTERFAZ_INVENTARIO_POR_GRUPO"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        cmd.Parameters.Add("@IdGrupo", SqlDbType.NVarChar).Value = IdGrupo
        ' Bound as Int, so the caller sends a number here, whereas the existence methods bind
        ' their Rango as NVarChar text.
        cmd.Parameters.Add("@Rango", SqlDbType.Int).Value = Rango

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return dataset
    End Function
#End Region

#Region "Interfaz por Caja"

    ''' <summary>
    ''' Has the same shape as GetAllInterfazInicioPorSucursal, but passes CodigoCaja in place of
    ''' ComentarioUSD to PORTAL_INTERFAZ_INICIO_POR_CAJA.
    ''' </summary>
    <WebMethod(Description:="Devuelve Toda la data de la interfaz de inicio por Caja")> _
    Public Function GetAllInterfazInicioPorCaja(FechaInicio As DateTime, FechaFinal As DateTime, CodigoCaja As String, IDSucursal As String, HoraInicio As String, HoraFinal As String) As DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dataset As New DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.CommandTimeout = 300
        cmd.Connection = con

        cmd.CommandText = "PORTAL_INTERFAZ_INICIO_POR_CAJA"
        cmd.CommandType = Data.CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodigoCaja
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
        cmd.Parameters.Add("@HoraInicio", SqlDbType.NVarChar).Value = HoraInicio
        cmd.Parameters.Add("@HoraFinal", SqlDbType.NVarChar).Value = HoraFinal

        da.SelectCommand = cmd
        da.Fill(dataset)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' Apart from the table renaming in the Boveda method, each method here returns the DataSet
        ' exactly as Fill built it.
        Return dataset
    End Function

#End Region

End Class
