Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.EnterpriseServices
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Math
Imports System.IO.StringReader
Imports System.Timers
Imports System.Data.OracleClient
Imports System.Security.Cryptography

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Sends one vault-entry transaction to the consolidated back-office database. The header comes
    ''' from row 0 of Boveda.Tables(0) and the lines from every row of Boveda.Tables(1). If the
    ''' header is already there for this NroTransaccion and IDSucursal, the method returns
    ''' "SUCCESSFULL" without writing anything, so sending the same transaction again is harmless.
    ''' Otherwise the header and all lines are inserted inside one transaction and committed
    ''' together. Unlike the other methods here, a failure is thrown to the caller rather than
    ''' returned as text.
    ''' </summary>
    <WebMethod(Description:="Envia MOVIMIENTOS DE BOVEDA al consolidado")>
    Public Function CreateUpdateMovimientosBovedaIngresosTransConsolidado(ByVal Boveda As DataSet, ByVal IDSucursal As String, ByVal Sucursal As String) As String

        ' Index of the line row currently being sent from Boveda.Tables(1).
        Dim DR As Integer
        ' Holds the name of the stage being written, header or line, so that the message thrown
        ' from the Catch says where the failure happened.
        Dim Tabla As String
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            ' The duplicate check runs on its own connection before this method opens one.
            ' Example: a first call with NroTransaccion "100" from branch "01" inserts the rows. A
            ' repeat of the same call finds the header and returns at once, and the Finally only
            ' closes a connection that was never opened.
            If GetBovedaIngresosExisteConsolidado(Boveda.Tables(0).Rows(0)("NroTransaccion"), IDSucursal) Then

                Return "SUCCESSFULL"

            End If

            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Tabla = "MOVIMIENTOS_BOVEDAINGRESOS_HDR"
            cmd.Connection = con
            cmd.Connection.Open()
            ' Every header and line insert runs under this transaction. SqlClient requires
            ' cmd.Transaction to be set while the connection has a pending local transaction. If
            ' an exception occurs before the Commit, the Finally closes the connection with the
            ' transaction still pending, and SqlClient rolls it back, so no partial
            ' header-without-lines is kept.
            cmd.Transaction = con.BeginTransaction()

            ' Parameters are declared first and given values by name below. Only row 0 of
            ' Tables(0) is read, so any further header rows are ignored.
            cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            ' The header date is sent as SqlDbType.Date, which drops any time part. The line date
            ' below uses DateTime and keeps it.
            cmd.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            cmd.Parameters.Add("@RIF", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomReceptor", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomTenedorV", SqlDbType.NVarChar)
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            cmd.Parameters("@NroTransaccion").Value = Boveda.Tables(0).Rows(0)("NroTransaccion")
            cmd.Parameters("@TipoTransaccion").Value = Boveda.Tables(0).Rows(0)("TipoTransaccion")
            cmd.Parameters("@Motivo").Value = Boveda.Tables(0).Rows(0)("Motivo")
            cmd.Parameters("@FechaTransaccion").Value = Boveda.Tables(0).Rows(0)("FechaTransaccion")
            cmd.Parameters("@Monto").Value = Boveda.Tables(0).Rows(0)("Monto")
            cmd.Parameters("@RIF").Value = Boveda.Tables(0).Rows(0)("RIF")
            cmd.Parameters("@NomReceptor").Value = Boveda.Tables(0).Rows(0)("NomReceptor")
            cmd.Parameters("@Direccion").Value = Boveda.Tables(0).Rows(0)("Direccion")
            cmd.Parameters("@Telefono").Value = Boveda.Tables(0).Rows(0)("Telefono")
            cmd.Parameters("@Comentario").Value = Boveda.Tables(0).Rows(0)("Comentario")
            cmd.Parameters("@SucursalOrigen").Value = Boveda.Tables(0).Rows(0)("SucursalOrigen")
            cmd.Parameters("@CodSucursalOrigen").Value = Boveda.Tables(0).Rows(0)("CodSucursalOrigen")
            cmd.Parameters("@SucursalDestino").Value = Boveda.Tables(0).Rows(0)("SucursalDestino")
            cmd.Parameters("@CodSucursalDestino").Value = Boveda.Tables(0).Rows(0)("CodSucursalDestino")
            cmd.Parameters("@Usuario").Value = Boveda.Tables(0).Rows(0)("Usuario")
            cmd.Parameters("@AprobadoPor").Value = Boveda.Tables(0).Rows(0)("AprobadoPor")
            cmd.Parameters("@CodCtaSAP").Value = Boveda.Tables(0).Rows(0)("CodCtaSAP")
            ' EnviadoASAP is set to True for every header, whatever the incoming row holds.
            cmd.Parameters("@EnviadoASAP").Value = True
            cmd.Parameters("@TasaUSD").Value = Boveda.Tables(0).Rows(0)("TasaUSD")
            cmd.Parameters("@TasaEUR").Value = Boveda.Tables(0).Rows(0)("TasaEUR")
            cmd.Parameters("@CodTenedorV").Value = Boveda.Tables(0).Rows(0)("CodTenedorV")
            cmd.Parameters("@NomTenedorV").Value = Boveda.Tables(0).Rows(0)("NomTenedorV")
            ' The branch identity comes from the call arguments, not from the DataSet. It is also
            ' part of the key used by the duplicate check.
            cmd.Parameters("@IDSucursal").Value = IDSucursal
            cmd.Parameters("@Sucursal").Value = Sucursal
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO"
            cmd.ExecuteNonQuery()

            ' The line procedure takes a different parameter set. Clearing stops header-only
            ' parameters such as @Motivo or @RIF from being sent to it.
            cmd.Parameters.Clear()

            cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NroLinea", SqlDbType.Int)
            cmd.Parameters.Add("@FechaTransaccion", SqlDbType.DateTime)
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodTipoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

            ' Switches the error label so that a failure inside the loop reports the line table.
            Tabla = "MOVIMIENTOS_BOVEDAINGRESOS_LINE"
            cmd.CommandType = CommandType.StoredProcedure
            ' CommandText and CommandType are set once. The loop only replaces parameter values
            ' and reuses the same command, connection and transaction.
            cmd.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSLINE_CONSOLIDADO"

            ' Runs one ExecuteNonQuery per line row. Example: a DataSet with 3 line rows gives 4
            ' executions in all (1 header + 3 lines), all committed together. With 0 line rows the
            ' header is committed alone.
            For DR = 0 To Boveda.Tables(1).Rows.Count - 1

                cmd.Parameters("@NroTransaccion").Value = Boveda.Tables(1).Rows(DR)("NroTransaccion")
                cmd.Parameters("@NroLinea").Value = Boveda.Tables(1).Rows(DR)("NroLinea")
                cmd.Parameters("@FechaTransaccion").Value = Boveda.Tables(1).Rows(DR)("FechaTransaccion")
                cmd.Parameters("@Monto").Value = Boveda.Tables(1).Rows(DR)("Monto")
                cmd.Parameters("@TipoMoneda").Value = Boveda.Tables(1).Rows(DR)("TipoMoneda")
                cmd.Parameters("@SucursalOrigen").Value = Boveda.Tables(1).Rows(DR)("SucursalOrigen")
                cmd.Parameters("@CodSucursalOrigen").Value = Boveda.Tables(1).Rows(DR)("CodSucursalOrigen")
                cmd.Parameters("@SucursalDestino").Value = Boveda.Tables(1).Rows(DR)("SucursalDestino")
                cmd.Parameters("@CodSucursalDestino").Value = Boveda.Tables(1).Rows(DR)("CodSucursalDestino")
                cmd.Parameters("@CodCtaSAP").Value = Boveda.Tables(1).Rows(DR)("CodCtaSAP")
                ' Lines are also marked as sent to SAP unconditionally.
                cmd.Parameters("@EnviadoASAP").Value = True
                cmd.Parameters("@TasaUSD").Value = Boveda.Tables(1).Rows(DR)("TasaUSD")
                cmd.Parameters("@TasaEUR").Value = Boveda.Tables(1).Rows(DR)("TasaEUR")
                cmd.Parameters("@CodTipoMoneda").Value = Boveda.Tables(1).Rows(DR)("CodTipoMoneda")
                cmd.Parameters("@IDSucursal").Value = IDSucursal
                cmd.Parameters("@Sucursal").Value = Sucursal

                cmd.ExecuteNonQuery()

            Next

            ' This is reached only after the header and every line succeeded. This is the only
            ' point where the inserted rows become permanent.
            cmd.Transaction.Commit()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Err.Description carries the message of the exception just caught. Appending Tabla
            ' gives, for example, "<message> MOVIMIENTOS_BOVEDAINGRESOS_LINE" when a line insert
            ' fails.
            Throw New Exception(Err.Description & " " & Tabla)
        Finally
            ' Runs for the early duplicate return, the success return and the thrown error alike.
            ' Close on a connection that was never opened does nothing.
            con.Close()
            con.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the existence procedure yields at least one row in its first result set
    ''' for this transaction and branch. It returns False when the procedure yields no rows or no
    ''' result set at all. It is also exposed as a web method, and
    ''' CreateUpdateMovimientosBovedaIngresosTransConsolidado uses it as its duplicate guard.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetBovedaIngresosExisteConsolidado(ByVal NroTransaccion As String, ByVal IDSucursal As String) As Boolean

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_BOVEDAINGRESOSHDR_Existe_Consolidado"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
        da.SelectCommand = cmd
        ' The connection is closed before Fill, so Fill opens it and closes it again itself. The
        ' lines after this release it.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' Only the presence of a row matters; the columns returned are not read.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Takes no filter arguments and returns every result set of PORTAL_EGRESO_ALL as its own
    ''' table. It is one of the methods here that reads through
    ''' NORVALOR_BACKOFICE_ConnectionString_Sucursal rather than
    ''' NORVALOR_BACKOFICE_ConnectionString.
    ''' </summary>
    <WebMethod(Description:="Devuelve eL Egreso por Rango de fecha y descripcion de moneda")>
    Public Function GetArqueoCajaEgresosAll() As DataSet

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = con
        cmd.CommandText = "PORTAL_EGRESO_ALL"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Passes every argument, one for one, to the insert-or-update procedure for a cash-register
    ''' withdrawal. Whether a row is inserted or updated is decided inside the procedure. The method
    ''' only reports whether any row was affected, and it returns error text instead of throwing.
    ''' </summary>
    <WebMethod(Description:="Se realiza insert o update a la tabla Arqueo Caja Egreso")>
    Public Function NORVALORInsertOrUpdateArqueoCajaEgreso(ByVal CodApertura As String, ByVal CodCaja As String, ByVal CodigoVendedorPOS As String, ByVal Orden As Integer, ByVal CodEgreso As Integer,
                                                   ByVal CodTipoEgreso As String, ByVal TipoEgreso As String, ByVal Monto As Decimal, ByVal Id_Usuario As String,
                                                   ByVal NombreUsuario As String, ByVal Comentario As String, ByVal CorteX As Boolean, ByVal NCorteX As String,
                                                   ByVal TipoMoneda As String, ByVal CodCliente As String, ByVal NomCliente As String, ByVal telefono As String,
                                                   ByVal Direccion As String, ByVal Autorizado As Boolean, ByVal CuentaSAP As String, ByVal origenEgreso As String,
                                                   ByVal EnviadoASAP As Boolean, ByVal Autoriza As String, ByVal FechaEgreso As Date, ByVal TasaUSD As Decimal, ByVal TasaEUR As Decimal) As String

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "sp_NORVALOR_InsertOrUpdate_ArqueoCajaEgreso"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            cmd.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
            cmd.Parameters.Add("@CodEgreso", SqlDbType.Int).Value = CodEgreso
            cmd.Parameters.Add("@CodTipoEgreso", SqlDbType.NVarChar).Value = CodTipoEgreso
            cmd.Parameters.Add("@TipoEgreso", SqlDbType.NVarChar).Value = TipoEgreso
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto
            cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario
            cmd.Parameters.Add("@NombreUsuario", SqlDbType.NVarChar).Value = NombreUsuario
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Comentario
            cmd.Parameters.Add("@CorteX", SqlDbType.Bit).Value = CorteX
            cmd.Parameters.Add("@NCorteX", SqlDbType.NVarChar).Value = NCorteX
            cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar).Value = NomCliente
            cmd.Parameters.Add("@telefono", SqlDbType.NVarChar).Value = telefono
            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar).Value = Direccion
            cmd.Parameters.Add("@Autorizado", SqlDbType.Bit).Value = Autorizado
            cmd.Parameters.Add("@CuentaSAP", SqlDbType.NVarChar).Value = CuentaSAP
            cmd.Parameters.Add("@origenEgreso", SqlDbType.NVarChar).Value = origenEgreso
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP
            cmd.Parameters.Add("@Autoriza", SqlDbType.NVarChar).Value = Autoriza
            ' FechaEgreso is sent as SqlDbType.Date, so only the day reaches the procedure.
            cmd.Parameters.Add("@FechaEgreso", SqlDbType.Date).Value = FechaEgreso
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal).Value = TasaUSD
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal).Value = TasaEUR

            ' The connection is opened only after all parameters are built, so it is held just for
            ' the single execution.
            cmd.Connection.Open()

            ' ExecuteNonQuery returns the affected row count. It returns -1 when the procedure
            ' runs with SET NOCOUNT ON, which lands in "UNSUCCESSFULL" just like 0 rows does.
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Failures come back as the error text. Callers must compare the result with
            ' "SUCCESSFULL" instead of catching an exception.
            Return Err.Description
        Finally
            con.Close()
            con.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Marks one withdrawal, identified by CodEgreso, CodCaja and CodApertura together, as sent to
    ''' SAP in the consolidated database. It returns "SUCCESSFULL" when at least one row changed,
    ''' "UNSUCCESSFULL" when none matched, and the exception message on failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza Saldo Disponible A SAP Consolidado")>
    Public Function UpdateEgresoCajaEnviadoASAPConsolidado(ByVal CodEgreso As Integer, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "NORVALOR_UpdateEgresoCajaEnviadoASAPConsolidado"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodEgreso", SqlDbType.Int).Value = CodEgreso
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            cmd.Connection.Open()

            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            con.Close()
            con.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns every result set of the delivery-header procedure without parameters. The tables
    ''' keep the default names Table, Table1 and so on.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetEntregaSelectAllConsolidado() As DataSet

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_Transaccional_EntregaHDR_SelectAllConsolidado"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Loads the delivery identified by Documento. Parameters can be added before the connection is
    ''' assigned, because they are only sent at Fill. The result tables are not renamed.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetTablasENTREGASByCodigoConsolidado(ByVal Documento As String) As DataSet

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cmd.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_Transaccional_Entrega_ByCodigoConsolidado"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Same pattern as GetBovedaIngresosExisteConsolidado, keyed only by Documento. It returns True
    ''' only when the first result set has at least one row.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetEntregaExisteConsolidado(ByVal Documento As String) As Boolean

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cmd.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_GetEntregaConsolidado"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Marks the delivery Documento as sent to SAP. The result is "SUCCESSFULL" if any row was
    ''' affected, "UNSUCCESSFULL" if none was, or the exception message on failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateEntregaEnviadoASAPConsolidado(ByVal Documento As String) As String

        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "NORVALOR_UpdateEntregaEnviadoASAPConsolidado"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento

            cmd.Connection.Open()

            ' A Documento that matches nothing gives 0 affected rows and therefore
            ' "UNSUCCESSFULL", not an error.
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            con.Close()
            con.Dispose()
        End Try

    End Function

End Class
