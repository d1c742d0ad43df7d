' Publishes SOAP web methods that store and read back collection receipts (recibos de cobro) and
' change records (vueltos) for a point-of-sale client, all through stored procedures on the
' database behind NORVALOR_BACKOFICE_ConnectionString. A receipt is saved as one header row and
' then its lines, inside one SQL transaction. A per-register correlative is read with
' GetNextCorrelativoReciboCobro and advanced with UpdateCorrelativoReciboCobro; these are separate
' calls, so the caller must sequence them. The reprint methods return whatever result sets their
' procedures produce. CreateVueltosOM inserts change rows one by one without a transaction.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports Newtonsoft.Json
Imports System.Web

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "ReciboCobro"

    ''' <summary>
    ''' Expects ReciboCobro.Tables(0) to hold the header in its first row and Tables(1) to hold the
    ''' lines. The call returns "SUCCESSFUL" only after the commit, and any failure surfaces to the
    ''' SOAP caller as an exception. The TasaDolar argument is not read; exchange rates come from
    ''' the header and line columns.
    ''' </summary>
    <WebMethod(Description:="Envia Recibo de Cobro al POS")>
    Public Function CreateUpdateReciboCobroTrans(ReciboCobro As DataSet, TasaDolar As Decimal) As String

        ' Declared outside the Try so the Finally block can dispose it on both the success path
        ' and the error path.
        Dim cn As New SqlConnection

        Try

            Dim cmd As New SqlCommand
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Dim da As New SqlDataAdapter
            Dim j As Int16 = 0

            Dim vTable As String = "RECIBOCOBROHDR"

            cmd.Connection = cn
            cmd.Connection.Open()
            ' The transaction is bound to the command, so every ExecuteNonQuery below, for the
            ' header and for each line, joins it until Commit.
            cmd.Transaction = cn.BeginTransaction()

            'Inserta la cabecera de la nota
            cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmd.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmd.Parameters.Add("@Hora", SqlDbType.Time)

            ' Only row 0 of Tables(0) is read, and any extra header rows are ignored. Values are
            ' passed as they are in the DataRow, so a DBNull cell reaches the procedure as SQL
            ' NULL. A missing column throws, and the error path then rolls everything back.
            cmd.Parameters("@NroRecibo").Value = ReciboCobro.Tables(0).Rows(0).Item("NroRecibo")
            cmd.Parameters("@CodCliente").Value = ReciboCobro.Tables(0).Rows(0).Item("CodCliente")
            cmd.Parameters("@NomCliente").Value = ReciboCobro.Tables(0).Rows(0).Item("NomCliente")
            cmd.Parameters("@TotalDeuda").Value = ReciboCobro.Tables(0).Rows(0).Item("TotalDeuda")
            cmd.Parameters("@TotalAbonado").Value = ReciboCobro.Tables(0).Rows(0).Item("TotalAbonado")

            cmd.Parameters("@MontoSinAplicar").Value = ReciboCobro.Tables(0).Rows(0).Item("MontoSinAplicar")

            cmd.Parameters("@TotalDeudaUSD").Value = ReciboCobro.Tables(0).Rows(0).Item("TotalDeudaUSD")
            cmd.Parameters("@TotalAbonadoUSD").Value = ReciboCobro.Tables(0).Rows(0).Item("TotalAbonadoUSD")
            cmd.Parameters("@MontoSinAplicarUSD").Value = ReciboCobro.Tables(0).Rows(0).Item("MontoSinAplicarUSD")

            ' The server clock, not the client, sets the receipt date. Fecha, FechaCreacion and
            ' FechaModificacion all get the server's current date, and Hora gets its time of day.
            cmd.Parameters("@Fecha").Value = DateTime.Today
            cmd.Parameters("@CodCaja").Value = ReciboCobro.Tables(0).Rows(0).Item("CodCaja")
            cmd.Parameters("@NomCaja").Value = ReciboCobro.Tables(0).Rows(0).Item("NomCaja")
            ' A new receipt is always stored as not yet sent and not voided, whatever the incoming
            ' row contains.
            cmd.Parameters("@EnviadoASAP").Value = False
            cmd.Parameters("@CodApertura").Value = ReciboCobro.Tables(0).Rows(0).Item("CodApertura")
            cmd.Parameters("@NomVendedorPOS").Value = ReciboCobro.Tables(0).Rows(0).Item("NomVendedorPOS")
            cmd.Parameters("@CodigoVendedorPOS").Value = ReciboCobro.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cmd.Parameters("@Anulado").Value = False
            cmd.Parameters("@TasaUsd").Value = ReciboCobro.Tables(0).Rows(0).Item("TasaUsd")
            cmd.Parameters("@TasaEUR").Value = ReciboCobro.Tables(0).Rows(0).Item("TasaEUR")
            cmd.Parameters("@TasaCOP").Value = ReciboCobro.Tables(0).Rows(0).Item("TasaCOP")
            cmd.Parameters("@FechaCreacion").Value = DateTime.Today
            cmd.Parameters("@FechaModificacion").Value = DateTime.Today
            cmd.Parameters("@Hora").Value = DateTime.Now.TimeOfDay

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROHDR"
            ' The header and lines share one transaction. If a later line fails, the header and
            ' any lines already written are rolled back.
            cmd.ExecuteNonQuery()

            ' The line procedure takes a different parameter list, for example @NFactura and
            ' @NumFactFiscal but not @NomCliente. The header parameters are removed so they are
            ' not sent with each line call.
            cmd.Parameters.Clear()

            'Generar Todas las Lineas de la Nota
            cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            cmd.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmd.Parameters.Add("@CodCajaFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodAperturaFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmd.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmd.Parameters.Add("@Hora", SqlDbType.Time)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            vTable = "RECIBOCOBROLINE"
            cmd.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROLINE"

            ' The parameter objects are created once and their values are overwritten on each
            ' pass. If Tables(1) is empty, the loop does nothing, and the header alone is
            ' committed.
            For k As Integer = 0 To ReciboCobro.Tables(1).Rows.Count - 1
                ' Rows marked Deleted in the incoming DataSet are skipped. Reading their fields
                ' would throw, because a deleted row has no current version.
                If ReciboCobro.Tables(1).Rows(k).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@NroRecibo").Value = ReciboCobro.Tables(1).Rows(k).Item("NroRecibo")
                    cmd.Parameters("@NFactura").Value = ReciboCobro.Tables(1).Rows(k).Item("NFactura")
                    cmd.Parameters("@NroCobro").Value = ReciboCobro.Tables(1).Rows(k).Item("NroCobro")
                    cmd.Parameters("@RefFactCredito").Value = ReciboCobro.Tables(1).Rows(k).Item("RefFactCredito")

                    cmd.Parameters("@TotalDeuda").Value = ReciboCobro.Tables(1).Rows(k).Item("TotalDeuda")
                    cmd.Parameters("@TotalAbonado").Value = ReciboCobro.Tables(1).Rows(k).Item("TotalAbonado")

                    cmd.Parameters("@MontoSinAplicar").Value = ReciboCobro.Tables(1).Rows(k).Item("MontoSinAplicar")

                    cmd.Parameters("@TotalDeudaUSD").Value = ReciboCobro.Tables(1).Rows(k).Item("TotalDeudaUSD")
                    cmd.Parameters("@TotalAbonadoUSD").Value = ReciboCobro.Tables(1).Rows(k).Item("TotalAbonadoUSD")

                    cmd.Parameters("@MontoSinAplicarUSD").Value = ReciboCobro.Tables(1).Rows(k).Item("MontoSinAplicarUSD")

                    ' As in the header, the line dates and time come from the server clock at the
                    ' moment each line is written. Lines written a moment apart can therefore
                    ' carry slightly different Hora values.
                    cmd.Parameters("@Fecha").Value = DateTime.Today()
                    cmd.Parameters("@CodCaja").Value = ReciboCobro.Tables(1).Rows(k).Item("CodCaja")
                    cmd.Parameters("@NomCaja").Value = ReciboCobro.Tables(1).Rows(k).Item("NomCaja")
                    cmd.Parameters("@CodApertura").Value = ReciboCobro.Tables(1).Rows(k).Item("CodApertura")
                    cmd.Parameters("@FechaFactura").Value = ReciboCobro.Tables(1).Rows(k).Item("FechaFactura")
                    cmd.Parameters("@CodCajaFactura").Value = ReciboCobro.Tables(1).Rows(k).Item("CodCajaFactura")
                    cmd.Parameters("@CodAperturaFactura").Value = ReciboCobro.Tables(1).Rows(k).Item("CodAperturaFactura")
                    cmd.Parameters("@CodigoVendedorPOS").Value = ReciboCobro.Tables(1).Rows(k).Item("CodigoVendedorPOS")
                    cmd.Parameters("@Anulado").Value = False
                    cmd.Parameters("@TasaUsd").Value = ReciboCobro.Tables(1).Rows(k).Item("TasaUsd")
                    cmd.Parameters("@TasaEUR").Value = ReciboCobro.Tables(1).Rows(k).Item("TasaEUR")
                    cmd.Parameters("@TasaCOP").Value = ReciboCobro.Tables(1).Rows(k).Item("TasaCOP")
                    cmd.Parameters("@FechaCreacion").Value = DateTime.Today()
                    cmd.Parameters("@FechaModificacion").Value = DateTime.Today()
                    cmd.Parameters("@Hora").Value = DateTime.Now.TimeOfDay()
                    cmd.Parameters("@EnviadoASAP").Value = False
                    cmd.Parameters("@NumFactFiscal").Value = ReciboCobro.Tables(1).Rows(k).Item("NumFactFiscal")

                    cmd.ExecuteNonQuery()
                End If


            Next

            ' The commit happens only after every non-deleted line has been inserted, so the
            ' header and all its lines become visible together.
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Only the message text of the caught exception is passed on. The caller gets a new
            ' exception without the original type or stack trace. Because there is no commit on
            ' this path, disposing the connection in Finally discards the open transaction.
            Throw New Exception(Err.Description)
        Finally
            ' Runs after a Return or a throw. On success the connection was already closed and
            ' disposed above, and this second Dispose has no further effect.
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the next receipt number for one register as a string. It only reads the value; it
    ''' does not reserve the number.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero  de nota de entrega")>
    Public Function GetNextCorrelativoReciboCobro(CodCaja As String) As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POSGetNextReciboCobroXcaja"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again after reading, so there is
        ' no explicit Open here.
        da.Fill(ds)

        ' A NULL in the first cell of the first row means the register has no correlative yet, and
        ' numbering starts at "RC-00000001". If the procedure returns no rows at all, Rows(0)
        ' throws instead.
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            GetNextCorrelativoReciboCobro = "RC-00000001"
        Else
            ' The cell value is converted to the String return type implicitly, so whatever format
            ' the procedure stores is returned unchanged.
            GetNextCorrelativoReciboCobro = ds.Tables(0).Rows(0).Item(0)
        End If


    End Function

    ''' <summary>
    ''' Stores a new correlative for the register. The value passed in is not stored as it is: it
    ''' goes through IncDecFunc first.
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo de Anticipo Cliente por caja")>
    Public Function UpdateCorrelativoReciboCobro(Correlativo As String, CodCaja As String) As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand

        ' This call is outside the Try, so an exception from IncDecFunc propagates to the caller.
        ' Errors inside the Try are instead returned as text.
        Correlativo = IncDecFunc(Correlativo, "SUMA")

        ' Unlike CreateUpdateReciboCobroTrans, this method reports failures through its return
        ' value rather than by throwing.
        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_UpdateCorrelativoCajaReciboCobro"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
            cmd.Parameters.Add("@Correlativo", SqlDbType.NVarChar).Value = Correlativo

            cmd.Connection.Open()

            Dim RetVal As Integer
            RetVal = cmd.ExecuteNonQuery()

            ' The result depends on the rows-affected count. If no row matches CodCaja the result
            ' is "UNSUCCESSFULL". ExecuteNonQuery also returns -1 when the procedure runs with SET
            ' NOCOUNT ON, and that case lands here as well.
            If RetVal > 0 Then
                UpdateCorrelativoReciboCobro = "SUCCESSFULL"
            Else
                UpdateCorrelativoReciboCobro = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' The caller gets the exception message as the return string, so it must compare
            ' against "SUCCESSFUL" rather than test for success by an empty or error value.
            UpdateCorrelativoReciboCobro = ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the receipt headers the reprint procedure selects for one client. Every result set
    ''' the procedure yields becomes a table with its default ADO.NET name (Table, Table1, and so
    ''' on).
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Recibo de Cobro")>
    Public Function GetReciboCobroReimpresion(CodCliente As String) As DataSet
        'Declaracion
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBROHDR_SelectRowReimpresion"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        da.SelectCommand = cmd
        ' Fill manages opening and closing the connection, so the connection is already closed by
        ' the time the following lines run.
        da.Fill(ds)

        ' Close on an already closed connection has no effect; Dispose then releases the
        ' connection object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns the receipt lines for reprinting. A receipt is identified by three values together:
    ''' the number, the register (CodCaja) and the register opening (CodApertura).
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Recibo de Cobro")>
    Public Function GetReciboCobroDetalleReimpresion(NDocumento As String, CodCaja As String, CodApertura As String) As DataSet
        'Declaracion
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBROLINE_SelectRowDetalleReimpresion"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumRecibo", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns the header and lines of one receipt in a single call, so a reprint can be built from
    ''' one round trip.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Recibo de Cobro")>
    Public Function GetTablasReciboCobroByCodigoReimpresion(NDocumento As String, CodCaja As String, CodApertura As String) As DataSet
        'Declaracion
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBRO_SelectRowReimpresionByCodigo"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumRecibo", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        ' The renaming assumes the procedure returns at least two result sets, the header first
        ' and then the lines. With fewer than two, Tables(1) throws after the data has already
        ' been read.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function


#End Region


#Region "Vueltos OM"

    ''' <summary>
    ''' Looks up change records by collection number, register and register opening. Only the first
    ''' result set is renamed "HDR"; any others keep their default names.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de vueltos")>
    Public Function GetTablaVueltosSelectRow(NDocumento As String, CodCaja As String, CodApertura As String) As DataSet
        'Declaracion
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_VUELTO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        ' Renaming requires at least one result set. A procedure that returns none makes Tables(0)
        ' throw.
        ds.Tables(0).TableName = "HDR"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Inserts one change record per non-deleted row of Cobro.Tables(0). No transaction is used, so
    ''' each insert is committed on its own. If row k fails, rows before it stay in the database and
    ''' the caller gets an exception.
    ''' </summary>
    <WebMethod(Description:="Crea el registros de los vueltos")>
    Public Function CreateVueltosOM(Cobro As DataSet) As String

        Dim cn As New SqlConnection

        Try

            Dim cmd As New SqlCommand
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            ' The connection is opened once and reused for every row, and the parameter objects
            ' are created once and refilled on each pass.
            cmd.Connection.Open()

            'HDR
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@MontoVuelto", SqlDbType.Decimal)
            cmd.Parameters.Add("@Tasa", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@NumLinea", SqlDbType.Int)
            cmd.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_Insert_VueltosOM"

            For k As Integer = 0 To Cobro.Tables(0).Rows.Count - 1
                If Cobro.Tables(0).Rows(k).RowState <> DataRowState.Deleted Then

                    cmd.Parameters("@NumFactura").Value = Cobro.Tables(0).Rows(k).Item("NumFactura")
                    ' FechaFactura is not read from the row; the server's current date is stored
                    ' for every change record.
                    cmd.Parameters("@FechaFactura").Value = DateTime.Today
                    cmd.Parameters("@CodCliente").Value = Cobro.Tables(0).Rows(k).Item("CodCliente")
                    cmd.Parameters("@NomCliente").Value = Cobro.Tables(0).Rows(k).Item("NomCliente")
                    cmd.Parameters("@NCobro").Value = Cobro.Tables(0).Rows(k).Item("NCobro")
                    cmd.Parameters("@CodCaja").Value = Cobro.Tables(0).Rows(k).Item("CodCaja")
                    cmd.Parameters("@NomCaja").Value = Cobro.Tables(0).Rows(k).Item("NomCaja")
                    cmd.Parameters("@CodApertura").Value = Cobro.Tables(0).Rows(k).Item("CodApertura")
                    cmd.Parameters("@MontoVuelto").Value = Cobro.Tables(0).Rows(k).Item("MontoVuelto")
                    cmd.Parameters("@Tasa").Value = Cobro.Tables(0).Rows(k).Item("Tasa")
                    cmd.Parameters("@TotalUsd").Value = Cobro.Tables(0).Rows(k).Item("TotalUsd")
                    cmd.Parameters("@TipoMoneda").Value = Cobro.Tables(0).Rows(k).Item("TipoMoneda")
                    cmd.Parameters("@TipoCobro").Value = Cobro.Tables(0).Rows(k).Item("TipoCobro")
                    cmd.Parameters("@CodigoVendedorPOS").Value = Cobro.Tables(0).Rows(k).Item("CodigoVendedorPOS")
                    cmd.Parameters("@NombreVendedorPOS").Value = Cobro.Tables(0).Rows(k).Item("NombreVendedorPOS")
                    cmd.Parameters("@TasaUSD").Value = Cobro.Tables(0).Rows(k).Item("TasaUSD")
                    cmd.Parameters("@TasaEUR").Value = Cobro.Tables(0).Rows(k).Item("TasaEUR")
                    cmd.Parameters("@TasaCOP").Value = Cobro.Tables(0).Rows(k).Item("TasaCOP")
                    ' The line number comes from the row's position in the table, not from a count
                    ' of rows actually inserted. With rows 0, 1 and 2 where row 1 is Deleted, the
                    ' stored NumLinea values are 1 and 3.
                    cmd.Parameters("@NumLinea").Value = k + 1
                    cmd.Parameters("@NumFactFiscal").Value = Cobro.Tables(0).Rows(k).Item("NumFactFiscal")

                    cmd.ExecuteNonQuery()
                End If
            Next

            ' Reached only after every row has been sent. With an empty table, nothing is inserted
            ' and the result is still "SUCCESSFUL".
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' As in the receipt method, only the message text is rethrown. Inserts that finished
            ' before the failure are not undone.
            Throw New Exception(Err.Description)
        Finally
            cn.Dispose()
        End Try

    End Function

#End Region

End Class
