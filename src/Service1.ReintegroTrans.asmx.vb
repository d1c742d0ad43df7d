Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.Mail
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data.OracleClient
Imports WSPOS.AccesoDatos_Oracle

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Reintegro"

    ''' <summary>
    ''' Loads one refund, header and lines, keyed only by refund number and register code; unlike
    ''' the stand-alone lookups, no opening code is sent. The HDR and LINE renaming below needs at
    ''' least two result sets, otherwise Tables(1) throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Reintegros")> _
    Public Function GetTablaReitegroByCodigo(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet

        Dim cn As New SqlConnection
        Dim cms As New SqlCommand
        Dim cms1 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "NORVALOR_REINTEGRO_SelectRow"
        cms.CommandType = CommandType.StoredProcedure

        cms.Parameters.Add("@NroReint", SqlDbType.NVarChar).Value = NDocumento
        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cms
        ' Fill opens and closes the connection itself; an exception here reaches the caller as a
        ' fault before any renaming happens.
        da.Fill(ds)


        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"


        cms.Connection.Close()
        cms.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Computes the next refund number for a register. The series code comes from row 0 of the
    ''' first table returned by GetCajaSelectCorrelativos, so a register without such a row makes
    ''' this method throw before the numbering query runs. Three cases give the first number of the
    ''' series: no result set, no rows, or a null first column. For example, series "A1" yields
    ''' "A1-00000001". Otherwise the value found goes to IncDecFunc with "SUMA", and its return
    ''' value is the answer.
    ''' </summary>
    <WebMethod(Description:="Devuelve siguiente numero de reitegro")> _
    Public Function GetNextNumReintegro(ByVal CodCaja As String) As String

        Dim cn As New SqlConnection
        Dim cms As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim s As New DataSet

        ' This call comes first because both the procedure parameter and every fallback number
        ' depend on CodSeriePOS.
        s = GetCajaSelectCorrelativos(CodCaja)

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "NORVALOR_REINTEGROHDR_GetNextNumReintegro_ByCaja"
        cms.CommandType = CommandType.StoredProcedure

        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cms.Parameters.Add("@CodSerieCaja", SqlDbType.NVarChar).Value = s.Tables(0).Rows(0).Item("CodSeriePOS")

        da.SelectCommand = cms
        da.Fill(ds)

        ' Only column 0 of row 0 of the first result set is consulted, whatever else the procedure
        ' returns.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                If IsDBNull(ds.Tables(0).Rows(0).Item(0)) = True Then
                    Return String.Format("{0}-00000001", s.Tables(0).Rows(0).Item("CodSeriePOS"))
                Else
                    Return IncDecFunc(ds.Tables(0).Rows(0).Item(0), "SUMA")
                End If
            Else
                Return String.Format("{0}-00000001", s.Tables(0).Rows(0).Item("CodSeriePOS"))
            End If
        Else
            Return String.Format("{0}-00000001", s.Tables(0).Rows(0).Item("CodSeriePOS"))
        End If

    End Function

    ''' <summary>
    ''' Writes a refund and its cash denominations in one SqlTransaction, in this order:
    ''' denominations, header, lines. Denominations are optional and are written only when
    ''' Denominacion has a first table with at least one row. Header values come from row 0 of
    ''' Reintegro.Tables(0), and lines come from every row of Reintegro.Tables(1) that is not marked
    ''' Deleted.
    ''' </summary>
    <WebMethod(Description:="Envia cobro al POS")> _
    Public Function CreateUpdateReintegroTrans(ByVal Reintegro As DataSet, ByVal Denominacion As DataSet) As String
        Dim stab As String
        Dim cn As New SqlConnection
        Dim tr As SqlTransaction = Nothing
        Try

            Dim cms As New SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cms.Parameters.Clear()
            cms.Connection = cn
            cms.Connection.Open()
            ' The command must carry the transaction before its first ExecuteNonQuery; otherwise
            ' SqlClient rejects the command while the connection has a pending transaction.
            tr = cn.BeginTransaction()
            cms.Transaction = tr

            If Denominacion.Tables.Count > 0 Then
                If Denominacion.Tables(0).Rows.Count > 0 Then
                    cms.Parameters.Clear()
                    cms.Parameters.Add("@NCobro", SqlDbType.NVarChar)
                    cms.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    cms.Parameters.Add("@Fecha", SqlDbType.Date)
                    cms.Parameters.Add("@Denominacion", SqlDbType.Int)
                    cms.Parameters.Add("@Serial", SqlDbType.NVarChar)
                    cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    cms.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                    cms.Parameters.Add("@MontoPago", SqlDbType.Decimal)
                    cms.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                    cms.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                    cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    cms.Parameters.Add("@NumLinea", SqlDbType.Int)
                    cms.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

                    stab = "DENOMINACIONUS REINTEGRO"
                    cms.CommandType = CommandType.StoredProcedure
                    cms.CommandText = "NORVALOR_INSERTAR_DENOMINACIONUS"

                    ' Each denomination is linked to the refund through header fields, not its own
                    ' row. @NCobro gets the refund number, @NFactura the NumNC value, and
                    ' @CodApertura and @NumFactFiscal are also taken from Reintegro's header row.
                    For xa As Integer = 0 To Denominacion.Tables(0).Rows.Count - 1
                        ' Rows marked Deleted are skipped, because their current values can no
                        ' longer be read through Item.
                        If Not (Denominacion.Tables(0).Rows(xa).RowState = DataRowState.Deleted) Then
                            cms.Parameters("@NCobro").Value = Reintegro.Tables(0).Rows(0).Item("NroReInt")
                            cms.Parameters("@NFactura").Value = Reintegro.Tables(0).Rows(0).Item("NumNC")
                            ' The date is the web server's current date, not a value from the
                            ' incoming data.
                            cms.Parameters("@Fecha").Value = DateTime.Today
                            cms.Parameters("@Denominacion").Value = Denominacion.Tables(0).Rows(xa).Item("denominacion")
                            cms.Parameters("@Serial").Value = Denominacion.Tables(0).Rows(xa).Item("Serial")
                            cms.Parameters("@Codcaja").Value = Denominacion.Tables(0).Rows(xa).Item("Codcaja")
                            cms.Parameters("@Comentario").Value = Denominacion.Tables(0).Rows(xa).Item("Comentario")
                            cms.Parameters("@MontoPago").Value = Denominacion.Tables(0).Rows(xa).Item("MontoPago")
                            cms.Parameters("@TipoMoneda").Value = Denominacion.Tables(0).Rows(xa).Item("TipoMoneda")
                            cms.Parameters("@TipoTransaccion").Value = Denominacion.Tables(0).Rows(xa).Item("TipoTransaccion")
                            cms.Parameters("@CodApertura").Value = Reintegro.Tables(0).Rows(0).Item("CodApertura")
                            ' NumLinea is the loop index plus one, counted over all rows including
                            ' skipped ones. Rows 0, 1 (deleted) and 2 are written with NumLinea 1
                            ' and 3, leaving a gap at 2.
                            cms.Parameters("@NumLinea").Value = xa + 1
                            cms.Parameters("@NumFactFiscal").Value = Reintegro.Tables(0).Rows(0).Item("NumNCFiscal")

                            cms.ExecuteNonQuery()
                        End If
                    Next
                End If
            End If

            ' Clearing is needed whether or not denominations were written, since the header
            ' procedure takes its own parameter set.
            cms.Parameters.Clear()
            cms.Parameters.Add("@NroReInt", SqlDbType.NVarChar)
            cms.Parameters.Add("@Fecha", SqlDbType.DateTime)
            cms.Parameters.Add("@Hora", SqlDbType.Time)
            cms.Parameters.Add("@Rif", SqlDbType.NVarChar)
            cms.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cms.Parameters.Add("@Monto", SqlDbType.Decimal)
            cms.Parameters.Add("@MontoUsd", SqlDbType.Decimal)
            cms.Parameters.Add("@NumNC", SqlDbType.NVarChar)
            cms.Parameters.Add("@NumNCFiscal", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cms.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cms.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodSerieCaja", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cms.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cms.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cms.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cms.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cms.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cms.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cms.Parameters.Add("@Orden", SqlDbType.Int)
            cms.Parameters.Add("@Error", SqlDbType.NVarChar)

            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "NORVALOR_INSERTAR_REINTEGROHDR"

            stab = "REINTEGROHDR"

            cms.Parameters("@NroReInt").Value = Reintegro.Tables(0).Rows(0).Item("NroReInt")
            ' Fecha, Hora, FechaCreacion and FechaModificacion come from the web server's clock at
            ' the time of this call, so any dates in the incoming header row are not used. Each
            ' Today or Now call reads the clock separately.
            cms.Parameters("@Fecha").Value = DateTime.Today
            cms.Parameters("@Hora").Value = DateTime.Now.TimeOfDay()
            cms.Parameters("@Rif").Value = Reintegro.Tables(0).Rows(0).Item("Rif")
            cms.Parameters("@NomCliente").Value = Reintegro.Tables(0).Rows(0).Item("NomCliente")
            cms.Parameters("@Monto").Value = Reintegro.Tables(0).Rows(0).Item("Monto")
            cms.Parameters("@MontoUsd").Value = Reintegro.Tables(0).Rows(0).Item("MontoUsd")
            cms.Parameters("@NumNC").Value = Reintegro.Tables(0).Rows(0).Item("NumNC")
            cms.Parameters("@NumNCFiscal").Value = Reintegro.Tables(0).Rows(0).Item("NumNCFiscal")
            cms.Parameters("@CodCliente").Value = Reintegro.Tables(0).Rows(0).Item("CodCliente")
            cms.Parameters("@NCorteZ").Value = Reintegro.Tables(0).Rows(0).Item("NCorteZ")
            cms.Parameters("@CodCaja").Value = Reintegro.Tables(0).Rows(0).Item("CodCaja")
            cms.Parameters("@NomCaja").Value = Reintegro.Tables(0).Rows(0).Item("NomCaja")
            cms.Parameters("@CodApertura").Value = Reintegro.Tables(0).Rows(0).Item("CodApertura")
            cms.Parameters("@CodSerieCaja").Value = Reintegro.Tables(0).Rows(0).Item("CodSerieCaja")
            cms.Parameters("@CodigoVendedorPOS").Value = Reintegro.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cms.Parameters("@Usuario").Value = Reintegro.Tables(0).Rows(0).Item("Usuario")
            cms.Parameters("@TasaUSD").Value = Reintegro.Tables(0).Rows(0).Item("TasaUSD")
            cms.Parameters("@TasaEUR").Value = Reintegro.Tables(0).Rows(0).Item("TasaEUR")
            cms.Parameters("@TasaCOP").Value = Reintegro.Tables(0).Rows(0).Item("TasaCOP")
            cms.Parameters("@FechaCreacion").Value = DateTime.Today
            cms.Parameters("@FechaModificacion").Value = DateTime.Today
            cms.Parameters("@Orden").Value = Reintegro.Tables(0).Rows(0).Item("Orden")
            ' @Error is always sent as an empty string when the header is inserted.
            cms.Parameters("@Error").Value = ""

            cms.ExecuteNonQuery()

            ' The line procedure takes a different parameter list, so the header parameters are
            ' cleared before it is prepared.
            cms.Parameters.Clear()

            cms.Parameters.Add("@NroReInt", SqlDbType.NVarChar)
            cms.Parameters.Add("@NroLinea", SqlDbType.Int)
            cms.Parameters.Add("@Fecha", SqlDbType.DateTime)
            cms.Parameters.Add("@NumNC", SqlDbType.NVarChar)
            cms.Parameters.Add("@NumNCFiscal", SqlDbType.NVarChar)
            cms.Parameters.Add("@Monto", SqlDbType.Decimal)
            cms.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            cms.Parameters.Add("@FormadePago", SqlDbType.NVarChar)
            cms.Parameters.Add("@NTransaccion", SqlDbType.NVarChar)
            cms.Parameters.Add("@NroLote", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar)
            cms.Parameters.Add("@NombreBanco", SqlDbType.NVarChar)
            cms.Parameters.Add("@CuentaSAP", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            cms.Parameters.Add("@PorcISLR", SqlDbType.NVarChar)
            cms.Parameters.Add("@MontoISLR", SqlDbType.Decimal)
            cms.Parameters.Add("@PorcITF", SqlDbType.NVarChar)
            cms.Parameters.Add("@MontoITF", SqlDbType.Decimal)
            cms.Parameters.Add("@MontoUsd", SqlDbType.Decimal)
            cms.Parameters.Add("@BancoTransferenciaOM", SqlDbType.NVarChar)
            cms.Parameters.Add("@NTransaccionOM", SqlDbType.NVarChar)
            cms.Parameters.Add("@TipoMonedaOM", SqlDbType.NVarChar)
            cms.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cms.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cms.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cms.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cms.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cms.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cms.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cms.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar)

            stab = "REINTEGROLINE"

            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "NORVALOR_INSERTAR_REINTEGROLINE"

            ' Deleted line rows are skipped here too. Unlike the denominations, NroLinea comes
            ' from the row itself, so skipping does not shift the numbering. Fecha is again the
            ' server's current date.
            For i As Integer = 0 To Reintegro.Tables(1).Rows.Count - 1
                If Not (Reintegro.Tables(1).Rows(i).RowState = DataRowState.Deleted) Then
                    cms.Parameters("@NroReInt").Value = Reintegro.Tables(1).Rows(i).Item("NroReInt")
                    cms.Parameters("@NroLinea").Value = Reintegro.Tables(1).Rows(i).Item("NroLinea")
                    cms.Parameters("@Fecha").Value = DateTime.Today
                    cms.Parameters("@NumNC").Value = Reintegro.Tables(1).Rows(i).Item("NumNC")
                    cms.Parameters("@NumNCFiscal").Value = Reintegro.Tables(1).Rows(i).Item("NumNCFiscal")
                    cms.Parameters("@Monto").Value = Reintegro.Tables(1).Rows(i).Item("Monto")
                    cms.Parameters("@TipoCobro").Value = Reintegro.Tables(1).Rows(i).Item("TipoCobro")
                    cms.Parameters("@FormadePago").Value = Reintegro.Tables(1).Rows(i).Item("FormadePago")
                    cms.Parameters("@NTransaccion").Value = Reintegro.Tables(1).Rows(i).Item("NTransaccion")
                    cms.Parameters("@NroLote").Value = Reintegro.Tables(1).Rows(i).Item("NroLote")
                    cms.Parameters("@CodigoBanco").Value = Reintegro.Tables(1).Rows(i).Item("CodigoBanco")
                    cms.Parameters("@NombreBanco").Value = Reintegro.Tables(1).Rows(i).Item("NombreBanco")
                    cms.Parameters("@CuentaSAP").Value = Reintegro.Tables(1).Rows(i).Item("CuentaSAP")
                    cms.Parameters("@CodFPago").Value = Reintegro.Tables(1).Rows(i).Item("CodFPago")
                    cms.Parameters("@PorcISLR").Value = Reintegro.Tables(1).Rows(i).Item("PorcISLR")
                    cms.Parameters("@MontoISLR").Value = Reintegro.Tables(1).Rows(i).Item("MontoISLR")
                    cms.Parameters("@PorcITF").Value = Reintegro.Tables(1).Rows(i).Item("PorcITF")
                    cms.Parameters("@MontoITF").Value = Reintegro.Tables(1).Rows(i).Item("MontoITF")
                    cms.Parameters("@MontoUsd").Value = Reintegro.Tables(1).Rows(i).Item("MontoUsd")
                    cms.Parameters("@BancoTransferenciaOM").Value = Reintegro.Tables(1).Rows(i).Item("BancoTransferenciaOM")
                    cms.Parameters("@NTransaccionOM").Value = Reintegro.Tables(1).Rows(i).Item("NTransaccionOM")
                    cms.Parameters("@TipoMonedaOM").Value = Reintegro.Tables(1).Rows(i).Item("TipoMonedaOM")
                    cms.Parameters("@TasaUSD").Value = Reintegro.Tables(1).Rows(i).Item("TasaUSD")
                    cms.Parameters("@TasaEUR").Value = Reintegro.Tables(1).Rows(i).Item("TasaEUR")
                    cms.Parameters("@TasaCOP").Value = Reintegro.Tables(1).Rows(i).Item("TasaCOP")
                    cms.Parameters("@NCorteZ").Value = Reintegro.Tables(1).Rows(i).Item("NCorteZ")
                    cms.Parameters("@CodApertura").Value = Reintegro.Tables(1).Rows(i).Item("CodApertura")
                    cms.Parameters("@CodCaja").Value = Reintegro.Tables(1).Rows(i).Item("CodCaja")
                    cms.Parameters("@NomCaja").Value = Reintegro.Tables(1).Rows(i).Item("NomCaja")
                    cms.Parameters("@CodigoVendedorPOS").Value = Reintegro.Tables(1).Rows(i).Item("CodigoVendedorPOS")
                    cms.Parameters("@Usuario").Value = Reintegro.Tables(1).Rows(i).Item("Usuario")
                    cms.Parameters("@IdFPagoSAP").Value = Reintegro.Tables(1).Rows(i).Item("IdFPagoSAP")

                    cms.ExecuteNonQuery()
                End If
            Next

            ' Commit follows the last line insert. The connection is then closed and disposed
            ' here, because this method has no Finally block.
            tr.Commit()
            cms.Connection.Close()
            cms.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            ' SqlConnection.Close, which Dispose calls, rolls back any pending transaction, so a
            ' failed call leaves no partial refund. The new exception carries the error text
            ' followed by stab, e.g. "... REINTEGROLINE" when a line insert failed. stab adds
            ' nothing if the failure happened before the first stage was named.
            cn.Dispose()
            Throw New Exception(Err.Description & " " & stab)
        End Try
    End Function

#End Region


    '***************** VARIOS TEMPORALES 
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasNCreditoByCodigo(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet

        ' Loads a credit note by note number and register code into three tables named HDR, LINE
        ' and IMPUESTO.
        Dim cn As New SqlConnection
        Dim cms As New SqlCommand
        Dim cms1 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "sp_NORVALOR_NOTACREDITO_SelectRow"
        cms.CommandType = CommandType.StoredProcedure

        cms.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cms
        da.Fill(ds)


        ' Names are assigned by position, so the procedure must return at least three result sets
        ' in that order; with fewer, indexing a missing table throws before anything is returned.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "IMPUESTO"


        cms.Connection.Close()
        cms.Connection.Dispose()

        Return ds

    End Function
    ''' <summary>
    ''' Loads an invoice by number, register and opening through the NC variant of the invoice
    ''' select procedure. It uses the same positional HDR, LINE and IMPUESTO renaming, which needs
    ''' at least three result sets.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasFacturasByCodigonc(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim cms As New SqlCommand
        Dim cms1 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "sp_NORVALOR_FACTURA_SelectRowNC"
        cms.CommandType = CommandType.StoredProcedure

        cms.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cms
        ' Fill opens and closes the connection on its own; the explicit Close below only precedes
        ' Dispose.
        da.Fill(ds)


        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "IMPUESTO"

        cms.Connection.Close()
        cms.Connection.Dispose()

        Return ds

    End Function
End Class
