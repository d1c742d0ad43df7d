Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data

Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web

Imports System.Web.Script.Services

Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Inserta Cobro en PS"

    ''' <summary>
    ''' Stores one payment in the back-office database inside a single SqlTransaction, in four
    ''' steps: cash bills from Efectivo2, change bills from EfectivoVueltosOM, the header from Cobro
    ''' table 0, then the payment lines from Cobro table 1. The two bill steps run only when their
    ''' DataSet has a first table with rows. The header and lines steps always run. Either every
    ''' insert is committed together or none is kept. The caller gets "SUCCESSFULL" or an exception
    ''' whose message ends with the name of the step that failed.
    ''' </summary>
    <WebMethod(Description:="Envia cobro al POS")>
    Public Function CreateUpdateCobroTrans(ByVal Cobro As DataSet, ByVal Efectivo2 As DataSet, ByVal EfectivoVueltosOM As DataSet) As String

        ' The connection and command are created outside the Try. The Catch block below closes the
        ' connection through these variables.
        Dim CnBBDD As New SqlConnection
        Dim CmdBBDD As New SqlCommand

        ' Names the step that is running, for the error message. It stays Nothing until the first
        ' step label is set, so an error before that ends the message with a single space and no
        ' step name.
        Dim strError As String

        ' Both lines use the same connection object. Opening through CmdBBDD.Connection therefore
        ' opens CnBBDD.
        CnBBDD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        CmdBBDD.Connection = CnBBDD

        ' A newly created SqlConnection starts Closed, so this branch opens it. The open happens
        ' before the Try, so a connection failure reaches the caller as the raw exception, without
        ' a step name.
        If CnBBDD.State <> ConnectionState.Open Then
            CmdBBDD.Connection.Open()
        End If

        Dim SqlTrans As SqlTransaction
        ' BeginTransaction needs an open connection, which is why it comes after the Open. Once a
        ' local transaction is pending on the connection, SqlClient refuses to run any command
        ' whose Transaction property is not set to it. That is why the next line assigns it.
        SqlTrans = CnBBDD.BeginTransaction
        CmdBBDD.Transaction = SqlTrans

        ' Every insert from here to the commit belongs to SqlTrans. Nothing written in this block
        ' is kept unless execution reaches the Commit.
        Try


            CmdBBDD.Parameters.Clear()

            ' Checking Tables.Count first lets a DataSet with no tables skip this step instead of
            ' throwing on Tables(0). Efectivo2 itself must not be Nothing, or the check throws and
            ' the error is reported without a step name.
            If Efectivo2.Tables.Count > 0 Then
                If Efectivo2.Tables(0).Rows.Count > 0 Then

                    CmdBBDD.Parameters.Clear()
                    ' These names must match what NORVALOR_INSERTAR_DENOMINACIONUS declares. The
                    ' same list is built again for the change step below, because Parameters.Clear
                    ' runs in between.
                    CmdBBDD.Parameters.Add("@NCobro", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@Fecha", SqlDbType.Date)
                    CmdBBDD.Parameters.Add("@Denominacion", SqlDbType.Int)
                    CmdBBDD.Parameters.Add("@Serial", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@MontoPago", SqlDbType.Decimal)
                    CmdBBDD.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@NumLinea", SqlDbType.Int)
                    CmdBBDD.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


                    ' The label is set before any row is read. A missing column or a failed insert
                    ' in this loop is therefore reported as "DENOMINACIONUS COBRO".
                    strError = "DENOMINACIONUS COBRO"
                    CmdBBDD.CommandType = CommandType.StoredProcedure
                    CmdBBDD.CommandText = "NORVALOR_INSERTAR_DENOMINACIONUS"

                    ' The inner If skips deleted rows, because reading a field of a deleted
                    ' DataRow throws. The loop index still counts them, which matters for NumLinea
                    ' below.
                    For k = 0 To Efectivo2.Tables(0).Rows.Count - 1
                        If Efectivo2.Tables(0).Rows(k).RowState <> DataRowState.Deleted Then


                            CmdBBDD.Parameters.Item("@NCobro").Value = Efectivo2.Tables(0).Rows(k).Item("NCobro")
                            CmdBBDD.Parameters.Item("@NFactura").Value = Efectivo2.Tables(0).Rows(k).Item("NFactura")
                            ' The date comes from the server clock at insert time, not from the
                            ' row. Any Fecha column in the incoming table is ignored.
                            CmdBBDD.Parameters.Item("@Fecha").Value = Date.Today
                            ' The column is asked for in lowercase. DataRow lookup by name falls
                            ' back to a case-insensitive match when only one column fits, so a
                            ' column named "Denominacion" is still found.
                            CmdBBDD.Parameters.Item("@Denominacion").Value = Efectivo2.Tables(0).Rows(k).Item("denominacion")
                            CmdBBDD.Parameters.Item("@Serial").Value = Efectivo2.Tables(0).Rows(k).Item("Serial")
                            ' The parameter was added as "@CodCaja". SqlParameterCollection lookup
                            ' tries an exact match first and then a case-insensitive one, so
                            ' "@Codcaja" still resolves to it.
                            CmdBBDD.Parameters.Item("@Codcaja").Value = Efectivo2.Tables(0).Rows(k).Item("Codcaja")
                            CmdBBDD.Parameters.Item("@Comentario").Value = Efectivo2.Tables(0).Rows(k).Item("Comentario")
                            CmdBBDD.Parameters.Item("@MontoPago").Value = Efectivo2.Tables(0).Rows(k).Item("MontoPago")
                            CmdBBDD.Parameters.Item("@TipoMoneda").Value = Efectivo2.Tables(0).Rows(k).Item("TipoMoneda")
                            CmdBBDD.Parameters.Item("@TipoTransaccion").Value = Efectivo2.Tables(0).Rows(k).Item("TipoTransaccion")
                            ' CodApertura and NumFactFiscal come from the first header row of
                            ' Cobro, not from the cash row. Cobro.Tables(0) must already have a
                            ' row when this step runs, or the step fails under this step's label.
                            CmdBBDD.Parameters.Item("@CodApertura").Value = Cobro.Tables(0).Rows(0).Item("CodApertura")
                            ' NumLinea is the row's position in the table plus one, counting
                            ' deleted rows. For example, rows 0, 1 (deleted) and 2 are stored with
                            ' NumLinea 1 and 3.
                            CmdBBDD.Parameters.Item("@NumLinea").Value = k + 1
                            CmdBBDD.Parameters.Item("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0).Item("NumFactFiscal")

                            ' Each execution runs inside the open transaction, so a later failure
                            ' rolls this row back too.
                            CmdBBDD.ExecuteNonQuery()

                        End If
                    Next

                End If
            End If


            ' Clearing removes the cash-step parameters. The change step can then add its own list
            ' under the same names without a duplicate-name clash.
            CmdBBDD.Parameters.Clear()

            ' Guarded the same way as the cash step. EfectivoVueltosOM must not be Nothing, and a
            ' DataSet with no tables or no rows skips the step.
            If EfectivoVueltosOM.Tables.Count > 0 Then
                If EfectivoVueltosOM.Tables(0).Rows.Count > 0 Then

                    CmdBBDD.Parameters.Clear()
                    CmdBBDD.Parameters.Add("@NCobro", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@Fecha", SqlDbType.Date)
                    CmdBBDD.Parameters.Add("@Denominacion", SqlDbType.Int)
                    CmdBBDD.Parameters.Add("@Serial", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@MontoPago", SqlDbType.Decimal)
                    CmdBBDD.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    CmdBBDD.Parameters.Add("@NumLinea", SqlDbType.Int)
                    CmdBBDD.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


                    ' Both bill steps call the same procedure. This label is the only thing that
                    ' tells a caller whether a failure came from cash bills or change bills.
                    strError = "DENOMINACIONUS VUELTOS"
                    CmdBBDD.CommandType = CommandType.StoredProcedure
                    ' The procedure stays the same. The rows sent still come from
                    ' EfectivoVueltosOM, and TipoTransaccion is taken from each row rather than
                    ' being fixed by this step.
                    CmdBBDD.CommandText = "NORVALOR_INSERTAR_DENOMINACIONUS"

                    For k = 0 To EfectivoVueltosOM.Tables(0).Rows.Count - 1
                        If EfectivoVueltosOM.Tables(0).Rows(k).RowState <> DataRowState.Deleted Then


                            CmdBBDD.Parameters.Item("@NCobro").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("NCobro")
                            CmdBBDD.Parameters.Item("@NFactura").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("NFactura")
                            CmdBBDD.Parameters.Item("@Fecha").Value = Date.Today
                            CmdBBDD.Parameters.Item("@Denominacion").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("denominacion")
                            CmdBBDD.Parameters.Item("@Serial").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("Serial")
                            CmdBBDD.Parameters.Item("@Codcaja").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("Codcaja")
                            CmdBBDD.Parameters.Item("@Comentario").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("Comentario")
                            CmdBBDD.Parameters.Item("@MontoPago").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("MontoPago")
                            CmdBBDD.Parameters.Item("@TipoMoneda").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("TipoMoneda")
                            CmdBBDD.Parameters.Item("@TipoTransaccion").Value = EfectivoVueltosOM.Tables(0).Rows(k).Item("TipoTransaccion")
                            CmdBBDD.Parameters.Item("@CodApertura").Value = Cobro.Tables(0).Rows(0).Item("CodApertura")
                            ' Numbering restarts at 1 for this table. As a result, cash and change
                            ' rows can share the same NumLinea values.
                            CmdBBDD.Parameters.Item("@NumLinea").Value = k + 1
                            CmdBBDD.Parameters.Item("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0).Item("NumFactFiscal")

                            CmdBBDD.ExecuteNonQuery()

                        End If


                    Next

                End If
            End If

            CmdBBDD.Parameters.Clear()

            CmdBBDD.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@Fecha", SqlDbType.Date)
            CmdBBDD.Parameters.Add("@Rif", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@Cliente", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@MontoCobro", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            CmdBBDD.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@Orden", SqlDbType.Int)
            CmdBBDD.Parameters.Add("@Contado", SqlDbType.Bit)
            CmdBBDD.Parameters.Add("@NumCobroConsPOS", SqlDbType.Int)
            CmdBBDD.Parameters.Add("@Error", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            CmdBBDD.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            CmdBBDD.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@Hora", SqlDbType.Time)
            CmdBBDD.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


            CmdBBDD.CommandType = CommandType.StoredProcedure
            ' CommandType is set again here, although it is already StoredProcedure whenever a
            ' bill step has run. That way the header call does not depend on either bill step
            ' having executed.
            CmdBBDD.CommandText = "NORVALOR_INSERTAR_COBROSHDR"
            strError = "COBROSHDR"

            'ENCABEZADO
            CmdBBDD.Parameters.Item("@NroCobro").Value = Cobro.Tables(0).Rows(0).Item("NroCobro")
            ' The header date is today's server date, not a value from table 0.
            CmdBBDD.Parameters.Item("@Fecha").Value = Date.Today
            CmdBBDD.Parameters.Item("@Rif").Value = Cobro.Tables(0).Rows(0).Item("Rif")
            CmdBBDD.Parameters.Item("@CodCliente").Value = Cobro.Tables(0).Rows(0).Item("CodCliente")
            CmdBBDD.Parameters.Item("@Cliente").Value = Cobro.Tables(0).Rows(0).Item("Cliente")
            CmdBBDD.Parameters.Item("@MontoCobro").Value = Cobro.Tables(0).Rows(0).Item("MontoCobro")
            CmdBBDD.Parameters.Item("@NFactura").Value = Cobro.Tables(0).Rows(0).Item("NFactura")
            CmdBBDD.Parameters.Item("@NCorteZ").Value = Cobro.Tables(0).Rows(0).Item("NCorteZ")
            CmdBBDD.Parameters.Item("@CodCaja").Value = Cobro.Tables(0).Rows(0).Item("CodCaja")
            CmdBBDD.Parameters.Item("@NomCaja").Value = Cobro.Tables(0).Rows(0).Item("NomCaja")
            CmdBBDD.Parameters.Item("@EnviadoASAP").Value = Cobro.Tables(0).Rows(0).Item("EnviadoASAP")
            CmdBBDD.Parameters.Item("@CodApertura").Value = Cobro.Tables(0).Rows(0).Item("CodApertura")
            CmdBBDD.Parameters.Item("@CodigoVendedorPOS").Value = Cobro.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            ' Values are assigned by parameter name, so their order does not have to follow the
            ' order of the Add calls.
            CmdBBDD.Parameters.Item("@Orden").Value = Cobro.Tables(0).Rows(0).Item("Orden")
            CmdBBDD.Parameters.Item("@NumCobroConsPOS").Value = Cobro.Tables(0).Rows(0).Item("NumCobroConsPOS")
            CmdBBDD.Parameters.Item("@Contado").Value = Cobro.Tables(0).Rows(0).Item("Contado")
            CmdBBDD.Parameters.Item("@Error").Value = Cobro.Tables(0).Rows(0).Item("Error")
            CmdBBDD.Parameters.Item("@FechaCreacion").Value = Cobro.Tables(0).Rows(0).Item("FechaCreacion")
            CmdBBDD.Parameters.Item("@FechaModificacion").Value = Cobro.Tables(0).Rows(0).Item("FechaModificacion")
            CmdBBDD.Parameters.Item("@Usuario").Value = Cobro.Tables(0).Rows(0).Item("Usuario")
            ' Hora is the server's current time of day as a TimeSpan, which matches the Time
            ' parameter type. The row's Hora column is not read.
            CmdBBDD.Parameters.Item("@Hora").Value = DateTime.Now.TimeOfDay
            CmdBBDD.Parameters.Item("@TasaUSD").Value = Cobro.Tables(0).Rows(0).Item("TasaUSD")
            CmdBBDD.Parameters.Item("@TasaEUR").Value = Cobro.Tables(0).Rows(0).Item("TasaEUR")
            CmdBBDD.Parameters.Item("@TasaCOP").Value = Cobro.Tables(0).Rows(0).Item("TasaCOP")
            CmdBBDD.Parameters.Item("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0).Item("NumFactFiscal")

            ' The header is inserted after the bill rows but before the payment lines, and it is
            ' still uncommitted at this point.
            CmdBBDD.ExecuteNonQuery()

            ' The lines procedure takes a different parameter list from the header, including the
            ' five ERP columns added last. Every one of those names must be a column of
            ' Cobro.Tables(1).
            CmdBBDD.Parameters.Clear()

            CmdBBDD.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NroLinea", SqlDbType.Int)
            CmdBBDD.Parameters.Add("@Fecha", SqlDbType.Date)

            CmdBBDD.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@Monto", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@FormadePago", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CuentaSAP", SqlDbType.VarChar)
            CmdBBDD.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            CmdBBDD.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NTransaccion", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NombreBanco", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@Orden", SqlDbType.Int)
            CmdBBDD.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@PorcISLR", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@MontoISLR", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@PorcITF", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@MontoITF", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@Tasa", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@BancotransferenciaUSD", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NTransaccionUSD", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@MontoCambio", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            CmdBBDD.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@FormadePagoIGTF", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CuentaSAPIGTF", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodFPagoIGTF", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoCuentaBancaria", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoTarjeta", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoBancoFPago", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@CodigoCajaERP", SqlDbType.NVarChar)
            CmdBBDD.Parameters.Add("@FormaPagoERP", SqlDbType.NVarChar)

            'LINEAS
            strError = "COBROSLINE"
            CmdBBDD.CommandType = CommandType.StoredProcedure
            CmdBBDD.CommandText = "NORVALOR_INSERTAR_COBROSLINE"

            ' An empty lines table inserts no lines, and the payment is still committed with only
            ' its header and bills. Deleted rows are skipped by the If below.
            For i = 0 To Cobro.Tables(1).Rows.Count - 1

                If Cobro.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                    CmdBBDD.Parameters.Item("@NroCobro").Value = Cobro.Tables(1).Rows(i).Item("NroCobro")
                    CmdBBDD.Parameters.Item("@NroLinea").Value = Cobro.Tables(1).Rows(i).Item("NroLinea")
                    ' Like the header, each line is stamped with today's server date instead of
                    ' its own Fecha column.
                    CmdBBDD.Parameters.Item("@Fecha").Value = Date.Today
                    CmdBBDD.Parameters.Item("@NFactura").Value = Cobro.Tables(1).Rows(i).Item("NFactura")
                    CmdBBDD.Parameters.Item("@Monto").Value = Cobro.Tables(1).Rows(i).Item("Monto")
                    CmdBBDD.Parameters.Item("@FormadePago").Value = Cobro.Tables(1).Rows(i).Item("FormadePago")
                    CmdBBDD.Parameters.Item("@CuentaSAP").Value = Cobro.Tables(1).Rows(i).Item("CuentaSAP")
                    CmdBBDD.Parameters.Item("@CodFPago").Value = Cobro.Tables(1).Rows(i).Item("CodFPago")
                    CmdBBDD.Parameters.Item("@NCorteZ").Value = Cobro.Tables(1).Rows(i).Item("NCorteZ")
                    CmdBBDD.Parameters.Item("@CodCaja").Value = Cobro.Tables(1).Rows(i).Item("CodCaja")
                    CmdBBDD.Parameters.Item("@NomCaja").Value = Cobro.Tables(1).Rows(i).Item("NomCaja")
                    CmdBBDD.Parameters.Item("@EnviadoASAP").Value = Cobro.Tables(1).Rows(i).Item("EnviadoASAP")
                    CmdBBDD.Parameters.Item("@TipoCobro").Value = Cobro.Tables(1).Rows(i).Item("TipoCobro")
                    CmdBBDD.Parameters.Item("@NTransaccion").Value = Cobro.Tables(1).Rows(i).Item("NTransaccion")
                    CmdBBDD.Parameters.Item("@CodigoBanco").Value = Cobro.Tables(1).Rows(i).Item("CodigoBanco")
                    CmdBBDD.Parameters.Item("@NombreBanco").Value = Cobro.Tables(1).Rows(i).Item("NombreBanco")
                    CmdBBDD.Parameters.Item("@CodApertura").Value = Cobro.Tables(1).Rows(i).Item("CodApertura")
                    CmdBBDD.Parameters.Item("@CodigoVendedorPOS").Value = Cobro.Tables(1).Rows(i).Item("CodigoVendedorPOS")
                    CmdBBDD.Parameters.Item("@Orden").Value = Cobro.Tables(1).Rows(i).Item("Orden")
                    CmdBBDD.Parameters.Item("@Usuario").Value = Cobro.Tables(1).Rows(i).Item("Usuario")
                    CmdBBDD.Parameters.Item("@TarjetaCredito").Value = Cobro.Tables(1).Rows(i).Item("TarjetaCredito")
                    CmdBBDD.Parameters.Item("@IdFPagoSAP").Value = Cobro.Tables(1).Rows(i).Item("IdFPagoSAP")
                    CmdBBDD.Parameters.Item("@PorcISLR").Value = Cobro.Tables(1).Rows(i).Item("PorcISLR")
                    CmdBBDD.Parameters.Item("@MontoISLR").Value = Cobro.Tables(1).Rows(i).Item("MontoISLR")
                    CmdBBDD.Parameters.Item("@PorcITF").Value = Cobro.Tables(1).Rows(i).Item("PorcITF")
                    CmdBBDD.Parameters.Item("@MontoITF").Value = Cobro.Tables(1).Rows(i).Item("MontoITF")
                    CmdBBDD.Parameters.Item("@Tasa").Value = Cobro.Tables(1).Rows(i).Item("Tasa")
                    CmdBBDD.Parameters.Item("@MontoUSD").Value = Cobro.Tables(1).Rows(i).Item("MontoUSD")
                    CmdBBDD.Parameters.Item("@BancotransferenciaUSD").Value = Cobro.Tables(1).Rows(i).Item("BancotransferenciaUSD")
                    CmdBBDD.Parameters.Item("@NTransaccionUSD").Value = Cobro.Tables(1).Rows(i).Item("NTransaccionUSD")
                    CmdBBDD.Parameters.Item("@ComentarioUSD").Value = Cobro.Tables(1).Rows(i).Item("ComentarioUSD")
                    CmdBBDD.Parameters.Item("@MontoCambio").Value = Cobro.Tables(1).Rows(i).Item("MontoCambio")
                    CmdBBDD.Parameters.Item("@TasaUSD").Value = Cobro.Tables(1).Rows(i).Item("TasaUSD")
                    CmdBBDD.Parameters.Item("@TasaEUR").Value = Cobro.Tables(1).Rows(i).Item("TasaEUR")
                    CmdBBDD.Parameters.Item("@TasaCOP").Value = Cobro.Tables(1).Rows(i).Item("TasaCOP")
                    CmdBBDD.Parameters.Item("@TipoCobroIGTF").Value = Cobro.Tables(1).Rows(i).Item("TipoCobroIGTF")
                    CmdBBDD.Parameters.Item("@FormadePagoIGTF").Value = Cobro.Tables(1).Rows(i).Item("FormadePagoIGTF")
                    CmdBBDD.Parameters.Item("@CuentaSAPIGTF").Value = Cobro.Tables(1).Rows(i).Item("CuentaSAPIGTF")
                    CmdBBDD.Parameters.Item("@CodFPagoIGTF").Value = Cobro.Tables(1).Rows(i).Item("CodFPagoIGTF")
                    ' The fiscal invoice number is taken from the header row, not from the line.
                    ' Every line of one payment therefore carries the same value.
                    CmdBBDD.Parameters.Item("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0).Item("NumFactFiscal")
                    CmdBBDD.Parameters.Item("@CodigoCuentaBancaria").Value = Cobro.Tables(1).Rows(i).Item("CodigoCuentaBancaria")
                    CmdBBDD.Parameters.Item("@CodigoTarjeta").Value = Cobro.Tables(1).Rows(i).Item("CodigoTarjeta")
                    CmdBBDD.Parameters.Item("@CodigoBancoFPago").Value = Cobro.Tables(1).Rows(i).Item("CodigoBancoFPago")
                    CmdBBDD.Parameters.Item("@CodigoCajaERP").Value = Cobro.Tables(1).Rows(i).Item("CodigoCajaERP")
                    CmdBBDD.Parameters.Item("@FormaPagoERP").Value = Cobro.Tables(1).Rows(i).Item("FormaPagoERP")

                    CmdBBDD.ExecuteNonQuery()

                End If

            Next

            ' Commit is reached only if all the earlier inserts succeeded. An exception thrown by
            ' the commit itself also goes to the Catch block.
            SqlTrans.Commit()

            ' The connection is closed only after the commit. Closing it while the transaction was
            ' pending would discard the uncommitted work.
            If CnBBDD.State = ConnectionState.Open Then
                CmdBBDD.Connection.Close()
                CmdBBDD.Connection.Dispose()
            End If

            ' Callers receive this exact string only when the commit succeeded. Any failure
            ' reaches them as an exception instead.
            Return "SUCCESSFULL"

        Catch ex As Exception

            ' SqlTrans was assigned before the Try, so it is set here. The inner Try keeps a
            ' failed rollback, such as one on a broken connection, from replacing the original
            ' error.
            If Not IsNothing(SqlTrans) Then
                Try
                    SqlTrans.Rollback()
                Catch
                End Try
            End If

            ' This closes the connection after the rollback, so a failed call does not leave it
            ' open.
            If CnBBDD.State = ConnectionState.Open Then
                CmdBBDD.Connection.Close()
                CmdBBDD.Connection.Dispose()
            End If

            ' The new message is the original error text, a space and the step label. For example,
            ' a failure "X" while inserting lines becomes "X COBROSLINE". The original exception
            ' itself is not attached as the inner exception.
            Throw New System.Exception(ex.Message & " " & strError)
        End Try


    End Function


#End Region

End Class
