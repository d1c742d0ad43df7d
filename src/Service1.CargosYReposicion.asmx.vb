Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Replaces a user's whole set of article-group assignments. It deletes every
    ''' NORVALOR_GRUPOARTICULO_USUARIOS row for Id_Usuario, then calls the insert-or-update
    ''' procedure once for each row of the "DatosServicio" table, giving each row the same
    ''' ActivarComision and PorcComision. The result is "SUCCESSFULL", "UNSUCCESSFULL" or an
    ''' exception message, so callers must compare the returned text rather than expect an
    ''' exception.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro de grupo de articulos por cargos")>
    Public Function CreateUpdateGrupoUsuarios(Id_Usuario As String, DatosServicio As DataSet, ActivarComision As Boolean, PorcComision As Decimal) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        ' Declared outside the Try blocks so that the Commit further down can reach the
        ' transaction opened inside the first Try.
        Dim Transaccion As SqlTransaction = Nothing
        ' Holds only the affected-row count of the most recent statement, so each later
        ' ExecuteNonQuery overwrites the previous count.
        Dim Filas As Integer = 0
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Try
                Command.Connection = connSQL
                Command.Connection.Open()
                ' The DELETE and every procedure call run inside this one transaction, so nothing
                ' becomes permanent until the Commit below.
                Transaccion = connSQL.BeginTransaction()
                Command.Transaction = Transaccion
                Command.CommandText = "DELETE NORVALOR_GRUPOARTICULO_USUARIOS WHERE Id_Usuario = @Id_Usuario"
                ' Nothing is turned into an empty string so the parameter always carries a value.
                ' An empty Id_Usuario then deletes only rows whose Id_Usuario is empty.
                Command.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = If(Id_Usuario, String.Empty)
                Command.CommandType = CommandType.Text
                Filas = Command.ExecuteNonQuery()
            Catch ex As Exception
                connSQL.Dispose()
                Return ex.Message
            End Try
            ' The command already holds this connection and its transaction from the DELETE step,
            ' and the loop reuses both.
            Command.Connection = connSQL
            ' The row check reads Tables(0) while the loop reads the table named "DatosServicio",
            ' so that table is expected to come first. A DataSet with no tables throws here, and
            ' the outer Catch returns the message.
            If DatosServicio.Tables(0).Rows.Count <> 0 Then
                Try
                    For i As Integer = 0 To DatosServicio.Tables("DatosServicio").Rows.Count - 1 Step 1
                        ' Cleared on each pass because otherwise the previous row's parameters,
                        ' and on the first pass the DELETE's @Id_Usuario, would stay in the
                        ' collection next to the new ones.
                        Command.Parameters.Clear()
                        ' Reset on every row because the first pass must switch the command from
                        ' the text DELETE to the stored procedure.
                        Command.CommandText = "sp_NORVALOR_GRUPO_USUARIOS_InsertOrUpdateUsuarios"
                        Command.CommandType = CommandType.StoredProcedure
                        Command.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
                        ' CodigoGrupo and NombreGrupo are read from each row as objects, and a
                        ' DBNull cell is sent as a database null.
                        Command.Parameters.Add("@CodigoGrupo", SqlDbType.NVarChar).Value = DatosServicio.Tables("DatosServicio").Rows(i).Item("CodigoGrupo")
                        Command.Parameters.Add("@NombreGrupo", SqlDbType.NVarChar).Value = DatosServicio.Tables("DatosServicio").Rows(i).Item("NombreGrupo")
                        ' The commission settings come from the method arguments, not from the
                        ' rows, so every group in one call gets the same flag and percentage.
                        Command.Parameters.Add("@ActivarComision", SqlDbType.Bit).Value = ActivarComision
                        Command.Parameters.Add("@PorcComision", SqlDbType.Decimal).Value = PorcComision
                        Filas = Command.ExecuteNonQuery()
                    Next
                Catch ex As Exception
                    connSQL.Dispose()
                    Return ex.Message
                End Try
            End If
            ' Reached only when the DELETE and all procedure calls succeeded, because each earlier
            ' failure returns before this line.
            Transaccion.Commit()
            ' Success is judged by Filas, which holds only the last statement's count. With rows
            ' sent it is the last procedure call's count; with no rows it is the DELETE's count.
            ' So clearing a user who had no assignments reports "UNSUCCESSFULL" even though the
            ' commit went through.
            If Filas > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Deletes every NORVALOR_GRUPOARTICULO_CARGOS row for one Id_Cargo with a plain text DELETE
    ''' and no transaction. Returns "SUCCESSFULL" when at least one row was removed, "UNSUCCESSFULL"
    ''' when none matched, or the exception message.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Cargos")>
    Public Function CreateUpdateGruposDelete(Id_Cargo As String) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.Connection.Open()
            Command.CommandText = "DELETE NORVALOR_GRUPOARTICULO_CARGOS WHERE Id_Cargo = @Id_Cargo"
            ' Nothing becomes an empty string, so the parameter always has a value and the DELETE
            ' matches only rows with that exact id.
            Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = If(Id_Cargo, String.Empty)
            Command.CommandType = CommandType.Text
            Dim Filas As Integer = Command.ExecuteNonQuery()
            ' Zero affected rows is reported as "UNSUCCESSFULL", so a cargo that had no group rows
            ' gives that result although nothing failed.
            If Filas > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Passes one cargo's id, name and commission settings to the insert-or-update procedure and
    ''' maps its affected-row count to a status word.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Cargos")>
    Public Function CreateUpdateCargos(Id_Cargo As String, Cargo As String, ActivarComision As Boolean, PorcComision As Decimal) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "sp_NORVALOR_CARGOS_InsertOrUpdateCargos"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
            Command.Parameters.Add("@Cargo", SqlDbType.NVarChar).Value = Cargo
            ' CreateUpdateGrupoUsuarios sends ActivarComision as Bit, but here the same kind of
            ' flag is declared NVarChar.
            Command.Parameters.Add("@ActivarComision", SqlDbType.NVarChar).Value = ActivarComision
            Command.Parameters.Add("@PorcComision", SqlDbType.Decimal).Value = PorcComision
            Command.Connection.Open()
            ' The count is whatever the procedure reports. If it runs with NOCOUNT ON,
            ' ExecuteNonQuery returns -1 and the call reports "UNSUCCESSFULL" although the
            ' procedure ran.
            If Command.ExecuteNonQuery > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Disposing the connection also closes it when Open had succeeded before the error.
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Sends one inventory replenishment line (code, barcode, description, quantity, days, sent
    ''' flag, date and user) to the insert-or-update procedure and reports whether any row changed.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la de reposicion de inventtario")>
    Public Function CreateUpdateReposicion(Codigo As String, CodigoBarra As String, Descripcion As String, Cantidad As Decimal, CantDias As Decimal, Enviado As Boolean, FechaReposicion As Date, Usuario As String) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "NORVALOR_POS_InsertOrUpdateReposicion"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            Command.Parameters.Add("@CodigoBarra", SqlDbType.NVarChar).Value = CodigoBarra
            Command.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            Command.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            Command.Parameters.Add("@CantDias", SqlDbType.Decimal).Value = CantDias
            Command.Parameters.Add("@Enviado", SqlDbType.Bit).Value = Enviado
            ' SqlDbType.Date carries only the calendar date, so any time of day in FechaReposicion
            ' is not stored.
            Command.Parameters.Add("@FechaReposicion", SqlDbType.Date).Value = FechaReposicion
            Command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            Command.Connection.Open()
            If Command.ExecuteNonQuery > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Changes the quantity of the replenishment record identified by Codigo, sending only the code
    ''' and the new quantity to the update procedure.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la de reposicion de inventtario")>
    Public Function UpdateReposicion(Codigo As String, Cantidad As Decimal) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "NORVALOR_POS_UpdateReposicion"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            Command.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            Command.Connection.Open()
            ' A Codigo that matches no record yields zero rows and "UNSUCCESSFULL", not an
            ' exception.
            If Command.ExecuteNonQuery > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Removes the replenishment record for Codigo through a stored procedure and reports whether
    ''' any row was affected.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la de reposicion de inventtario")>
    Public Function DeleteReposicion(Codigo As String) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "NORVALOR_POS_DeleteReposicion"
            Command.CommandType = CommandType.StoredProcedure
            ' Codigo is passed unchanged. Unlike in the text DELETEs above, a Nothing here is not
            ' turned into an empty string.
            Command.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            Command.Connection.Open()
            If Command.ExecuteNonQuery > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns every result set the procedure yields for one cargo's article groups. Fill names
    ''' them Table, Table1 and so on, so callers must index by those names or by position.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Cargos y Maestra de Grupo Articulos, Recibe como Parametro el Id de Cargo")>
    Public Function GetGrupoArticuloCargosSelect(Id_Cargo As String) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet
        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "NORVALOR_GRUPO_ARTICULOS_CARGOS_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
        Adapter.SelectCommand = Command
        ' Fill opens the closed connection itself and closes it again afterwards, so no Open call
        ' is needed. Errors are not caught here and reach the web-service caller as a SOAP fault.
        Adapter.Fill(Ds)
        ' Fill has already closed the connection at this point, so Close has no effect and Dispose
        ' releases the connection.
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Deletes a cargo through sp_NORVALOR_CARGOS_DeleteRow. Its group links are removed by
    ''' separate methods (DeleteGrupoCargos, CreateUpdateGruposDelete), which this method does not
    ''' call.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Cargos")>
    Public Function DeleteCargos(Id_Cargo As String) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "sp_NORVALOR_CARGOS_DeleteRow"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
            Command.Connection.Open()
            If Command.ExecuteNonQuery > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Calls the group-link delete procedure for one Id_Cargo. It shares its description text with
    ''' DeleteCargos but runs a different procedure.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Cargos")>
    Public Function DeleteGrupoCargos(Id_Cargo As String) As String
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "sp_NORVALOR_GRUPO_CARGOS_DeleteRow"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
            Command.Connection.Open()
            ' The count covers every row the procedure affected, so removing several links still
            ' counts as one success.
            If Command.ExecuteNonQuery > 0 Then
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                Command.Parameters.Clear()
                Command.Connection.Close()
                Command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            connSQL.Dispose()
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Loads the rows the procedure returns for one Id_Cargo into a new DataSet, with the same
    ''' Fill-managed connection handling as the other readers.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Cargos, Recibe como Parametro el Id de Cargo")>
    Public Function GetCargosSelect(Id_Cargo As String) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet
        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "NORVALOR_CARGOS_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
        Adapter.SelectCommand = Command
        Adapter.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return Ds
    End Function
    ''' <summary>
    ''' Same retrieval shape as GetCargosSelect, but keyed by Id_Usuario and using the user variant
    ''' of the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Cargos, Recibe como Parametro el Id de Cargo")>
    Public Function GetCargosUsuarioSelect(Id_Usuario As String) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet
        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "NORVALOR_CARGOS_USUARIOS_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
        Adapter.SelectCommand = Command
        Adapter.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Reads NORVALOR_GRUPO_CARGOS_SelectRow, the group-by-cargo lookup, for the given Id_Cargo.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Cargos, Recibe como Parametro el Id de Cargo")>
    Public Function GetGrupoArticuloSelect(Id_Cargo As String) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet
        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "NORVALOR_GRUPO_CARGOS_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo
        Adapter.SelectCommand = Command
        Adapter.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Fetches the sales total for one Z cut, identified by NCorteZ, from
    ''' sp_NORVALOR_TOTALVENTA_CORTEZ.
    ''' </summary>
    <WebMethod(Description:="Recibe el Corte Z actual y devuelve un data set con el total de ventas para ese Corte")>
    Public Function GetTotalVentaPorZ(NCorteZ As String) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet
        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "sp_NORVALOR_TOTALVENTA_CORTEZ"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@NCorteZ", SqlDbType.NVarChar).Value = NCorteZ
        ' Because the connection is opened before Fill, Fill leaves it open. The Finally block is
        ' what closes it, even when Fill throws.
        Command.Connection.Open()
        Adapter.SelectCommand = Command
        Try
            Adapter.Fill(Ds)
        Finally
            Command.Connection.Close()
            Command.Connection.Dispose()
        End Try
        ' An exception from Open or Fill is not caught and reaches the caller; only the cleanup is
        ' guaranteed.
        Return Ds
    End Function

    ''' <summary>
    ''' Looks up an invoice line for a credit note, keyed by invoice number, opening code, register,
    ''' article code and line number.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineExistenciaNC(NumFactura As String, CodApertura As String, Caja As String, CodArticulo As String, NumLinea As Integer) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Command1 As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "sp_NORVALOR_FACTURALINE_EXISTENCIA_NC"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        ' Caja is sent under the name @CodCaja and NumLinea under @NumLineas. The parameter names
        ' must match the procedure's names, not the method's argument names.
        Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Command.Parameters.Add("@NumLineas", SqlDbType.Int).Value = NumLinea
        Adapter.SelectCommand = Command
        Adapter.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Same lookup as GetFacturaLineExistenciaNC, run against the credit-note procedure and without
    ''' a line number.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNCreditoLineExistenciaNC(NumFactura As String, CodApertura As String, Caja As String, CodArticulo As String) As DataSet
        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Command1 As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = connSQL
        Command.CommandText = "sp_NORVALOR_NCREDITO_EXISTENCIA_NC"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Adapter.SelectCommand = Command
        Adapter.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Marks an invoice line as returned through its update procedure. Despite the Get prefix, it
    ''' writes to the database and returns a status string.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetUpdateFacturaLineDevuelto(NumFactura As String, CodApertura As String, Caja As String, CodArticulo As String, NumLineas As Integer) As String

        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Command1 As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "sp_NORVALOR_FACTURALINE_UPDATE_DEVUELTO"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            Command.Parameters.Add("@NumLineas", SqlDbType.Int).Value = NumLineas
            ' Open sits inside the Try, so a failed connection comes back to the caller as its
            ' error message.
            Command.Connection.Open()
            If Command.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            connSQL.Close()
            connSQL.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Records the returned quantity on one invoice line identified by invoice number, opening
    ''' code, register, article code and line number.
    ''' </summary>
    <WebMethod(Description:="Actualiza la cantidad de piezas devueltas en facturaline")>
    Public Function GetUpdateFacturaLineCantidadDevuelta(NumFactura As String, CodApertura As String, Caja As String, CodArticulo As String, Cantidad As Decimal, NumLineas As Integer) As String

        Dim connSQL As New SqlConnection
        Dim Command As New SqlCommand
        Dim Command1 As New SqlCommand
        Dim Adapter As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Try
            connSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = connSQL
            Command.CommandText = "sp_NORVALOR_FACTURALINE_UPDATE_CANTIDAD_DEVUELTA"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            ' No precision or scale is set on this Decimal parameter, so SqlClient infers them
            ' from the value passed.
            Command.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            Command.Parameters.Add("@NumLineas", SqlDbType.Int).Value = NumLineas
            Command.Connection.Open()
            If Command.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            connSQL.Close()
            connSQL.Dispose()
        End Try

    End Function


End Class
