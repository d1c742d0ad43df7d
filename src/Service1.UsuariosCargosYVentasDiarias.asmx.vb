Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.EnterpriseServices
Imports Newtonsoft.Json
Imports System.Data.SqlTypes

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' The connection is opened before Fill, so Fill leaves it open and the Finally block closes it
    ''' even if Fill throws. The permission data is whatever rows the procedure returns for UserID.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet indicando si 'UserID' tiene permisos para modificacion de precios en FRONT")>
    Public Function GetChangePrice(ByVal UserID As String) As DataSet
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn

        cm.CommandText = "SPGetUsersSecurityByIDToChangePrice"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = UserID

        cm.Connection.Open()
        Try

            da.SelectCommand = cm
            da.Fill(ds)

        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' The user fields and the position fields go to one procedure, so the user record and its link
    ''' to the position are written by a single call. The method returns "SUCCESSFULL" when rows
    ''' were affected, "UNSUCCESSFULL" when none were, and the exception message otherwise.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Usuarios asociandolo ademas al cargo")>
    Public Function CreateUpdateUsuariosCargos(ByVal Id_usuario As String, ByVal Nombre As String, ByVal Telefono As String,
                                               ByVal Correo_Electronico As String, ByVal Password1 As String, ByVal Bloqueado As Boolean,
                                               ByVal Nivel As String, ByVal NomVenSap As String, ByVal CodVenSap As String, ByVal AutorizaTrans As Boolean,
                                               ByVal ActivarComision As Boolean, ByVal PorcComision As Decimal, ByVal Id_Cargo As String,
                                               ByVal Cargo As String, ByVal Encargado As Boolean) As String

        Dim cn As New SqlConnection
        Try
            Dim cm As New SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn

            cm.CommandText = "sp_NORVALOR_USUARIOS_InsertOrUpdateUsuariosCargos"
            cm.CommandType = CommandType.StoredProcedure

            cm.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_usuario
            cm.Parameters.Add("@Nombre", SqlDbType.NVarChar).Value = Nombre
            cm.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            cm.Parameters.Add("@Correo_Electronico", SqlDbType.NVarChar).Value = Correo_Electronico
            ' Password1 is passed to the procedure exactly as received, with no transformation
            ' here.
            cm.Parameters.Add("@Password1", SqlDbType.NVarChar).Value = Password1
            cm.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = Bloqueado
            cm.Parameters.Add("@Nivel", SqlDbType.NVarChar).Value = Nivel
            cm.Parameters.Add("@NomVenSap", SqlDbType.NVarChar).Value = NomVenSap
            cm.Parameters.Add("@CodVenSap", SqlDbType.NVarChar).Value = CodVenSap
            cm.Parameters.Add("@AutorizaTrans", SqlDbType.Bit).Value = AutorizaTrans
            cm.Parameters.Add("@ActivarComision", SqlDbType.Bit).Value = ActivarComision
            cm.Parameters.Add("@PorcComision", SqlDbType.Decimal).Value = PorcComision
            cm.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
            cm.Parameters.Add("@Cargo", SqlDbType.NVarChar).Value = Cargo
            cm.Parameters.Add("@Encargado", SqlDbType.Bit).Value = Encargado

            cm.Connection.Open()

            ' A count of 0, or -1 when the procedure suppresses row counts, leads to
            ' "UNSUCCESSFULL" even though no error was raised.
            If (cm.ExecuteNonQuery() > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()

                Return "SUCCESSFULL"

            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception

            Return ex.Message

        Finally
            ' Finally runs after either Return and after an exception. It disposes the connection
            ' even when Open or the procedure failed, and calling Dispose on an already disposed
            ' connection has no further effect.
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The procedure must return at least four result sets, in this order. They are renamed so
    ''' callers can address them by name instead of by index.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de Tablas involucradas en calculo de comisiones")>
    Public Function GetCargosUsuariosArticulosSelectAll(ByVal Id_Usuario As String, ByVal Id_Cargo As String, ByVal Id_Encargado As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn

        cm.CommandText = "NORVALOR_GetCargosUsuariosArticulos_SelectAll"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
        cm.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
        cm.Parameters.Add("@Id_Encargado", SqlDbType.NVarChar).Value = Id_Encargado

        cm.Connection.Open()
        Try

            da.SelectCommand = cm
            da.Fill(ds)

            ' If fewer than four result sets come back, this indexing throws. The Finally block
            ' still closes the connection, and the exception reaches the caller.
            ds.Tables(0).TableName = "ParametrGrupoArt"
            ds.Tables(1).TableName = "GrupoArtCargos"
            ds.Tables(2).TableName = "GrupoArtEncargado"
            ds.Tables(3).TableName = "GrupoArtUsuarios"

        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Fill opens and closes the connection itself. The rows are the user list the procedure
    ''' returns, with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Id_Usuario,Nombre y condicion de Encargado de la Tabla Maestra Usuarios")>
    Public Function GetUsuarioEncargadoAll() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_USUARIO_Encargado_SelectAll"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Same parameterless fill as GetUsuarioEncargadoAll, against the procedure that lists
    ''' candidate managers for a cash register.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Usuarios para asigacion de encargado a una caja")>
    Public Function GetEncargadoSelectAll() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_ENCARGADO_SelectAll"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' The user is looked up by the Pass value alone, not by a user ID. The result sets come back
    ''' unchanged, and an unmatched value yields whatever the procedure returns for it.
    ''' </summary>
    <WebMethod(Description:="Recibe ID de Usuario y Devuelve Dataset con información necesaria para calculo de comisiones")>
    Public Function DataUserLogin(ByVal Pass As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn

        cm.CommandText = "SP_DataUserLogin"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@Pass", SqlDbType.NVarChar).Value = Pass

        cm.Connection.Open()
        Try

            da.SelectCommand = cm
            da.Fill(ds)

        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
        End Try

        Return ds


    End Function
    ''' <summary>
    ''' Looks up by Id_Usuario and returns the procedure's rows. The Try/Finally closes the
    ''' connection opened just before it.
    ''' </summary>
    <WebMethod(Description:="Recibe ID de Usuario y Devuelve con el cargo del usuario seleccionado")>
    Public Function DataUserSelected(ByVal Id_Usuario As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn

        cm.CommandText = "SP_DataUserSelected"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario

        cm.Connection.Open()
        Try

            da.SelectCommand = cm
            da.Fill(ds)


        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
        End Try

        Return ds


    End Function

    ''' <summary>
    ''' Passes the seller name through as the only filter and returns the procedure's rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el nombre del vendedor de SAP B1 seleccionado")>
    Public Function GetNomVendedorSap(ByVal NomVendSap As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn

        cm.CommandText = "SP_NombreVendSAP"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@NomVendSap", SqlDbType.NVarChar).Value = NomVendSap

        cm.Connection.Open()
        Try

            da.SelectCommand = cm
            da.Fill(ds)

        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' The date range is sent as DateTime, so FechaInicio and FechaFin keep any time part. Whether
    ''' the end of the range is inclusive is decided by the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago por banco en el rango")>
    Public Function GetDetallePagoBancoXCaja(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_COBROLINE_DetallePagoBancosXCaja"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Same range query as GetDetallePagoBancoXCaja but without the cash-register filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago por banco en el rango")>
    Public Function GetDetallePagoBanco(ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_COBROLINE_DetallePagoBancos"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Passes the date range to the daily-sales procedure and returns its result sets unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de facturas para obtener el total en ventas del dia")>
    Public Function GetVentasDiarias(ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_VentasDiarias"
        cm.CommandType = CommandType.StoredProcedure

        cm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' For each row of the input table named LINE, the stock is looked up by article code and
    ''' warehouse code. All rows share one open connection, and the combined result is returned as a
    ''' table named ExistenciaPOS.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los articulos a facturar con su respectiva existencia en POS")>
    Public Function GetExistenciaPOS(ByVal DatosArticulo As DataSet) As DataSet

        Dim cn As New SqlConnection
        Try

            Dim cm As New SqlCommand
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            cm.Connection = cn
            cm.Connection.Open()

            For i As Integer = 0 To DatosArticulo.Tables("LINE").Rows.Count - 1

                cm.Parameters.Clear()
                cm.CommandText = "sp_NORVALOR_GetExistenciaPOS"
                cm.CommandType = CommandType.StoredProcedure

                cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = DatosArticulo.Tables("LINE").Rows(i).Item("CodArticulo")
                cm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = DatosArticulo.Tables("LINE").Rows(i).Item("CodigoAlmacen")

                ' The procedure runs here through ExecuteNonQuery and again inside Fill, so each
                ' line triggers two executions; only the second one's rows reach the DataSet.
                cm.ExecuteNonQuery()

                da.SelectCommand = cm
                ' Every Fill adds to the same default table, so after the loop Tables(0) holds the
                ' rows for all lines in input order. For example, two lines that return one row
                ' each give a two-row table.
                da.Fill(ds)

            Next
            ' With an empty LINE table nothing is filled, so Tables(0) does not exist and this
            ' line throws.
            ds.Tables(0).TableName = "ExistenciaPOS"

            cm.Connection.Close()
            cm.Connection.Dispose()

            Return ds
        Catch
            ' A bare Throw rethrows the exception with its original stack trace, and Finally still
            ' disposes the connection.
            Throw
        Finally
            cn.Dispose()
        End Try


    End Function


    ''' <summary>
    ''' Writes one audit row for a sale of more quantity than was in stock. The result strings are
    ''' the same as in CreateUpdateUsuariosCargos: "SUCCESSFULL", "UNSUCCESSFULL" or the exception
    ''' message.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la Tabla de Auditoria las ventas efectuadas fuera de la existencia de un articulo")>
    Public Function CreateAuditoriaVentasFueraExistencia(ByVal IdUsuario As String, ByVal Sucursal As String, ByVal NroDocumento As String,
                                                         ByVal CodBarra As String, ByVal Descripcion As String, ByVal Cantidad As Decimal,
                                                         ByVal Existencia As Decimal, ByVal Fecha As Date, ByVal AprobadoPor As String,
                                                         ByVal Modulo As String, ByVal CodArticulo As String) As String

        Dim cn As New SqlConnection
        Try
            Dim cm As New SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn

            cm.CommandText = "sp_NORVALOR_FUERAEXISTENCIA_InsertAuditoria"
            cm.CommandType = CommandType.StoredProcedure

            cm.Parameters.Add("@IdUsuario", SqlDbType.NVarChar).Value = IdUsuario
            cm.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
            cm.Parameters.Add("@NroDocumento", SqlDbType.NVarChar).Value = NroDocumento
            cm.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
            cm.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            cm.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            cm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            cm.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = Fecha
            cm.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar).Value = AprobadoPor
            cm.Parameters.Add("@Modulo", SqlDbType.NVarChar).Value = Modulo
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo

            cm.Connection.Open()

            If (cm.ExecuteNonQuery() > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()

                Return "SUCCESSFULL"

            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception

            Return ex.Message

        Finally
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the audit rows matched by both user and document number. A pair that matches nothing
    ''' gives "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro tipo de ingreso")>
    Public Function DeleteAuditoriaVentasExis(ByVal IdUsuario As String, ByVal NroDocumento As String) As String

        Dim cn As New SqlConnection
        Try

            Dim cm As New SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn

            cm.CommandText = "sp_NORVALOR_AUDITORIA_VENTA_DeleteRow"
            cm.CommandType = CommandType.StoredProcedure

            cm.Parameters.Add("@IdUsuario", SqlDbType.NVarChar).Value = IdUsuario
            cm.Parameters.Add("@NroDocumento", SqlDbType.NVarChar).Value = NroDocumento

            cm.Connection.Open()

            If (cm.ExecuteNonQuery() > 0) Then

                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()

                Return "SUCCESSFULL"

            Else

                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception

            Return ex.Message

        Finally
            cn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' No explicit Open is needed because Fill opens and closes the connection. Four result sets
    ''' are expected; with fewer, the renaming throws, and since there is no Try here the exception
    ''' reaches the caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Parametrizaciones")>
    Public Function GetParametrizacionSelectAll() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn

        cm.CommandText = "NORVALOR_PARAMETRIZACIONES_SelectAll"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)

        ds.Tables(0).TableName = "Principal"
        ds.Tables(1).TableName = "Almacen"
        ds.Tables(2).TableName = "Dias"
        ds.Tables(3).TableName = "Sucursal"

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function


End Class
