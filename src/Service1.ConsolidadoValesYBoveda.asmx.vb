Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "CONSOLIDADO"

    ''' <summary>
    ''' Handles a vale sent from a branch. Table 0 supplies a single header row (only row 0 is
    ''' read), and table 1 supplies its lines. The existence check reads through
    ''' NORVALOR_BACKOFICE_ConnectionString, but the inserts go through the _Sucursal connection
    ''' string. If the vale is already in the consolidated store, the method returns SUCCESSFULL
    ''' without writing anything, so a branch can resend the same vale and get the same answer.
    ''' </summary>
    <WebMethod(Description:="Envia factura del pos al consolidado")>
    Public Function CreateUpdateValesTransConsolidado(Vales As DataSet, IDSucursal As String, Sucursal As String) As String
        ' Holds the stage that was running, "VALESHDR" or "VALESLINE", so the rethrown message can
        ' name it. If the failure happens before the header stage starts, the variable is still
        ' Nothing and concatenates as an empty string.
        Dim Step1 As String

        Try

            ' The key is the first header row's NroVale and CodTransaccion together with the
            ' branch. Table 0 must therefore contain at least one row, or this lookup throws
            ' before anything is written.
            If GetValesExisteConsolidado(CStr(Vales.Tables(0).Rows(0)("NroVale")), CStr(Vales.Tables(0).Rows(0)("CodTransaccion")), IDSucursal) = True Then

                Return "SUCCESSFULL"

            Else

                ' The Using block disposes the connection on every exit from the block, including
                ' the return and any exception. Disposing a connection whose transaction was never
                ' committed discards that work, so a failing line also discards the header
                ' inserted earlier.
                Using cn As New SqlClient.SqlConnection
                ' A single command object runs the header procedure and then every line procedure,
                ' all inside the same transaction.
                Dim cms As New SqlClient.SqlCommand

                cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal

                Step1 = "VALESHDR"

                cms.Connection = cn
                cms.Connection.Open()
                ' SqlCommand requires its Transaction property to be set while the connection has
                ' a pending local transaction. This assignment is what makes the header and all
                ' lines commit or fail together.
                cms.Transaction = cn.BeginTransaction()

                ' Parameters are declared first and filled afterwards. The names must match the
                ' procedure's parameters, because execution binds them by name.
                cms.Parameters.Add("@NroVale", SqlDbType.NVarChar)
                cms.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                cms.Parameters.Add("@Motivo", SqlDbType.NVarChar)
                cms.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
                cms.Parameters.Add("@Monto", SqlDbType.Decimal)
                cms.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
                cms.Parameters.Add("@RIF", SqlDbType.NVarChar)
                cms.Parameters.Add("@NomReceptor", SqlDbType.NVarChar)
                cms.Parameters.Add("@Direccion", SqlDbType.NVarChar)
                cms.Parameters.Add("@Telefono", SqlDbType.NVarChar)
                cms.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                cms.Parameters.Add("@usuario", SqlDbType.NVarChar)
                cms.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
                cms.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
                cms.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
                cms.Parameters.Add("@Cerrado", SqlDbType.Bit)
                cms.Parameters.Add("@NConciliacion", SqlDbType.NVarChar)
                cms.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
                cms.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
                cms.Parameters.Add("@ComentarioValeFactura", SqlDbType.NVarChar)
                cms.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar)
                cms.Parameters.Add("@NomTenedorV", SqlDbType.NVarChar)
                cms.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
                cms.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

                cms.Parameters("@NroVale").Value = Vales.Tables(0).Rows(0)("NroVale")
                cms.Parameters("@TipoTransaccion").Value = Vales.Tables(0).Rows(0)("TipoTransaccion")
                cms.Parameters("@Motivo").Value = Vales.Tables(0).Rows(0)("Motivo")
                cms.Parameters("@FechaTransaccion").Value = Vales.Tables(0).Rows(0)("FechaTransaccion")
                cms.Parameters("@Monto").Value = Vales.Tables(0).Rows(0)("Monto")
                cms.Parameters("@MontoUSD").Value = Vales.Tables(0).Rows(0)("MontoUSD")
                cms.Parameters("@RIF").Value = Vales.Tables(0).Rows(0)("RIF")
                cms.Parameters("@NomReceptor").Value = Vales.Tables(0).Rows(0)("NomReceptor")
                cms.Parameters("@Direccion").Value = Vales.Tables(0).Rows(0)("Direccion")
                cms.Parameters("@Telefono").Value = Vales.Tables(0).Rows(0)("Telefono")
                cms.Parameters("@Comentario").Value = Vales.Tables(0).Rows(0)("Comentario")
                cms.Parameters("@usuario").Value = Vales.Tables(0).Rows(0)("usuario")
                cms.Parameters("@AprobadoPor").Value = Vales.Tables(0).Rows(0)("AprobadoPor")
                cms.Parameters("@CodCtaSAP").Value = Vales.Tables(0).Rows(0)("CodCtaSAP")
                ' EnviadoASAP is always sent as 1. Any value of that column in the incoming row is
                ' ignored.
                cms.Parameters("@EnviadoASAP").Value = 1
                cms.Parameters("@Cerrado").Value = Vales.Tables(0).Rows(0)("Cerrado")
                cms.Parameters("@NConciliacion").Value = Vales.Tables(0).Rows(0)("NConciliacion")
                cms.Parameters("@TasaUSD").Value = Vales.Tables(0).Rows(0)("TasaUSD")
                cms.Parameters("@TasaEUR").Value = Vales.Tables(0).Rows(0)("TasaEUR")
                cms.Parameters("@ComentarioValeFactura").Value = Vales.Tables(0).Rows(0)("ComentarioValeFactura")
                cms.Parameters("@CodTenedorV").Value = Vales.Tables(0).Rows(0)("CodTenedorV")
                cms.Parameters("@NomTenedorV").Value = Vales.Tables(0).Rows(0)("NomTenedorV")
                ' The branch identifiers come from the method arguments, not from the dataset.
                cms.Parameters("@IDSucursal").Value = IDSucursal
                cms.Parameters("@Sucursal").Value = Sucursal

                cms.CommandType = CommandType.StoredProcedure
                cms.CommandText = "NORVALOR_INSERTAR_VALESHDR_CONSOLIDADO"

                cms.ExecuteNonQuery()

                ' The line procedure takes a different set of parameters. Clearing the collection
                ' stops header parameters such as @Motivo from being sent with each line.
                cms.Parameters.Clear()

                cms.Parameters.Add("@NroVale", SqlDbType.NVarChar)
                cms.Parameters.Add("@CodTransaccion", SqlDbType.Int)
                cms.Parameters.Add("@NroLinea", SqlDbType.Int)
                cms.Parameters.Add("@FechaTransaccion", SqlDbType.DateTime)
                cms.Parameters.Add("@Monto", SqlDbType.Decimal)
                cms.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                cms.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
                cms.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
                cms.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
                cms.Parameters.Add("@CodTipoMoneda", SqlDbType.NVarChar)
                cms.Parameters.Add("@CodBovedaPrincipal", SqlDbType.NVarChar)
                cms.Parameters.Add("@NomBovedaPrincipal", SqlDbType.NVarChar)
                cms.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
                cms.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

                ' The stage is updated before the loop, so any error on a line is reported as
                ' VALESLINE.
                Step1 = "VALESLINE"
                cms.CommandText = "NORVALOR_INSERTAR_VALESLINE_CONSOLIDADO"

                ' Each row of table 1 runs the line procedure once, changing only the values. If
                ' table 1 has no rows, only the header is committed.
                For i As Integer = 0 To Vales.Tables(1).Rows.Count - 1

                    cms.Parameters("@NroVale").Value = Vales.Tables(1).Rows(i)("NroVale")
                    cms.Parameters("@CodTransaccion").Value = Vales.Tables(1).Rows(i)("CodTransaccion")
                    cms.Parameters("@NroLinea").Value = Vales.Tables(1).Rows(i)("NroLinea")
                    cms.Parameters("@FechaTransaccion").Value = Vales.Tables(1).Rows(i)("FechaTransaccion")
                    cms.Parameters("@Monto").Value = Vales.Tables(1).Rows(i)("Monto")
                    cms.Parameters("@TipoMoneda").Value = Vales.Tables(1).Rows(i)("TipoMoneda")
                    cms.Parameters("@CodCtaSAP").Value = Vales.Tables(1).Rows(i)("CodCtaSAP")
                    cms.Parameters("@TasaUSD").Value = Vales.Tables(1).Rows(i)("TasaUSD")
                    cms.Parameters("@TasaEUR").Value = Vales.Tables(1).Rows(i)("TasaEUR")
                    cms.Parameters("@CodTipoMoneda").Value = Vales.Tables(1).Rows(i)("CodTipoMoneda")
                    cms.Parameters("@CodBovedaPrincipal").Value = Vales.Tables(1).Rows(i)("CodBovedaPrincipal")
                    cms.Parameters("@NomBovedaPrincipal").Value = Vales.Tables(1).Rows(i)("NomBovedaPrincipal")
                    cms.Parameters("@IDSucursal").Value = IDSucursal
                    cms.Parameters("@Sucursal").Value = Sucursal

                    cms.ExecuteNonQuery()

                Next

                ' The commit happens only after every line has been inserted. The return that
                ' follows leaves the Using block, which closes the connection.
                cms.Transaction.Commit()

                Return "SUCCESSFULL"

                End Using

            End If

        Catch ex As Exception

            ' Err.Description carries the caught exception's message, so the caller receives text
            ' such as "<message> VALESLINE" inside a new exception.
            Throw New Exception(Err.Description & " " & Step1)

        End Try

    End Function

    ''' <summary>
    ''' Returns True when the procedure's first result set has at least one row for the given vale,
    ''' transaction code and branch. It reads through the main back-office connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetValesExisteConsolidado(NroVale As String, CodTransaccion As String, IDSucursal As String) As Boolean

        Dim cn As New SqlClient.SqlConnection
        Dim cms As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn

        'Llamada al SP
        cms.CommandText = "sp_NORVALOR_VALESHDR_Existe_Consolidado"
        cms.CommandType = CommandType.StoredProcedure
        cms.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale
        cms.Parameters.Add("@CodTransaccion", SqlDbType.NVarChar).Value = CodTransaccion
        cms.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

        'Establezco el SqlCommand
        da.SelectCommand = cms
        ' Fill opens the closed connection, runs the query and closes the connection again. Errors
        ' are not caught here, so they reach the caller as a SOAP fault.
        da.Fill(ds)

        cms.Connection.Close()
        cms.Connection.Dispose()

        ' Both cases count as "not found": no result set at all, or an empty first result set.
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
    ''' Reports SUCCESSFULL when at least one row was affected and UNSUCCESSFULL when none was. If
    ''' an exception occurs, it returns the exception message instead of throwing. If the procedure
    ''' suppresses row counts, ExecuteNonQuery returns -1 and the method reports UNSUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Actualiza los vales hdr y line")>
    Public Function UpdateValesEnviadoASAPConsolidado(NroVale As String, CodTransaccion As Integer) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cms As New SqlClient.SqlCommand

        Try

            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_UpdateValesEnviadoASAPConsolidado"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale
            cms.Parameters.Add("@CodTransaccion", SqlDbType.Int).Value = CodTransaccion

            ' The connection must be opened explicitly here, unlike with Fill, because
            ' ExecuteNonQuery requires an open connection.
            cms.Connection.Open()

            If cms.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message

        Finally

            ' The Finally block runs after either Return, so the connection is released on every
            ' path.
            cn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns every result set the procedure produces under the adapter's default names, starting
    ''' with "Table". It takes no filter parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de MOVIMIENTOSBOVEDAHDR")>
    Public Function GetMovimientosBovedaHDRConsolidado() As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cms As New SqlClient.SqlCommand
        Dim cms2 As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn

        'Llamada al SP
        cms.CommandText = "sp_NORVALOR_BOVEDAHDR_Consolidado"
        cms.CommandType = CommandType.StoredProcedure


        'Establezco el SqlCommand
        da.SelectCommand = cms
        ' Any database error propagates to the caller as a SOAP fault, because this method has no
        ' Try.
        da.Fill(ds)

        cms.Connection.Close()
        cms.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Fetches one vault movement and its lines, filtered by transaction number and by the
    ''' sent-to-SAP flag.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Movimiento de Boveda")>
    Public Function GetTablasMovimientoBovedaByCodigoConsolidado(NroTransaccion As String, EnviadoASAP As Boolean) As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cms As New SqlClient.SqlCommand
        Dim cms2 As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn

        'Llamada al SP
        cms.CommandText = "sp_NORVALOR_MOVIMIENTOBOVEDA_SelectConsolidado"
        cms.CommandType = CommandType.StoredProcedure
        cms.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        cms.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP


        'Establezco el SqlCommand
        da.SelectCommand = cms
        ' The procedure must return at least two result sets. If it returns fewer, the renaming
        ' below throws and the caller receives a fault.
        da.Fill(ds)

        ' Callers can then address the tables as "HDR" and "LINE" instead of by position.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cms.Connection.Close()
        cms.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Follows the same existence pattern as the vale check, keyed by transaction number and
    ''' branch: True only if the first result set has at least one row.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los movimientos de boveda que existen en el consolidado")>
    Public Function GetMovimientoBovedaExisteConsolidado(NroTransaccion As String, IDSucursal As String) As Boolean

        Dim cn As New SqlClient.SqlConnection
        Dim cms As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn

        'Llamada al SP
        cms.CommandText = "[sp_NORVALOR_MOVIMIENTOBOVEDA_Existe_Consolidado]"
        cms.CommandType = CommandType.StoredProcedure
        cms.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        cms.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

        'Establezco el SqlCommand
        da.SelectCommand = cms
        da.Fill(ds)

        cms.Connection.Close()
        cms.Connection.Dispose()

        ' A missing result set and an empty one are both treated as "not present".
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
    ''' Marks the vault movement as sent by transaction number alone, with no branch argument. It
    ''' returns SUCCESSFULL when rows were affected, UNSUCCESSFULL when none were, or the exception
    ''' message on error.
    ''' </summary>
    <WebMethod(Description:="Actualiza los movimientos de boveda hdr y line")>
    Public Function UpdateMovimientoBovedaEnviadoASAPConsolidado(NroTransaccion As String) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cms As New SqlClient.SqlCommand

        Try

            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_UpdateMovimientoBovedaEnviadoASAPConsolidado"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion

            cms.Connection.Open()

            ' A transaction number that matches nothing yields 0 affected rows, and the method
            ' reports UNSUCCESSFULL.
            If cms.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message

        Finally

            ' The connection is disposed whether the method returned a status or an error message.
            cn.Dispose()

        End Try

    End Function

#End Region

End Class
