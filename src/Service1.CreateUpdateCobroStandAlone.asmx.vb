' Copies a cobro held in a DataSet into the back-office SQL Server database by calling four stored
' procedures over one connection and one reused SqlCommand. Table 0 supplies the header, and only
' its first row is read. Table 1 supplies the lines, table 2 the USD denomination rows and table 3
' the VUELTOS rows; they are sent in that order, with one procedure call per row. Between stages
' the parameter list is cleared and rebuilt, and Ultimaop records the current stage so a failure
' can be reported with its name. No transaction wraps the calls, so calls already made stay in the
' database when a later one throws.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Policy
Imports FENRATRA.WebServiceNorvalor
Imports System.Data.OleDb
Imports Newtonsoft
Imports System.Data.OracleClient
Imports System.IO.File


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Cobros"

    ''' <summary>
    ''' Returns "SUCCESSFULL" only after every call has run, and any failure is rethrown as a new
    ''' Exception, which ASMX sends to the client as a SOAP fault. The DataSet must hold at least
    ''' four tables with the column names read below; a missing table or column throws, and so does
    ''' an empty table 0. DBNull cell values are passed through and reach the procedures as SQL
    ''' NULL. Example: one header, three lines and empty tables 2 and 3 make four procedure calls.
    ''' </summary>
    <WebMethod(Description:="Envia Cobro al Consolidado")>
    Public Function CreateUpdateCobroStandAlone(ByVal Cobro As System.Data.DataSet) As String


        ' Holds the stage name that is appended to the error message. It stays Nothing until the
        ' first stage label is set, so an exception while creating the connection or setting its
        ' connection string gives a message ending in a bare space, because & treats Nothing as an
        ' empty string.
        Dim Ultimaop As String
        ' Declared outside Try and set to Nothing so the Finally block can dispose it, and can
        ' skip disposal when the constructor itself never ran.
        Dim cn As SqlClient.SqlConnection = Nothing

        Try

            Dim com As SqlClient.SqlCommand

            cn = New SqlClient.SqlConnection
            com = New SqlClient.SqlCommand

            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            ' Set before Open, so a failure to connect is reported as COBROHDR even though no
            ' header call has been made yet.
            Ultimaop = "COBROHDR"
            com.Connection = cn
            ' The connection stays open through all four stages and is closed only after the last
            ' one succeeds.
            com.Connection.Open()


            ' The parameter names must match what NORVALOR_INSERTAR_COBROSHDR_STANDALONE declares.
            ' If a name is added here that the procedure does not declare, SQL Server rejects the
            ' call.
            com.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            ' SqlDbType.Date carries only the calendar date, so any time of day in the source
            ' value is dropped.
            com.Parameters.Add("@Fecha", SqlDbType.Date)
            com.Parameters.Add("@Rif", SqlDbType.NVarChar)
            com.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            com.Parameters.Add("@Cliente", SqlDbType.NVarChar)
            ' No precision or scale is given for Decimal parameters and no size for NVarChar ones,
            ' so SqlClient derives them from each assigned value.
            com.Parameters.Add("@MontoCobro", SqlDbType.Decimal)
            com.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            com.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            com.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            com.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            com.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            com.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            com.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            com.Parameters.Add("@Orden", SqlDbType.Int)
            com.Parameters.Add("@Contado", SqlDbType.Bit)
            com.Parameters.Add("@NumCobroConsPOS", SqlDbType.Int)
            com.Parameters.Add("@Error", SqlDbType.NVarChar)
            com.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            com.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            com.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            com.Parameters.Add("@Hora", SqlDbType.Time)
            com.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            com.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            com.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            com.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            ' If table 0 is empty, Rows(0) throws here with the connection already open but before
            ' any procedure call. Header rows after the first are ignored.
            com.Parameters("@NroCobro").Value = Cobro.Tables(0).Rows(0)("NroCobro")
            com.Parameters("@Fecha").Value = Cobro.Tables(0).Rows(0)("Fecha")
            com.Parameters("@Rif").Value = Cobro.Tables(0).Rows(0)("Rif")
            com.Parameters("@CodCliente").Value = Cobro.Tables(0).Rows(0)("CodCliente")
            com.Parameters("@Cliente").Value = Cobro.Tables(0).Rows(0)("Cliente")
            com.Parameters("@MontoCobro").Value = Cobro.Tables(0).Rows(0)("MontoCobro")
            com.Parameters("@NFactura").Value = Cobro.Tables(0).Rows(0)("NFactura")
            com.Parameters("@NCorteZ").Value = Cobro.Tables(0).Rows(0)("NCorteZ")
            com.Parameters("@CodCaja").Value = Cobro.Tables(0).Rows(0)("CodCaja")
            com.Parameters("@NomCaja").Value = Cobro.Tables(0).Rows(0)("NomCaja")
            com.Parameters("@EnviadoASAP").Value = Cobro.Tables(0).Rows(0)("EnviadoASAP")
            com.Parameters("@CodApertura").Value = Cobro.Tables(0).Rows(0)("CodApertura")
            com.Parameters("@CodigoVendedorPOS").Value = Cobro.Tables(0).Rows(0)("CodigoVendedorPOS")
            com.Parameters("@Orden").Value = Cobro.Tables(0).Rows(0)("Orden")
            ' Values need not be assigned in the order the parameters were added, because a stored
            ' procedure call binds parameters by name.
            com.Parameters("@NumCobroConsPOS").Value = Cobro.Tables(0).Rows(0)("NumCobroConsPOS")
            com.Parameters("@Contado").Value = Cobro.Tables(0).Rows(0)("Contado")
            com.Parameters("@Error").Value = Cobro.Tables(0).Rows(0)("Error")
            com.Parameters("@FechaCreacion").Value = Cobro.Tables(0).Rows(0)("FechaCreacion")
            com.Parameters("@FechaModificacion").Value = Cobro.Tables(0).Rows(0)("FechaModificacion")
            com.Parameters("@Usuario").Value = Cobro.Tables(0).Rows(0)("Usuario")
            com.Parameters("@Hora").Value = Cobro.Tables(0).Rows(0)("Hora")
            com.Parameters("@TasaUSD").Value = Cobro.Tables(0).Rows(0)("TasaUSD")
            com.Parameters("@TasaEUR").Value = Cobro.Tables(0).Rows(0)("TasaEUR")
            com.Parameters("@TasaCOP").Value = Cobro.Tables(0).Rows(0)("TasaCOP")
            com.Parameters("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0)("NumFactFiscal")

            ' This CommandType stays in force for the later stages, which only change CommandText.
            com.CommandType = CommandType.StoredProcedure
            com.CommandText = "NORVALOR_INSERTAR_COBROSHDR_STANDALONE"


            ' Inserts the header first. Each later call runs as a separate statement, not tied to
            ' this one by a transaction.
            com.ExecuteNonQuery()

            ' Clearing is required because the lines procedure takes a different list; otherwise
            ' header-only names such as @Rif would be sent along with it.
            com.Parameters.Clear()

            ' Labels the lines loop. For example, a failure on the third line reports "<message>
            ' COBROSLINE", and the header and the first two lines remain inserted.
            Ultimaop = "COBROSLINE"


            com.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            com.Parameters.Add("@NroLinea", SqlDbType.Int)
            com.Parameters.Add("@Fecha", SqlDbType.Date)
            com.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            com.Parameters.Add("@Monto", SqlDbType.Decimal)
            com.Parameters.Add("@FormadePago", SqlDbType.NVarChar)
            com.Parameters.Add("@CuentaSAP", SqlDbType.VarChar)
            com.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            com.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            com.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            com.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            com.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            com.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            com.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            com.Parameters.Add("@NTransaccion", SqlDbType.NVarChar)
            com.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar)
            com.Parameters.Add("@NombreBanco", SqlDbType.NVarChar)
            com.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            com.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            com.Parameters.Add("@Orden", SqlDbType.Int)
            com.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar)
            com.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar)
            com.Parameters.Add("@PorcISLR", SqlDbType.NVarChar)
            com.Parameters.Add("@MontoISLR", SqlDbType.Decimal)
            com.Parameters.Add("@PorcITF", SqlDbType.NVarChar)
            com.Parameters.Add("@MontoITF", SqlDbType.Decimal)
            com.Parameters.Add("@Tasa", SqlDbType.Decimal)
            com.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
            com.Parameters.Add("@BancotransferenciaUSD", SqlDbType.NVarChar)
            com.Parameters.Add("@NTransaccionUSD", SqlDbType.NVarChar)
            com.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar)
            com.Parameters.Add("@MontoCambio", SqlDbType.Decimal)
            com.Parameters.Add("@CorteX", SqlDbType.Bit)
            com.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            com.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            com.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            com.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            com.Parameters.Add("@IDpagoOM", SqlDbType.NVarChar)
            com.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar)
            com.Parameters.Add("@FormadePagoIGTF", SqlDbType.NVarChar)
            com.Parameters.Add("@CuentaSAPIGTF", SqlDbType.NVarChar)
            com.Parameters.Add("@CodFPagoIGTF", SqlDbType.NVarChar)
            com.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            com.CommandText = "NORVALOR_INSERTAR_COBROSLINE_STANDALONE"


            ' Deleted rows are skipped, because reading a field of a deleted DataRow throws. An
            ' empty table inserts no lines.
            For i = 0 To Cobro.Tables(1).Rows.Count - 1

                If Cobro.Tables(1).Rows(i).RowState = DataRowState.Deleted Then
                    Continue For
                End If

                ' Every parameter is reassigned for each row, so no value carries over from the
                ' previous line. @NroCobro comes from the line row itself, not from the header,
                ' and the code does not compare the two.
                com.Parameters("@NroCobro").Value = Cobro.Tables(1).Rows(i)("NroCobro")
                com.Parameters("@NroLinea").Value = Cobro.Tables(1).Rows(i)("NroLinea")
                com.Parameters("@Fecha").Value = Cobro.Tables(1).Rows(i)("Fecha")
                com.Parameters("@NFactura").Value = Cobro.Tables(1).Rows(i)("NFactura")
                com.Parameters("@Monto").Value = Cobro.Tables(1).Rows(i)("Monto")
                com.Parameters("@FormadePago").Value = Cobro.Tables(1).Rows(i)("FormadePago")
                com.Parameters("@CuentaSAP").Value = Cobro.Tables(1).Rows(i)("CuentaSAP")
                com.Parameters("@CodFPago").Value = Cobro.Tables(1).Rows(i)("CodFPago")
                com.Parameters("@NCorteZ").Value = Cobro.Tables(1).Rows(i)("NCorteZ")
                com.Parameters("@CodCaja").Value = Cobro.Tables(1).Rows(i)("CodCaja")
                com.Parameters("@NomCaja").Value = Cobro.Tables(1).Rows(i)("NomCaja")
                com.Parameters("@Usuario").Value = Cobro.Tables(1).Rows(i)("Usuario")
                com.Parameters("@EnviadoASAP").Value = Cobro.Tables(1).Rows(i)("EnviadoASAP")
                com.Parameters("@TipoCobro").Value = Cobro.Tables(1).Rows(i)("TipoCobro")
                com.Parameters("@NTransaccion").Value = Cobro.Tables(1).Rows(i)("NTransaccion")
                com.Parameters("@CodigoBanco").Value = Cobro.Tables(1).Rows(i)("CodigoBanco")
                com.Parameters("@NombreBanco").Value = Cobro.Tables(1).Rows(i)("NombreBanco")
                com.Parameters("@CodApertura").Value = Cobro.Tables(1).Rows(i)("CodApertura")
                com.Parameters("@CodigoVendedorPOS").Value = Cobro.Tables(1).Rows(i)("CodigoVendedorPOS")
                com.Parameters("@Orden").Value = Cobro.Tables(1).Rows(i)("Orden")
                com.Parameters("@IdFPagoSAP").Value = Cobro.Tables(1).Rows(i)("IdFPagoSAP")
                com.Parameters("@TarjetaCredito").Value = Cobro.Tables(1).Rows(i)("TarjetaCredito")
                com.Parameters("@PorcISLR").Value = Cobro.Tables(1).Rows(i)("PorcISLR")
                com.Parameters("@MontoISLR").Value = Cobro.Tables(1).Rows(i)("MontoISLR")
                com.Parameters("@PorcITF").Value = Cobro.Tables(1).Rows(i)("PorcITF")
                com.Parameters("@MontoITF").Value = Cobro.Tables(1).Rows(i)("MontoITF")
                com.Parameters("@Tasa").Value = Cobro.Tables(1).Rows(i)("Tasa")
                com.Parameters("@MontoUSD").Value = Cobro.Tables(1).Rows(i)("MontoUSD")
                com.Parameters("@BancotransferenciaUSD").Value = Cobro.Tables(1).Rows(i)("BancotransferenciaUSD")
                com.Parameters("@NTransaccionUSD").Value = Cobro.Tables(1).Rows(i)("NTransaccionUSD")
                com.Parameters("@ComentarioUSD").Value = Cobro.Tables(1).Rows(i)("ComentarioUSD")
                com.Parameters("@MontoCambio").Value = Cobro.Tables(1).Rows(i)("MontoCambio")
                com.Parameters("@CorteX").Value = Cobro.Tables(1).Rows(i)("CorteX")
                com.Parameters("@NCorteX").Value = Cobro.Tables(1).Rows(i)("NCorteX")
                com.Parameters("@TasaUSD").Value = Cobro.Tables(1).Rows(i)("TasaUSD")
                com.Parameters("@TasaEUR").Value = Cobro.Tables(1).Rows(i)("TasaEUR")
                com.Parameters("@TasaCOP").Value = Cobro.Tables(1).Rows(i)("TasaCOP")
                com.Parameters("@IDpagoOM").Value = Cobro.Tables(1).Rows(i)("IDpagoOM")
                com.Parameters("@TipoCobroIGTF").Value = Cobro.Tables(1).Rows(i)("TipoCobroIGTF")
                com.Parameters("@FormadePagoIGTF").Value = Cobro.Tables(1).Rows(i)("FormadePagoIGTF")
                com.Parameters("@CuentaSAPIGTF").Value = Cobro.Tables(1).Rows(i)("CuentaSAPIGTF")
                com.Parameters("@CodFPagoIGTF").Value = Cobro.Tables(1).Rows(i)("CodFPagoIGTF")
                com.Parameters("@NumFactFiscal").Value = Cobro.Tables(1).Rows(i)("NumFactFiscal")


                ' Makes one call per non-deleted row; ten lines mean ten round trips on the same
                ' open connection.
                com.ExecuteNonQuery()

            Next


            ' Removes the lines parameters so the next procedure does not receive them.
            com.Parameters.Clear()

            ' When table 2 has no rows, the whole denomination stage is skipped, including its
            ' parameter setup, and Ultimaop stays COBROSLINE until the VUELTOS stage begins. A
            ' table holding only deleted rows passes this check but makes no call.
            If Cobro.Tables(2).Rows.Count > 0 Then

                Ultimaop = "DENOMINACIONUSD"
                com.Parameters.Clear()

                com.Parameters.Add("@NCobro", SqlDbType.NVarChar)
                com.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                com.Parameters.Add("@Fecha", SqlDbType.Date)
                com.Parameters.Add("@Denominacion", SqlDbType.Int)
                com.Parameters.Add("@Serial", SqlDbType.NVarChar)
                com.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                com.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                com.Parameters.Add("@MontoPago", SqlDbType.Decimal)
                com.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                com.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                com.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                com.Parameters.Add("@NumLinea", SqlDbType.Int)
                com.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


                ' CommandType is still StoredProcedure from the header stage.
                com.CommandText = "NORVALOR_INSERTAR_DENOMINACIONUSD_STANDALONE"


                For i = 0 To Cobro.Tables(2).Rows.Count - 1

                    ' Skips deleted rows, as the lines loop does.
                    If Cobro.Tables(2).Rows(i).RowState = DataRowState.Deleted Then
                        Continue For
                    End If


                    com.Parameters("@NCobro").Value = Cobro.Tables(2).Rows(i)("NCobro")
                    com.Parameters("@NFactura").Value = Cobro.Tables(2).Rows(i)("NFactura")
                    com.Parameters("@Fecha").Value = Cobro.Tables(2).Rows(i)("Fecha")
                    ' The column name "denominacion" differs in case from the parameter. DataRow
                    ' lookup by column name ignores case when only one column matches, so a column
                    ' named Denominacion is found.
                    com.Parameters("@Denominacion").Value = Cobro.Tables(2).Rows(i)("denominacion")
                    com.Parameters("@Serial").Value = Cobro.Tables(2).Rows(i)("Serial")
                    com.Parameters("@Codcaja").Value = Cobro.Tables(2).Rows(i)("Codcaja")
                    com.Parameters("@Comentario").Value = Cobro.Tables(2).Rows(i)("Comentario")
                    com.Parameters("@MontoPago").Value = Cobro.Tables(2).Rows(i)("MontoPago")
                    com.Parameters("@TipoMoneda").Value = Cobro.Tables(2).Rows(i)("TipoMoneda")
                    com.Parameters("@TipoTransaccion").Value = Cobro.Tables(2).Rows(i)("TipoTransaccion")
                    com.Parameters("@CodApertura").Value = Cobro.Tables(2).Rows(i)("CodApertura")
                    com.Parameters("@NumLinea").Value = Cobro.Tables(2).Rows(i)("NumLinea")
                    com.Parameters("@NumFactFiscal").Value = Cobro.Tables(2).Rows(i)("NumFactFiscal")


                    ' Makes one call for each non-deleted denomination row.
                    com.ExecuteNonQuery()

                Next
            End If


            ' Removes the denomination parameters, if that stage ran, before the VUELTOS list is
            ' built.
            com.Parameters.Clear()

            Ultimaop = "VUELTOS"


            com.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            com.Parameters.Add("@FechaFactura", SqlDbType.Date)
            com.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            com.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            com.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            com.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            com.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            com.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            com.Parameters.Add("@MontoVuelto", SqlDbType.Decimal)
            com.Parameters.Add("@Tasa", SqlDbType.Decimal)
            com.Parameters.Add("@TotalUsd", SqlDbType.Decimal)
            com.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            com.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            com.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            com.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            com.Parameters.Add("@CorteX", SqlDbType.Bit)
            com.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            com.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            com.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            com.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            com.Parameters.Add("@NumLinea", SqlDbType.Int)
            com.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


            ' Repeats the setting made for the header; the command type is already StoredProcedure
            ' here.
            com.CommandType = CommandType.StoredProcedure
            com.CommandText = "NORVALOR_Insert_VueltosOM_StandAlone"

            ' Unlike table 2, table 3 is not checked for rows first. An empty table simply makes
            ' no call, and deleted rows are skipped as in the other loops.
            For i = 0 To Cobro.Tables(3).Rows.Count - 1

                If Cobro.Tables(3).Rows(i).RowState = DataRowState.Deleted Then
                    Continue For
                End If


                ' As in the lines loop, all parameters are set again for every row, so a DBNull
                ' cell becomes NULL for that row only.
                com.Parameters("@NumFactura").Value = Cobro.Tables(3).Rows(i)("NumFactura")
                com.Parameters("@FechaFactura").Value = Cobro.Tables(3).Rows(i)("FechaFactura")
                com.Parameters("@CodCliente").Value = Cobro.Tables(3).Rows(i)("CodCliente")
                com.Parameters("@NomCliente").Value = Cobro.Tables(3).Rows(i)("NomCliente")
                com.Parameters("@NCobro").Value = Cobro.Tables(3).Rows(i)("NCobro")
                com.Parameters("@CodCaja").Value = Cobro.Tables(3).Rows(i)("CodCaja")
                com.Parameters("@NomCaja").Value = Cobro.Tables(3).Rows(i)("NomCaja")
                com.Parameters("@CodApertura").Value = Cobro.Tables(3).Rows(i)("CodApertura")
                com.Parameters("@MontoVuelto").Value = Cobro.Tables(3).Rows(i)("MontoVuelto")
                com.Parameters("@Tasa").Value = Cobro.Tables(3).Rows(i)("Tasa")
                com.Parameters("@TotalUsd").Value = Cobro.Tables(3).Rows(i)("TotalUsd")
                com.Parameters("@TipoMoneda").Value = Cobro.Tables(3).Rows(i)("TipoMoneda")
                com.Parameters("@TipoCobro").Value = Cobro.Tables(3).Rows(i)("TipoCobro")
                com.Parameters("@CodigoVendedorPOS").Value = Cobro.Tables(3).Rows(i)("CodigoVendedorPOS")
                com.Parameters("@NombreVendedorPOS").Value = Cobro.Tables(3).Rows(i)("NombreVendedorPOS")
                com.Parameters("@CorteX").Value = Cobro.Tables(3).Rows(i)("CorteX")
                com.Parameters("@NCorteX").Value = Cobro.Tables(3).Rows(i)("NCorteX")
                com.Parameters("@TasaUSD").Value = Cobro.Tables(3).Rows(i)("TasaUSD")
                com.Parameters("@TasaEUR").Value = Cobro.Tables(3).Rows(i)("TasaEUR")
                com.Parameters("@TasaCOP").Value = Cobro.Tables(3).Rows(i)("TasaCOP")
                com.Parameters("@NumLinea").Value = Cobro.Tables(3).Rows(i)("NumLinea")
                com.Parameters("@NumFactFiscal").Value = Cobro.Tables(3).Rows(i)("NumFactFiscal")


                ' Makes one call per non-deleted VUELTOS row. A failure here leaves the header,
                ' lines and denominations already stored.
                com.ExecuteNonQuery()

            Next


            ' Clearing here does not change the result, because the connection is closed next.
            com.Parameters.Clear()

            ' Close and Dispose run only on success. The Finally block disposes the connection
            ' again on every path, and a second Dispose of a SqlConnection has no further effect.
            com.Connection.Close()
            com.Connection.Dispose()

            ' This is the only value the method returns; every failure leaves through the Catch
            ' block instead.
            Return "SUCCESSFULL"

        Catch ex As Exception

            ' Inside Catch, Err.Description holds the message of the caught exception. The new
            ' exception carries only that text plus the stage name, without the original exception
            ' as its inner exception or its stack trace. Example: a procedure error while
            ' inserting VUELTOS produces "<SQL message> VUELTOS".
            Throw New Exception(Err.Description & " " & Ultimaop)

        Finally
            ' Runs on success and on failure, so the connection is released even when an insert
            ' throws.
            If cn IsNot Nothing Then
                cn.Dispose()
            End If
        End Try

    End Function


#End Region


End Class
