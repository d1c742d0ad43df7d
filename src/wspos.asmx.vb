' Web service methods that carry vault movements (boveda) into the consolidated database and read
' them back. The create method receives a DataSet whose first table holds one header row and whose
' second table holds that transaction's lines. It first asks GetBovedaExisteConsolidado whether
' the header is already there. If not, it writes the header and then every line through stored
' procedures inside one transaction. The income (ingresos) region lists headers, reads one
' transaction as HDR and LINE tables, checks existence and flags a transaction as sent. Each
' method opens its own connection from NORVALOR_BACKOFICE_ConnectionString, so no connection or
' state is shared between calls.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    '/* INICIO TABLA MOVIMIENTOS BOVEDA*/

    <WebMethod(Description:="Envia MOVIMIENTOS DE BOVEDA al consolidado")>
    Public Function CreateUpdateMovimientosBovedaTransConsolidado(Boveda As System.Data.DataSet, IDSucursal As String, Sucursal As String) As String
        ' Holds the name of the table being written when an error occurs so the rethrown message
        ' can name it; it stays Nothing until the existence check has passed.
        Dim Tabla As String
        Dim SQLConn As New SqlConnection
        Try
            ' Makes re-sending idempotent: if this transaction number already exists for the
            ' branch, nothing is written and the same "SUCCESSFULL" as a real insert is returned,
            ' so callers cannot tell a skip from a write. Only row 0 of table 0 is read; an empty
            ' or missing header table throws here and reaches the Catch with Tabla still Nothing.
            If GetBovedaExisteConsolidado(Boveda.Tables(0).Rows(0)("NroTransaccion"), IDSucursal) = True Then
                Return "SUCCESSFULL"
            End If
            Dim SQLComm As New SqlCommand
            SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Tabla = "MOVIMIENTOS_BOVEDA_HDR"
            SQLComm.Connection = SQLConn
            SQLComm.Connection.Open()
            ' Header and lines share this transaction, so a failure in any line leaves no partial
            ' header behind; nothing is committed until after the loop.
            SQLComm.Transaction = SQLConn.BeginTransaction()
            ' Parameter names and types must match the stored procedure's signature exactly, since
            ' the procedure binds them by name.
            SQLComm.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            ' Typed as Date for the header, so any time of day is dropped, while the line
            ' procedure below receives @FechaTransaccion as DateTime.
            SQLComm.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            SQLComm.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@RIF", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NomReceptor", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SQLComm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NomTenedorV", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            ' Values are copied from the row as objects; a DBNull column is sent to the procedure
            ' as SQL NULL.
            SQLComm.Parameters("@NroTransaccion").Value = Boveda.Tables(0).Rows(0)("NroTransaccion")
            SQLComm.Parameters("@TipoTransaccion").Value = Boveda.Tables(0).Rows(0)("TipoTransaccion")
            SQLComm.Parameters("@Motivo").Value = Boveda.Tables(0).Rows(0)("Motivo")
            SQLComm.Parameters("@FechaTransaccion").Value = Boveda.Tables(0).Rows(0)("FechaTransaccion")
            SQLComm.Parameters("@Monto").Value = Boveda.Tables(0).Rows(0)("Monto")
            SQLComm.Parameters("@RIF").Value = Boveda.Tables(0).Rows(0)("RIF")
            SQLComm.Parameters("@NomReceptor").Value = Boveda.Tables(0).Rows(0)("NomReceptor")
            SQLComm.Parameters("@Direccion").Value = Boveda.Tables(0).Rows(0)("Direccion")
            SQLComm.Parameters("@Telefono").Value = Boveda.Tables(0).Rows(0)("Telefono")
            SQLComm.Parameters("@Comentario").Value = Boveda.Tables(0).Rows(0)("Comentario")
            SQLComm.Parameters("@SucursalOrigen").Value = Boveda.Tables(0).Rows(0)("SucursalOrigen")
            SQLComm.Parameters("@CodSucursalOrigen").Value = Boveda.Tables(0).Rows(0)("CodSucursalOrigen")
            SQLComm.Parameters("@SucursalDestino").Value = Boveda.Tables(0).Rows(0)("SucursalDestino")
            SQLComm.Parameters("@CodSucursalDestino").Value = Boveda.Tables(0).Rows(0)("CodSucursalDestino")
            SQLComm.Parameters("@Usuario").Value = Boveda.Tables(0).Rows(0)("Usuario")
            SQLComm.Parameters("@AprobadoPor").Value = Boveda.Tables(0).Rows(0)("AprobadoPor")
            SQLComm.Parameters("@CodCtaSAP").Value = Boveda.Tables(0).Rows(0)("CodCtaSAP")
            ' Always stored as True, whatever value the branch row holds.
            SQLComm.Parameters("@EnviadoASAP").Value = True
            SQLComm.Parameters("@TasaUSD").Value = Boveda.Tables(0).Rows(0)("TasaUSD")
            SQLComm.Parameters("@TasaEUR").Value = Boveda.Tables(0).Rows(0)("TasaEUR")
            SQLComm.Parameters("@CodTenedorV").Value = Boveda.Tables(0).Rows(0)("CodTenedorV")
            SQLComm.Parameters("@NomTenedorV").Value = Boveda.Tables(0).Rows(0)("NomTenedorV")
            ' Branch identity comes from the call arguments, not from the DataSet, so every header
            ' and line row is stamped with the caller's branch.
            SQLComm.Parameters("@IDSucursal").Value = IDSucursal
            SQLComm.Parameters("@Sucursal").Value = Sucursal
            SQLComm.CommandType = System.Data.CommandType.StoredProcedure
            SQLComm.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO"
            SQLComm.ExecuteNonQuery()
            ' The line procedure takes a different parameter list, so the header parameters are
            ' cleared before the new ones are added; connection, transaction and the
            ' StoredProcedure command type carry over unchanged.
            SQLComm.Parameters.Clear()

            SQLComm.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NroLinea", SqlDbType.Int)
            SQLComm.Parameters.Add("@FechaTransaccion", SqlDbType.DateTime)
            SQLComm.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)


            SQLComm.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SQLComm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CodTipoMoneda", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

            Tabla = "MOVIMIENTOS_BOVEDA_LINE"

            ' Only the procedure name changes; CommandType is still StoredProcedure from the
            ' header step.
            SQLComm.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDALINE_CONSOLIDADO"
            ' With zero line rows, only the header is written.
            For i As Integer = 0 To Boveda.Tables(1).Rows.Count - 1
                ' The same parameter objects are reused for each line, and only their values are
                ' replaced before each ExecuteNonQuery. For example, three line rows give three
                ' procedure calls inside the one transaction.
                SQLComm.Parameters("@NroTransaccion").Value = Boveda.Tables(1).Rows(i)("NroTransaccion")
                SQLComm.Parameters("@NroLinea").Value = Boveda.Tables(1).Rows(i)("NroLinea")
                SQLComm.Parameters("@FechaTransaccion").Value = Boveda.Tables(1).Rows(i)("FechaTransaccion")
                SQLComm.Parameters("@Monto").Value = Boveda.Tables(1).Rows(i)("Monto")
                SQLComm.Parameters("@TipoMoneda").Value = Boveda.Tables(1).Rows(i)("TipoMoneda")
                SQLComm.Parameters("@SucursalOrigen").Value = Boveda.Tables(1).Rows(i)("SucursalOrigen")
                SQLComm.Parameters("@CodSucursalOrigen").Value = Boveda.Tables(1).Rows(i)("CodSucursalOrigen")
                SQLComm.Parameters("@SucursalDestino").Value = Boveda.Tables(1).Rows(i)("SucursalDestino")
                SQLComm.Parameters("@CodSucursalDestino").Value = Boveda.Tables(1).Rows(i)("CodSucursalDestino")
                SQLComm.Parameters("@CodCtaSAP").Value = Boveda.Tables(1).Rows(i)("CodCtaSAP")
                ' Each line is flagged as sent just like the header.
                SQLComm.Parameters("@EnviadoASAP").Value = True
                SQLComm.Parameters("@TasaUSD").Value = Boveda.Tables(1).Rows(i)("TasaUSD")
                SQLComm.Parameters("@TasaEUR").Value = Boveda.Tables(1).Rows(i)("TasaEUR")
                SQLComm.Parameters("@CodTipoMoneda").Value = Boveda.Tables(1).Rows(i)("CodTipoMoneda")
                SQLComm.Parameters("@IDSucursal").Value = IDSucursal
                SQLComm.Parameters("@Sucursal").Value = Sucursal
                SQLComm.ExecuteNonQuery()
            Next
            ' Reached only when the header and every line succeeded; this single commit makes them
            ' visible together.
            SQLComm.Transaction.Commit()


            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Rethrows with only the original message plus the table name. For example, "<message>
            ' MOVIMIENTOS_BOVEDA_LINE" means the line loop or the commit failed. A trailing space
            ' with no table name means the failure came before any write.
            Throw New Exception(Err.Description & " " & Tabla)
        Finally
            ' Disposing closes the connection, and SQL Server rolls back a transaction that was
            ' never committed, so nothing partial is left after an exception.
            SQLConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Existence means the procedure returned at least one row in its first result set; no result
    ''' set or zero rows gives False. Both the header and the branch are passed, so the same number
    ''' from another branch counts as absent.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetBovedaExisteConsolidado(NroTransaccion As String, IDSucursal As String) As Boolean
        'Abre conexion a la base de datos
        Dim cone As New SqlConnection
        Dim com As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cone.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        com.Connection = cone
        com.CommandText = "sp_NORVALOR_BOVEDAHDR_Existe_Consolidado"
        com.CommandType = CommandType.StoredProcedure
        com.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        com.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
        da.SelectCommand = com
        ' Fill opens the closed connection itself and closes it afterwards; the Close and Dispose
        ' that follow just release it.
        da.Fill(ds)
        com.Connection.Close()
        com.Connection.Dispose()
        'retornar
        If ds.Tables.Count > 0 Then
            ' Any row count above zero counts as existing; the row contents are not looked at.
            If ds.Tables(0).Rows.Count > 0 Then
                'enviar true
                Return True
            Else
                'enviar false
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '/* FIN TABLA MOVIMIENTOS BOVEDA*/


#Region "MOVIMIENTOS DE BOVEDA INGRESOS"
    'INICIO TABLAS MOVIMIENTOS DE BOVEDA INGRESOS
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de MOVIMIENTOSBOVEDAHDR")>
    Public Function GetMovimientosBovedaIngresosHDRConsolidado() As DataSet
        'Abre conexion a la base de datos
        Dim cone As New SqlConnection
        Dim com As New SqlCommand
        Dim comDSHDR As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cone.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        com.Connection = cone
        com.CommandText = "sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_Consolidado"
        com.CommandType = CommandType.StoredProcedure
        da.SelectCommand = com
        ' No parameters are sent; the DataSet returns whatever result sets the procedure produces,
        ' under the default names Table, Table1 and so on.
        da.Fill(ds)
        com.Connection.Close()
        com.Connection.Dispose()

        'retornar
        Return ds
    End Function

    ''' <summary>
    ''' Expects the procedure to return two result sets, header first and lines second. They are
    ''' renamed HDR and LINE so callers can address them by name; fewer than two result sets makes
    ''' the Tables(1) access throw.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Movimiento de Boveda")>
    Public Function GetTablasMovimientoBovedaIngresosByCodigoConsolidado(NroTransaccion As String, EnviadoASAP As Boolean) As DataSet
        'Abre conexion a la base de datos
        Dim cone As New SqlConnection
        Dim com As New SqlCommand
        Dim comDSInsert As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cone.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        com.Connection = cone
        com.CommandText = "sp_NORVALOR_MOVIMIENTOBOVEDA_INGRESOS_SelectConsolidado"
        com.CommandType = CommandType.StoredProcedure
        com.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        ' Passed through to the procedure as a bit alongside the transaction number; this method
        ' does no filtering of its own.
        com.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP
        da.SelectCommand = com
        da.Fill(ds)

        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        com.Connection.Close()
        com.Connection.Dispose()

        'retornar
        Return ds
    End Function
    ''' <summary>
    ''' Same existence rule as GetBovedaExisteConsolidado, applied to the income procedure: True
    ''' only when the first result set has at least one row for this number and branch.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los movimientos de boveda que existen en el consolidado")>
    Public Function GetMovimientoBovedaIngresosExisteConsolidado(NroTransaccion As String, IDSucursal As String) As Boolean
        'Abre conexion a la base de datos
        Dim cone As New SqlConnection
        Dim com As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cone.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        com.Connection = cone
        com.CommandText = "sp_NORVALOR_MOVIMIENTOBOVEDA_INGRESOS_Existe_Consolidado"
        com.CommandType = CommandType.StoredProcedure
        com.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        com.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
        da.SelectCommand = com
        da.Fill(ds)
        com.Connection.Close()
        com.Connection.Dispose()
        'retornar
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                'enviar true
                Return True
            Else
                'enviar false
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Marks an income transaction as sent through one procedure call. Unlike the create method,
    ''' errors are not thrown but returned as the exception message text, so callers must compare
    ''' the result with "SUCCESSFULL" rather than rely on exceptions.
    ''' </summary>
    <WebMethod(Description:="Actualiza los movimientos de boveda hdr y line")>
    Public Function UpdateMovimientoBovedaIngresosEnviadoASAPConsolidado(NroTransaccion As String) As String
        Dim SQLConn As New SqlConnection
        Dim SQLComm As New SqlCommand
        Try
            SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SQLComm.Connection = SQLConn
            SQLComm.CommandText = "NORVALOR_UpdateMovimientoBovedaIngresosEnviadoASAPConsolidado"
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
            SQLComm.Connection.Open()
            ' ExecuteNonQuery returns the affected row count. Zero gives "UNSUCCESSFULL", and so
            ' does -1, which SQL Server reports when the procedure suppresses row counts, even if
            ' rows were updated.
            If SQLComm.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' The connection is still disposed by Finally after this return.
            Return ex.Message
        Finally
            SQLConn.Dispose()
        End Try
    End Function
#End Region

End Class
