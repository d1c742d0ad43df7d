Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Web
Imports System.EnterpriseServices
Imports System.Math
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Configuration.ConfigurationManager
Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Records a transfer to the vault as a header plus one line per row of DataMonedas.Tables(0),
    ''' all in one transaction. It returns "SUCCESSFULL" only after the commit; any failure returns
    ''' "UNSUCCESSFULL", with no detail. The Fecha and FechaContabilizado arguments are accepted,
    ''' but the server's current date is sent in their place.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza Pase a Boveda")>
    Public Function CreateUpdatePaseBoveda(ByVal Numero As String, ByVal CodApertura As String, ByVal CodCaja As String, ByVal NomCaja As String, ByVal Fecha As DateTime, ByVal TotalPase As Decimal, ByVal Usuario As String, ByVal Autorizado As String,
                                           ByVal Recibido As String, ByVal Contabilizado As Boolean, ByVal Rechazado As Boolean, ByVal FechaContabilizado As DateTime, ByVal Comentario As String, ByVal Comentario1 As String, ByVal DataMonedas As DataSet,
                                           ByVal idcajaoperativa As String, ByVal nomcajaoperativa As String, ByVal TasaUSD As Decimal, ByVal TasaEUR As Decimal, ByVal TasaCOP As Decimal, ByVal CodigoVendedorPOS As String, ByVal NombreVendedorPOS As String) As String
        Dim _SqlConnection1 As New SqlConnection
        Dim BackofficeCommand As New SqlCommand
        ' The transaction is declared outside the Try and starts as Nothing so that the inner
        ' catch in the loop can reach it to roll back.
        Dim Transaccion As SqlTransaction = Nothing
        Try
            _SqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            BackofficeCommand.Connection = _SqlConnection1
            BackofficeCommand.CommandText = "sp_NORVALOR_BOVEDAHDR_InsertUpdate"
            BackofficeCommand.CommandType = CommandType.StoredProcedure

            BackofficeCommand.Connection.Open()
            ' The transaction can only begin once the connection is open. Attaching it to the
            ' command puts the header and every line under the same commit.
            Transaccion = BackofficeCommand.Connection.BeginTransaction()
            BackofficeCommand.Transaction = Transaccion

            ' The header takes its number from the Numero argument. Each line instead takes its
            ' NroPase from its own DataMonedas row, so the client must keep the two equal.
            BackofficeCommand.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = Numero
            BackofficeCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            BackofficeCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            BackofficeCommand.Parameters.Add("@NomCaja", SqlDbType.NVarChar).Value = NomCaja
            ' Both dates receive the server's current date. The Fecha and FechaContabilizado
            ' arguments do not reach the database.
            BackofficeCommand.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = Date.Today
            BackofficeCommand.Parameters.Add("@Monto", SqlDbType.Decimal).Value = TotalPase
            BackofficeCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            BackofficeCommand.Parameters.Add("@Autorizado", SqlDbType.NVarChar).Value = Autorizado
            BackofficeCommand.Parameters.Add("@Recibido", SqlDbType.NVarChar).Value = Recibido
            BackofficeCommand.Parameters.Add("@Contabilizado", SqlDbType.Bit).Value = Contabilizado
            BackofficeCommand.Parameters.Add("@Rechazado", SqlDbType.Bit).Value = Rechazado
            BackofficeCommand.Parameters.Add("@FechaContabilizado", SqlDbType.DateTime).Value = Date.Today
            BackofficeCommand.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Comentario
            BackofficeCommand.Parameters.Add("@Comentario1", SqlDbType.NVarChar).Value = Comentario1
            ' The operating box arguments are stored as @CodBovedaPrincipal and @NombreBoveda. The
            ' same values are repeated on every line.
            BackofficeCommand.Parameters.Add("@CodBovedaPrincipal", SqlDbType.NVarChar).Value = idcajaoperativa
            BackofficeCommand.Parameters.Add("@NombreBoveda", SqlDbType.NVarChar).Value = nomcajaoperativa
            BackofficeCommand.Parameters.Add("@TasaUSD", SqlDbType.Decimal).Value = TasaUSD
            BackofficeCommand.Parameters.Add("@TasaEUR", SqlDbType.Decimal).Value = TasaEUR
            BackofficeCommand.Parameters.Add("@TasaCOP", SqlDbType.Decimal).Value = TasaCOP
            BackofficeCommand.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            BackofficeCommand.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar).Value = NombreVendedorPOS
            ' The header runs before any line, inside the open transaction. Its parameters are
            ' then cleared so the line procedure receives only its own set.
            BackofficeCommand.ExecuteNonQuery()
            BackofficeCommand.Parameters.Clear()

            BackofficeCommand.CommandText = "sp_NORVALOR_BOVEDALINE_InsertUpdate"
            BackofficeCommand.CommandType = CommandType.StoredProcedure
            ' Ten line parameters are declared empty and filled per row. The last seven get the
            ' method arguments here and are reassigned the same values in each iteration.
            BackofficeCommand.Parameters.Add("@NroPase", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@NroLinea", SqlDbType.Int)
            BackofficeCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@Fecha", SqlDbType.DateTime)
            BackofficeCommand.Parameters.Add("@Tipo_Pase", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@Monto", SqlDbType.Decimal)
            BackofficeCommand.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            BackofficeCommand.Parameters.Add("@CodBovedaPrincipal", SqlDbType.NVarChar).Value = idcajaoperativa
            BackofficeCommand.Parameters.Add("@NombreBoveda", SqlDbType.NVarChar).Value = nomcajaoperativa
            BackofficeCommand.Parameters.Add("@TasaUSD", SqlDbType.Decimal).Value = TasaUSD
            BackofficeCommand.Parameters.Add("@TasaEUR", SqlDbType.Decimal).Value = TasaEUR
            BackofficeCommand.Parameters.Add("@TasaCOP", SqlDbType.Decimal).Value = TasaCOP
            BackofficeCommand.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            BackofficeCommand.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar).Value = NombreVendedorPOS
            ' Every row of the first table becomes one line, with no check for deleted rows. A row
            ' in Deleted state throws on read and lands in the inner catch. An empty table writes
            ' the header alone, then commits.
            For i = 0 To DataMonedas.Tables(0).Rows.Count - 1
                Try
                    BackofficeCommand.Parameters("@NroPase").Value = DataMonedas.Tables(0).Rows(i).Item("NroPase")
                    ' The row column is read as "Nrolinea". DataRow lookup by name falls back to a
                    ' case-insensitive match, so a column spelled "NroLinea" also resolves.
                    BackofficeCommand.Parameters("@NroLinea").Value = DataMonedas.Tables(0).Rows(i).Item("Nrolinea")
                    BackofficeCommand.Parameters("@CodApertura").Value = DataMonedas.Tables(0).Rows(i).Item("CodApertura")
                    BackofficeCommand.Parameters("@CodCaja").Value = DataMonedas.Tables(0).Rows(i).Item("CodCaja")
                    BackofficeCommand.Parameters("@NomCaja").Value = DataMonedas.Tables(0).Rows(i).Item("NomCaja")
                    BackofficeCommand.Parameters("@Fecha").Value = Date.Today
                    BackofficeCommand.Parameters("@Tipo_Pase").Value = DataMonedas.Tables(0).Rows(i).Item("Tipo_Pase")
                    BackofficeCommand.Parameters("@TipoMoneda").Value = DataMonedas.Tables(0).Rows(i).Item("TipoMoneda")
                    BackofficeCommand.Parameters("@Monto").Value = DataMonedas.Tables(0).Rows(i).Item("Monto")
                    BackofficeCommand.Parameters("@Comentario").Value = DataMonedas.Tables(0).Rows(i).Item("Comentario")
                    BackofficeCommand.Parameters("@CodBovedaPrincipal").Value = idcajaoperativa
                    BackofficeCommand.Parameters("@NombreBoveda").Value = nomcajaoperativa
                    BackofficeCommand.Parameters("@TasaUSD").Value = TasaUSD
                    BackofficeCommand.Parameters("@TasaEUR").Value = TasaEUR
                    BackofficeCommand.Parameters("@TasaCOP").Value = TasaCOP
                    BackofficeCommand.Parameters("@CodigoVendedorPOS").Value = CodigoVendedorPOS
                    BackofficeCommand.Parameters("@NombreVendedorPOS").Value = NombreVendedorPOS
                    BackofficeCommand.ExecuteNonQuery()
                Catch ex As Exception
                    ' Any line failure rolls back the entire transaction, including the header
                    ' already written. The method then returns at once; Finally still closes and
                    ' disposes the connection.
                    Transaccion.Rollback()
                    Return "UNSUCCESSFULL"
                End Try
            Next
            ' The commit is reached only after every line has executed without error.
            Transaccion.Commit()
            Return "SUCCESSFULL"


        Catch ex As Exception
            ' This catch covers failures to open, begin, or write the header. The transaction is
            ' not rolled back explicitly here, but the connection close in Finally discards it.
            Return "UNSUCCESSFULL"
        Finally
            ' Close and Dispose run on every path, including the early returns inside the loop.
            _SqlConnection1.Close()
            _SqlConnection1.Dispose()



        End Try
    End Function

    ''' <summary>
    ''' Returns the lines of one vault transfer, looked up by its number. Fill opens and closes the
    ''' connection itself.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de la Tabla NORVALOR_BOVEDALINE")>
    Public Function GetPaseBovedaLine(ByVal NDocumento As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim Cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Calling the connection-string member with or without empty parentheses is the same call
        ' in Visual Basic.
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        cmd.Connection = _SqlConnection
        cmd.CommandText = "sp_NORVALOR_BOVEDALINE_selectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NDocumento
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns the DataSet produced by the correlative procedure for one box. Callers read the
    ''' current transfer number from it. Nothing is changed in the database.
    ''' </summary>
    <WebMethod(Description:="Devuelve correlativo de PASE A BOVEDA")>
    Public Function GetPaseBovedaCorrelativo(ByVal CodCaja As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _SqlDataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "NORVALOR_BOVEDAHDR_CORRELATIVO"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _SqlCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    ''' <summary>
    ''' Stores a box's next vault transfer number. It returns "SUCCESSFULL" when at least one row
    ''' changed, "UNSUCCESSFULL" when none did, or the exception message on failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo factura")>
    Public Function UpdateCorrelativoPaseBoveda(ByVal CodCaja As String, ByVal NumPaseBoveda As String) As String

        Dim _SqlConnection1 As New SqlConnection
        Dim BackofficeCommand As New SqlCommand

        ' The number stored is the result of IncDecFunc with mode "SUMA", not the caller's raw
        ' value. This call sits outside the Try, so an exception here reaches the caller as a
        ' fault instead of a message string.
        NumPaseBoveda = IncDecFunc(NumPaseBoveda, "SUMA")

        Try
            _SqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            BackofficeCommand.Connection = _SqlConnection1
            BackofficeCommand.CommandText = "NORVALOR_UpdateCorrelativoCajaPaseBoveda"
            BackofficeCommand.CommandType = CommandType.StoredProcedure
            ' Only this method trims CodCaja before sending it, so trailing spaces from the client
            ' do not prevent the box from matching.
            BackofficeCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
            BackofficeCommand.Parameters.Add("@NumPaseBoveda", SqlDbType.NVarChar).Value = NumPaseBoveda

            BackofficeCommand.Connection.Open()

            ' ExecuteNonQuery returns the affected-row count reported by the procedure. If the
            ' procedure suppresses row counts, the result is -1 and this method reports
            ' "UNSUCCESSFULL" even when the update took place.
            If BackofficeCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            ' On failure, the raw exception message is returned in place of a token. Callers must
            ' treat any text other than the two tokens as an error.
            Return ex.Message

        Finally
            _SqlConnection1.Close()
            _SqlConnection1.Dispose()

        End Try


    End Function

    ''' <summary>
    ''' Returns all vault transfer headers for one box and one opening. Setting CommandType after
    ''' the parameters has no effect on the result.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Pases a Boveda")>
    Public Function GetPasesBovedaSelectAll(ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _SqlDataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "sp_NORVALOR_BOVEDAHDR_SelectAll"
        _SqlCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        _SqlCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    ''' <summary>
    ''' Marks one transfer, identified by number, box and opening, as approved by the given user.
    ''' The result follows the same row-count rule: success only when the procedure reports at least
    ''' one affected row.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdatePasesBovedaAprobado(ByVal NroPase As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal Usuario As String) As String

        Dim _SqlConnection1 As New SqlConnection
        Dim BackofficeCommand As New SqlCommand

        Try
            _SqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            BackofficeCommand.Connection = _SqlConnection1
            BackofficeCommand.CommandText = "sp_NORVALOR_UPDATE_BOVEDAHDR_Aprobado"
            BackofficeCommand.CommandType = CommandType.StoredProcedure
            BackofficeCommand.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NroPase
            BackofficeCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            BackofficeCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            BackofficeCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

            BackofficeCommand.Connection.Open()

            If BackofficeCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message

        Finally
            _SqlConnection1.Close()
            _SqlConnection1.Dispose()

        End Try


    End Function


    ''' <summary>
    ''' Returns the lines of one transfer, selected by number, box and opening together.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la linea de la tabla")>
    Public Function GetBovedaLineSelectRow(ByVal NroPase As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _SqlDataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NroPase
        _SqlCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        _SqlCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        _SqlCommand.CommandText = "NORVALOR_BOVEDALINE_SelectRow"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdatePaseBovedaLineRechazado(ByVal NroPase As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal Motivo As String, ByVal Usuario As String) As String

        Dim _SqlConnection1 As New SqlConnection
        Dim BackofficeCommand As New SqlCommand

        Try
            _SqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            BackofficeCommand.Connection = _SqlConnection1
            BackofficeCommand.CommandText = "sp_NORVALOR_UPDATE_BOVEDAHDR_Rechazado"
            BackofficeCommand.CommandType = CommandType.StoredProcedure
            BackofficeCommand.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NroPase
            BackofficeCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            BackofficeCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            BackofficeCommand.Parameters.Add("@Motivo", SqlDbType.NVarChar).Value = Motivo
            BackofficeCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

            BackofficeCommand.Connection.Open()

            If BackofficeCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message

        Finally
            _SqlConnection1.Close()
            _SqlConnection1.Dispose()

        End Try


    End Function


    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function ListadoPasesLiberadosRechazadosXEstatus(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Estatus As String, ByVal CodCaja As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _DataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "sp_NORVALOR_BOVEDAHDR_LiberadosRechazadosXEstatus"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _SqlCommand.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = FechaInicio
        _SqlCommand.Parameters.Add("@Fecha1", SqlDbType.DateTime).Value = FechaFin
        _SqlCommand.Parameters.Add("@Estatus", SqlDbType.NVarChar).Value = Estatus
        _SqlCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        _DataAdapter.SelectCommand = _SqlCommand
        _DataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla pases a boveda")>
    Public Function ListadoTodosPasesLiberadosRechazados(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Caja As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _DataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "sp_NORVALOR_BOVEDAHDR_TodosLiberadosRechazados"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _SqlCommand.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = FechaInicio
        _SqlCommand.Parameters.Add("@Fecha1", SqlDbType.DateTime).Value = FechaFin
        _SqlCommand.Parameters.Add("@Caja", SqlDbType.NVarChar).Value = Caja
        _DataAdapter.SelectCommand = _SqlCommand
        _DataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    ''' <summary>
    ''' Returns a count instead of a DataSet. It takes only the first column of the first row and
    ''' ignores everything else. For example, a result row holding 7 gives 7, while no result set,
    ''' no rows, or a NULL value all give 0.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetCantidadCombosyPromocionesActivas() As Integer
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _DataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "NORVALOR_PROMOCIONHDR_COMBOHDR_SelectCantidadPromoyCombosActivos"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _DataAdapter.SelectCommand = _SqlCommand
        _DataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        If _DataSet.Tables.Count > 0 Then
            If _DataSet.Tables(0).Rows.Count > 0 Then
                If IsDBNull(_DataSet.Tables(0).Rows(0).Item(0)) Then
                    Return 0
                Else
                    ' CInt converts the first column's value and throws for values outside the
                    ' integer range. Fractional values are rounded to the nearest even number, so
                    ' 2.5 becomes 2.
                    Return CInt(_DataSet.Tables(0).Rows(0).Item(0))
                End If
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the list of active combos and promotions, with no filter parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetListaCombosyPromocionesActivas() As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _DataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "NORVALOR_PROMOCIONHDR_COMBOHDR_SelectListaPromoyCombosActivos"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _DataAdapter.SelectCommand = _SqlCommand
        _DataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    ''' <summary>
    ''' The four search strings are passed to the procedure unchanged. How they combine into a
    ''' search is decided in the database.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetArticuloTodosBusquedaArticulo(ByVal Cadena As String, ByVal Cadena1 As String, ByVal Cadena2 As String, ByVal Cadena3 As String) As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _DataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection
        _SqlCommand.CommandText = "NORVALOR_ARTICULO_SelectAllBusquedaArticulo"
        _SqlCommand.Parameters.Add("@Cadena", SqlDbType.NVarChar).Value = Cadena
        _SqlCommand.Parameters.Add("@Cadena1", SqlDbType.NVarChar).Value = Cadena1
        _SqlCommand.Parameters.Add("@Cadena2", SqlDbType.NVarChar).Value = Cadena2
        _SqlCommand.Parameters.Add("@Cadena3", SqlDbType.NVarChar).Value = Cadena3
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _DataAdapter.SelectCommand = _SqlCommand
        _DataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()
        Return _DataSet
    End Function

    ''' <summary>
    ''' Returns all result sets of the combo query procedure, which takes no parameters. Database
    ''' errors are not caught and reach the caller as a fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet del combo")>
    Public Function ConsultarCombos() As DataSet
        Dim _SqlConnection As New SqlConnection
        Dim _SqlCommand As New SqlCommand
        Dim _SqlDataAdapter As New SqlDataAdapter
        Dim _DataSet As New DataSet
        _SqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString()
        _SqlCommand.Connection = _SqlConnection

        _SqlCommand.CommandText = "sp_norvalor_ConsultarCombos"
        _SqlCommand.CommandType = CommandType.StoredProcedure
        _SqlDataAdapter.SelectCommand = _SqlCommand
        _SqlDataAdapter.Fill(_DataSet)
        _SqlCommand.Connection.Close()
        _SqlCommand.Connection.Dispose()

        Return _DataSet
    End Function

End Class
