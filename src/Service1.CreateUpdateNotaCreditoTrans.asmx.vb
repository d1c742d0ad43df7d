Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Linq
Imports System.Web
Imports System.Web.Script.Services

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Records a credit note sent as DataSets into the backoffice database inside a single SQL
    ''' transaction. It writes the header from the first row of NotaCredito table 0, plus a few
    ''' fields from Factura table 0. Then comes one line per credit-note row in table 1, each
    ''' enriched with its matching invoice line from Factura table 1, followed by one audit row per
    ''' line and the tax rows from table 2. Last, it updates each invoice line that carries a credit
    ''' note number. One SqlCommand is reused for every stored procedure, and its parameters are
    ''' cleared between stages. A failure in any stage rolls back all of them and rethrows with the
    ''' stage name in the message; success commits and returns "SUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Envia Nota de credito al POS")>
    Public Function CreateUpdateNotaCreditoTrans(NotaCredito As DataSet, Factura As DataSet) As String

        ' Holds the name of the stage being written. The Catch block reads it to say where the
        ' failure happened, so each stage assigns it before its first execution.
        Dim Tabla As String
        ' The connection and the command are shared by all four stages. Every stored procedure
        ' therefore runs on the same connection and the same transaction.
        Dim Conn As New SqlConnection
        Dim cmd As New SqlCommand

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Conn
        ' Conn has just been created, so it is never open here and Open always runs. Because this
        ' happens before the Try, a connection failure propagates unwrapped, without a stage name
        ' and without rollback handling.
        If Not Conn.State = ConnectionState.Open Then
            cmd.Connection.Open()
        End If

        ' Comenzar transacción - inicio de fase de preparación
        Dim sqlT As SqlTransaction = Conn.BeginTransaction()

        ' The command must be enlisted in the transaction. SqlCommand refuses to execute on a
        ' connection with a pending local transaction unless its Transaction property is set, and
        ' enlisting also ensures the Rollback below undoes every stage.
        cmd.Transaction = sqlT
        Dim da As New SqlDataAdapter

        ' Everything from the header insert to the commit sits in one Try. A failure at any row
        ' leaves nothing partially stored, because the whole transaction is rolled back.
        Try
            Tabla = "NCREDITOHDR"
            ' The header parameters are declared with types but no sizes. Their names must match
            ' the parameters of the header stored procedure, because the command runs as a stored
            ' procedure and parameters are bound by name.
            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaNota", SqlDbType.Date)
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            cmd.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@Exento", SqlDbType.Decimal)
            cmd.Parameters.Add("@Total", SqlDbType.Decimal)
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Rif", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@FacturaAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Orden", SqlDbType.Int)
            cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Devuelto", SqlDbType.Bit)
            cmd.Parameters.Add("@Aplicado", SqlDbType.Bit)
            cmd.Parameters.Add("@Hora", SqlDbType.Time)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaUSDFact", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEURFact", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOPFact", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodCajaFactAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodAperturaFactAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FormadePagoIGTF", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodFPagoIGTF", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CuentaSAPIGTF", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoNotaCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Aplicable", SqlDbType.Bit)
            cmd.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            cmd.Parameters.Add("@MontoAplicable", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoAplicableUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@NumFactFiscalAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SerialImpresoraFiscalAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            cmd.Parameters.Add("@Retencion", SqlDbType.Decimal)
            cmd.Parameters.Add("@PorcRetencion", SqlDbType.Decimal)


            ' Header values come only from the first row of NotaCredito table 0, and any other
            ' rows there are ignored. A missing column throws ArgumentException, which triggers
            ' rollback with stage "NCREDITOHDR". A DBNull value is passed through to the procedure
            ' as SQL NULL.
            cmd.Parameters("@NumNota").Value = NotaCredito.Tables(0).Rows(0).Item("NumNota")
            cmd.Parameters("@NumTicketFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NumTicketFiscal")
            ' The note date is the server's current date. Any date carried in the incoming header
            ' row is not used.
            cmd.Parameters("@FechaNota").Value = Date.Today
            cmd.Parameters("@CodCliente").Value = NotaCredito.Tables(0).Rows(0).Item("CodCliente")
            cmd.Parameters("@NomCliente").Value = NotaCredito.Tables(0).Rows(0).Item("NomCliente")
            cmd.Parameters("@Direccion").Value = NotaCredito.Tables(0).Rows(0).Item("Direccion")
            cmd.Parameters("@CodigoVendedorSAP").Value = NotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP")
            cmd.Parameters("@NombreVendedorSAP").Value = NotaCredito.Tables(0).Rows(0).Item("NombreVendedorSAP")
            cmd.Parameters("@CodigoVendedorPOS").Value = NotaCredito.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cmd.Parameters("@NombreVendedorPOS").Value = NotaCredito.Tables(0).Rows(0).Item("NombreVendedorPOS")
            cmd.Parameters("@SubTotal").Value = NotaCredito.Tables(0).Rows(0).Item("SubTotal")
            cmd.Parameters("@PorcDescuento").Value = NotaCredito.Tables(0).Rows(0).Item("PorcDescuento")
            cmd.Parameters("@MontoDescuento").Value = NotaCredito.Tables(0).Rows(0).Item("MontoDescuento")
            cmd.Parameters("@MontoImpuesto").Value = NotaCredito.Tables(0).Rows(0).Item("MontoImpuesto")
            cmd.Parameters("@Exento").Value = NotaCredito.Tables(0).Rows(0).Item("Exento")
            cmd.Parameters("@Total").Value = NotaCredito.Tables(0).Rows(0).Item("Total")
            cmd.Parameters("@Comentario").Value = NotaCredito.Tables(0).Rows(0).Item("Comentario")
            cmd.Parameters("@CodCaja").Value = NotaCredito.Tables(0).Rows(0).Item("CodCaja")
            cmd.Parameters("@NomCaja").Value = NotaCredito.Tables(0).Rows(0).Item("NomCaja")
            cmd.Parameters("@NCorteZ").Value = NotaCredito.Tables(0).Rows(0).Item("NCorteZ")
            cmd.Parameters("@SerieSAP").Value = NotaCredito.Tables(0).Rows(0).Item("SerieSAP")
            cmd.Parameters("@Rif").Value = NotaCredito.Tables(0).Rows(0).Item("Rif")
            cmd.Parameters("@Telefono").Value = NotaCredito.Tables(0).Rows(0).Item("Telefono")
            cmd.Parameters("@EnviadoASAP").Value = NotaCredito.Tables(0).Rows(0).Item("EnviadoASAP")
            cmd.Parameters("@FacturaAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("FacturaAfectada")
            cmd.Parameters("@FechaFactura").Value = NotaCredito.Tables(0).Rows(0).Item("FechaFactura")
            cmd.Parameters("@CodApertura").Value = NotaCredito.Tables(0).Rows(0).Item("CodApertura")
            cmd.Parameters("@Orden").Value = NotaCredito.Tables(0).Rows(0).Item("Orden")
            cmd.Parameters("@CodigoMoneda").Value = NotaCredito.Tables(0).Rows(0).Item("CodigoMoneda")

            ' These three values, and @Error just below, are read from the first row of the
            ' Factura header table rather than from the credit note.
            cmd.Parameters("@NumDocConsPOS").Value = Factura.Tables(0).Rows(0).Item("NumDocConsPOS")
            cmd.Parameters("@DocEntry").Value = Factura.Tables(0).Rows(0).Item("DocEntry")
            cmd.Parameters("@CodClienteContado").Value = Factura.Tables(0).Rows(0).Item("CodClienteContado")

            cmd.Parameters("@Error").Value = Factura.Tables(0).Rows(0).Item("Error")

            cmd.Parameters("@FechaCreacion").Value = NotaCredito.Tables(0).Rows(0).Item("FechaCreacion")
            cmd.Parameters("@FechaModificacion").Value = NotaCredito.Tables(0).Rows(0).Item("FechaModificacion")
            cmd.Parameters("@Usuario").Value = NotaCredito.Tables(0).Rows(0).Item("Usuario")
            cmd.Parameters("@Devuelto").Value = NotaCredito.Tables(0).Rows(0).Item("Devuelto")
            cmd.Parameters("@Aplicado").Value = NotaCredito.Tables(0).Rows(0).Item("Aplicado")
            ' The time is the server's current time of day, a TimeSpan, which matches the
            ' SqlDbType.Time parameter.
            cmd.Parameters("@Hora").Value = DateTime.Now.TimeOfDay
            cmd.Parameters("@TasaUSD").Value = NotaCredito.Tables(0).Rows(0).Item("TasaUSD")
            cmd.Parameters("@TasaEUR").Value = NotaCredito.Tables(0).Rows(0).Item("TasaEUR")
            cmd.Parameters("@TasaCOP").Value = NotaCredito.Tables(0).Rows(0).Item("TasaCOP")
            cmd.Parameters("@TasaUSDFact").Value = NotaCredito.Tables(0).Rows(0).Item("TasaUSDFact")
            cmd.Parameters("@TasaEURFact").Value = NotaCredito.Tables(0).Rows(0).Item("TasaEURFact")
            cmd.Parameters("@TasaCOPFact").Value = NotaCredito.Tables(0).Rows(0).Item("TasaCOPFact")

            cmd.Parameters("@MontoIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("MontoIGTF")
            cmd.Parameters("@CodCajaFactAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("CodCajaFactAfectada")
            cmd.Parameters("@CodAperturaFactAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("CodAperturaFactAfectada")
            cmd.Parameters("@FormadePagoIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("FormadePagoIGTF")
            cmd.Parameters("@TipoCobroIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("TipoCobroIGTF")
            cmd.Parameters("@CodFPagoIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("CodFPagoIGTF")
            cmd.Parameters("@CuentaSAPIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("CuentaSAPIGTF")
            cmd.Parameters("@TipoNotaCredito").Value = NotaCredito.Tables(0).Rows(0).Item("TipoNotaCredito")
            cmd.Parameters("@TotalUSD").Value = NotaCredito.Tables(0).Rows(0).Item("TotalUSD")
            cmd.Parameters("@Motivo").Value = NotaCredito.Tables(0).Rows(0).Item("Motivo")
            cmd.Parameters("@Aplicable").Value = NotaCredito.Tables(0).Rows(0).Item("Aplicable")
            cmd.Parameters("@DocumentoBase").Value = NotaCredito.Tables(0).Rows(0).Item("DocumentoBase")
            cmd.Parameters("@MontoAplicable").Value = NotaCredito.Tables(0).Rows(0).Item("MontoAplicable")
            cmd.Parameters("@MontoAplicableUSD").Value = NotaCredito.Tables(0).Rows(0).Item("MontoAplicableUSD")
            cmd.Parameters("@NumFactFiscalAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("NumFactFiscalAfectada")
            cmd.Parameters("@SerialImpresoraFiscalAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("SerialImpresoraFiscalAfectada")
            cmd.Parameters("@NoFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NoFiscal")
            cmd.Parameters("@Retencion").Value = NotaCredito.Tables(0).Rows(0).Item("Retencion")
            cmd.Parameters("@PorcRetencion").Value = NotaCredito.Tables(0).Rows(0).Item("PorcRetencion")

            ' CommandType is set only once. Later stages change only CommandText and parameters,
            ' so every procedure in this method runs as a stored procedure.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_NCREDITOHDR"
            cmd.ExecuteNonQuery()
            ' The parameters must be cleared because the line procedure has a different parameter
            ' list. Leftover header parameters would be sent along with the next call and rejected
            ' by the procedure.
            cmd.Parameters.Clear()

            ' The line parameters are declared once and reused for every row. Only their values
            ' change inside the loop.
            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumLineas", SqlDbType.Int)
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            cmd.Parameters.Add("@Precio", SqlDbType.Decimal)
            cmd.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            cmd.Parameters.Add("@Exento", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            cmd.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Orden", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@FechaNota", SqlDbType.DateTime)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaUSDFact", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEURFact", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOPFact", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodCajaFactAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodAperturaFactAfectada", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TipoNotaCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Serial", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Imei", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            cmd.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
            cmd.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            cmd.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            cmd.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@NumLineaFacturaAfectada", SqlDbType.Int)
            cmd.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            cmd.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            cmd.Parameters.Add("@NumNCFiscal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            cmd.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            cmd.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)
            cmd.Parameters.Add("@Precio_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUsd_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUnt_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD_UM", SqlDbType.Decimal)


            Tabla = "NCREDITOLINE"
            cmd.CommandText = "NORVALOR_INSERTAR_NCREDITOLINE"
            ' The loop walks every row of the lines table by index. Rows marked Deleted are
            ' skipped, because reading Item on a deleted DataRow throws.
            For i As Integer = 0 To NotaCredito.Tables(1).Rows.Count - 1 Step +1

                If NotaCredito.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                    ' This finds the invoice line the credit-note line refers to by building a
                    ' filter from its NumLineaFacturaAfectada. For example, a value of 3 gives
                    ' "NumLineas = 3". When several invoice lines match, the first one is taken.
                    ' When none match, indexing the empty result throws, and everything rolls back
                    ' with stage "NCREDITOLINE".
                    Dim FacturaLinea As DataRow = Factura.Tables(1).Select("NumLineas = " & NotaCredito.Tables(1).Rows(i).Item("NumLineaFacturaAfectada"))(0)

                    cmd.Parameters("@NumNota").Value = NotaCredito.Tables(1).Rows(i).Item("NumNota")
                    cmd.Parameters("@NumLineas").Value = NotaCredito.Tables(1).Rows(i).Item("NumLineas")
                    cmd.Parameters("@CodArticulo").Value = NotaCredito.Tables(1).Rows(i).Item("CodArticulo")
                    cmd.Parameters("@Descripcion").Value = NotaCredito.Tables(1).Rows(i).Item("Descripcion")
                    cmd.Parameters("@Cantidad").Value = NotaCredito.Tables(1).Rows(i).Item("Cantidad")
                    cmd.Parameters("@Precio").Value = NotaCredito.Tables(1).Rows(i).Item("Precio")
                    cmd.Parameters("@PorcDescuento").Value = NotaCredito.Tables(1).Rows(i).Item("PorcDescuento")
                    cmd.Parameters("@MontoDescuento").Value = NotaCredito.Tables(1).Rows(i).Item("MontoDescuento")
                    cmd.Parameters("@TotalLinea").Value = NotaCredito.Tables(1).Rows(i).Item("TotalLinea")
                    cmd.Parameters("@Exento").Value = NotaCredito.Tables(1).Rows(i).Item("Exento")
                    cmd.Parameters("@CodigoAlmacen").Value = NotaCredito.Tables(1).Rows(i).Item("CodigoAlmacen")
                    cmd.Parameters("@CodBarra").Value = NotaCredito.Tables(1).Rows(i).Item("CodBarra")
                    cmd.Parameters("@MontoImpuesto").Value = NotaCredito.Tables(1).Rows(i).Item("MontoImpuesto")
                    cmd.Parameters("@CodCaja").Value = NotaCredito.Tables(1).Rows(i).Item("CodCaja")
                    cmd.Parameters("@CodImpuesto").Value = NotaCredito.Tables(1).Rows(i).Item("CodImpuesto")
                    ' @Orden receives the header's CodApertura value, not an Orden column, and it
                    ' is the same for every line.
                    cmd.Parameters("@Orden").Value = NotaCredito.Tables(0).Rows(0).Item("CodApertura")

                    cmd.Parameters("@PorcImpuesto").Value = NotaCredito.Tables(1).Rows(i).Item("PorcImpuesto")
                    ' Each line gets today's date, sent as a DateTime at midnight, matching the
                    ' header's FechaNota.
                    cmd.Parameters("@FechaNota").Value = Date.Today

                    cmd.Parameters("@TasaUSD").Value = NotaCredito.Tables(1).Rows(i).Item("TasaUSD")
                    cmd.Parameters("@TasaEUR").Value = NotaCredito.Tables(1).Rows(i).Item("TasaEUR")
                    cmd.Parameters("@TasaCOP").Value = NotaCredito.Tables(1).Rows(i).Item("TasaCOP")

                    cmd.Parameters("@TasaUSDFact").Value = NotaCredito.Tables(1).Rows(i).Item("TasaUSDFact")
                    cmd.Parameters("@TasaEURFact").Value = NotaCredito.Tables(1).Rows(i).Item("TasaEURFact")
                    cmd.Parameters("@TasaCOPFact").Value = NotaCredito.Tables(1).Rows(i).Item("TasaCOPFact")

                    cmd.Parameters("@CodCajaFactAfectada").Value = NotaCredito.Tables(1).Rows(i).Item("CodCajaFactAfectada")
                    cmd.Parameters("@CodAperturaFactAfectada").Value = NotaCredito.Tables(1).Rows(i).Item("CodAperturaFactAfectada")

                    cmd.Parameters("@PrecioUSD").Value = NotaCredito.Tables(1).Rows(i).Item("PrecioUSD")
                    ' TipoNotaCredito is copied from the header, so all lines of one note share
                    ' the same type.
                    cmd.Parameters("@TipoNotaCredito").Value = NotaCredito.Tables(0).Rows(0).Item("TipoNotaCredito")
                    cmd.Parameters("@Serial").Value = NotaCredito.Tables(1).Rows(i).Item("Serial")
                    cmd.Parameters("@Imei").Value = NotaCredito.Tables(1).Rows(i).Item("Imei")
                    cmd.Parameters("@ArtSerializado").Value = NotaCredito.Tables(1).Rows(i).Item("ArtSerializado")
                    cmd.Parameters("@ArtIMEI").Value = NotaCredito.Tables(1).Rows(i).Item("ArtIMEI")
                    cmd.Parameters("@CodCombo").Value = NotaCredito.Tables(1).Rows(i).Item("CodCombo")
                    cmd.Parameters("@TienePromocion").Value = NotaCredito.Tables(1).Rows(i).Item("TienePromocion")
                    cmd.Parameters("@CodPromocion").Value = NotaCredito.Tables(1).Rows(i).Item("CodPromocion")
                    cmd.Parameters("@ModPromocion").Value = NotaCredito.Tables(1).Rows(i).Item("ModPromocion")
                    cmd.Parameters("@PorcDescPro").Value = NotaCredito.Tables(1).Rows(i).Item("PorcDescPro")
                    cmd.Parameters("@CantidadLlevar").Value = NotaCredito.Tables(1).Rows(i).Item("CantidadLlevar")
                    cmd.Parameters("@CantidadPagar").Value = NotaCredito.Tables(1).Rows(i).Item("CantidadPagar")
                    cmd.Parameters("@CantidadMaximaExistencia").Value = NotaCredito.Tables(1).Rows(i).Item("CantidadMaximaExistencia")
                    cmd.Parameters("@CostoBs").Value = NotaCredito.Tables(1).Rows(i).Item("CostoBs")
                    cmd.Parameters("@CostoUsd").Value = NotaCredito.Tables(1).Rows(i).Item("CostoUsd")
                    cmd.Parameters("@NumLineaFacturaAfectada").Value = NotaCredito.Tables(1).Rows(i).Item("NumLineaFacturaAfectada")
                    cmd.Parameters("@ArtMedible").Value = NotaCredito.Tables(1).Rows(i).Item("ArtMedible")
                    cmd.Parameters("@ArtUMVenta").Value = NotaCredito.Tables(1).Rows(i).Item("ArtUMVenta")
                    cmd.Parameters("@ArtFactorUM").Value = NotaCredito.Tables(1).Rows(i).Item("ArtFactorUM")

                    ' The fiscal number of each line is the header's NumTicketFiscal.
                    cmd.Parameters("@NumNCFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NumTicketFiscal")

                    cmd.Parameters("@CodigoListaPrecio").Value = NotaCredito.Tables(1).Rows(i).Item("CodigoListaPrecio")

                    ' NoFiscal is also taken from the header, so a note is non-fiscal for all of
                    ' its lines or for none.
                    cmd.Parameters("@NoFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NoFiscal")

                    ' From here to the end of the parameter list, values come from the matched
                    ' invoice line found above, not from the credit-note line.
                    cmd.Parameters("@AplicoDescuentoEspecial").Value = FacturaLinea.Item("AplicoDescuentoEspecial")
                    cmd.Parameters("@PrecioUnt").Value = FacturaLinea.Item("PrecioUnt")
                    cmd.Parameters("@PrecioUntUSD").Value = FacturaLinea.Item("PrecioUntUSD")
                    cmd.Parameters("@CodListaArtAlt").Value = FacturaLinea.Item("CodListaArtAlt")
                    cmd.Parameters("@TotalCantidadXUndMed").Value = FacturaLinea.Item("TotalCantidadXUndMed")
                    cmd.Parameters("@Precio_UM").Value = FacturaLinea.Item("Precio_UM")
                    cmd.Parameters("@PrecioUsd_UM").Value = FacturaLinea.Item("PrecioUsd_UM")
                    cmd.Parameters("@PrecioUnt_UM").Value = FacturaLinea.Item("PrecioUnt_UM")
                    cmd.Parameters("@PrecioUntUSD_UM").Value = FacturaLinea.Item("PrecioUntUSD_UM")

                    ' The procedure runs once per non-deleted credit-note line, inside the shared
                    ' transaction.
                    cmd.ExecuteNonQuery()

                End If
            Next i

            ' The line parameters are cleared before switching to the audit procedure, which takes
            ' a different parameter set.
            cmd.Parameters.Clear()
            cmd.CommandText = "NORVALOR_INSERTAR_AUDITORIA"

            cmd.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            cmd.Parameters.Add("@DocDate", SqlDbType.DateTime)
            cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Inqty", SqlDbType.Decimal)
            cmd.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            cmd.Parameters.Add("@Balance", SqlDbType.Decimal)
            cmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Bplid", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BplName", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Hora", SqlDbType.Int)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumLine", SqlDbType.Int)
            cmd.Parameters.Add("@NumDocFiscal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            cmd.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Comments", SqlDbType.NVarChar)

            Tabla = "AUDITORIA"

            ' This is a second pass over the same credit-note lines, with the same Deleted filter,
            ' writing one audit row for each line inserted above.
            For i As Integer = 0 To NotaCredito.Tables(1).Rows.Count - 1 Step +1
                If NotaCredito.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then

                    ' Every audit row gets the same fixed object type, alongside the fixed
                    ' document type "NC" set further down.
                    cmd.Parameters("@ObjType").Value = "14" ' RETORNO ''NOTA AFECTADA
                    cmd.Parameters("@DocNum").Value = NotaCredito.Tables(1).Rows(i).Item("NumNota")
                    cmd.Parameters("@DocDate").Value = Date.Today
                    cmd.Parameters("@ItemCode").Value = NotaCredito.Tables(1).Rows(i).Item("CodArticulo")
                    cmd.Parameters("@Dscription").Value = NotaCredito.Tables(1).Rows(i).Item("Descripcion")
                    ' The returned quantity goes into the inbound column, using the line's
                    ' TotalCantidadXUndMed. The outbound quantity and the balance are always sent
                    ' as zero.
                    cmd.Parameters("@Inqty").Value = NotaCredito.Tables(1).Rows(i).Item("TotalCantidadXUndMed")

                    cmd.Parameters("@Ouqty").Value = 0
                    cmd.Parameters("@Balance").Value = 0
                    cmd.Parameters("@WhsCode").Value = NotaCredito.Tables(1).Rows(i).Item("CodigoAlmacen")
                    ' Branch and item group fields are always sent as empty strings.
                    cmd.Parameters("@Bplid").Value = ""
                    cmd.Parameters("@BplName").Value = ""
                    cmd.Parameters("@ItmsGrpNam").Value = ""
                    ' The time is built as the hour followed by a two-digit minute and then
                    ' converted for the Int parameter. For example, 9:05 gives "9" & "05" = "905",
                    ' and 14:30 gives 1430. The hour is not padded.
                    cmd.Parameters("@Hora").Value = CStr(DateTime.Now.Hour) & IIf((DateTime.Now.Minute < 10), "0" + CStr(DateTime.Now.Minute), CStr(DateTime.Now.Minute))
                    ' The register code comes from the line, but the opening code and fiscal
                    ' number below come from the header row.
                    cmd.Parameters("@CodCaja").Value = NotaCredito.Tables(1).Rows(i).Item("CodCaja")
                    cmd.Parameters("@CodApertura").Value = NotaCredito.Tables(0).Rows(0).Item("CodApertura")

                    cmd.Parameters("@TipoDoc").Value = "NC"
                    ' The audit line number is the row index plus one, counted over all rows
                    ' including deleted ones. If row 0 is deleted, the first audit row gets
                    ' NumLine 2.
                    cmd.Parameters("@NumLine").Value = i + 1
                    cmd.Parameters("@NumDocFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NumTicketFiscal")
                    cmd.Parameters("@WhsCodeHome").Value = ""
                    ' The destination warehouse is the line's own warehouse, and the home
                    ' warehouse is always empty.
                    cmd.Parameters("@WhsCodeDest").Value = NotaCredito.Tables(1).Rows(i).Item("CodigoAlmacen")
                    cmd.Parameters("@Comments").Value = NotaCredito.Tables(0).Rows(0).Item("Comentario")
                    cmd.ExecuteNonQuery()

                End If
            Next i

            ' The audit parameters are cleared before the tax stage.
            cmd.Parameters.Clear()

            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)



            ' Tax summary rows come from NotaCredito table 2. Only its non-deleted rows are
            ' inserted, each with its own NumNota and CodCaja values as sent.
            cmd.CommandText = "NORVALOR_INSERTAR_NCREDITOIMPUESTOS"
            Tabla = "NCREDITOIMPUESTOS"
            For i As Integer = 0 To NotaCredito.Tables(2).Rows.Count - 1 Step +1

                If NotaCredito.Tables(2).Rows(i).RowState <> DataRowState.Deleted Then

                    cmd.Parameters("@NumNota").Value = NotaCredito.Tables(2).Rows(i).Item("NumNota")
                    cmd.Parameters("@CodCaja").Value = NotaCredito.Tables(2).Rows(i).Item("CodCaja")
                    cmd.Parameters("@CodImpuesto").Value = NotaCredito.Tables(2).Rows(i).Item("CodImpuesto")
                    cmd.Parameters("@PorcImpuesto").Value = NotaCredito.Tables(2).Rows(i).Item("PorcImpuesto")
                    cmd.Parameters("@MontoImpuesto").Value = NotaCredito.Tables(2).Rows(i).Item("MontoImpuesto")
                    cmd.ExecuteNonQuery()

                End If
            Next i

            ' The tax parameters are cleared before the invoice-line update stage.
            cmd.Parameters.Clear()

            'NORVALOR_UPDATE_FACTURALINE_NCREDITO (@NumFactura,@NumLineas,@CodArticulo,@NumNotaCredito,@Devolucion)


            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumLineas", SqlDbType.Int)
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Devolucion", SqlDbType.NVarChar)


            ' The last stage writes back to the invoice lines. It uses Factura table 1, not the
            ' credit-note lines, so it depends on the caller having already filled NumNotaCredito
            ' on the affected invoice lines.
            cmd.CommandText = "NORVALOR_UPDATE_FACTURALINE_NCREDITO"
            Tabla = "FACTURALINE"

            ' Every non-deleted invoice line is visited, but only some of them are updated.
            For i As Integer = 0 To Factura.Tables(1).Rows.Count - 1 Step +1

                If Factura.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then

                    ' Only lines whose NumNotaCredito is non-blank after trimming are updated. A
                    ' value of "  " trims to "" with length 0 and is skipped. A DBNull value
                    ' cannot be converted to String here, so it throws and the whole transaction
                    ' rolls back with stage "FACTURALINE".
                    If Len(Trim(Factura.Tables(1).Rows(i).Item("NumNotaCredito"))) > 0 Then

                        cmd.Parameters("@NumFactura").Value = Factura.Tables(1).Rows(i).Item("NumFactura")
                        cmd.Parameters("@NumLineas").Value = Factura.Tables(1).Rows(i).Item("NumLineas")
                        cmd.Parameters("@CodArticulo").Value = Factura.Tables(1).Rows(i).Item("CodArticulo")
                        cmd.Parameters("@NumNotaCredito").Value = Factura.Tables(1).Rows(i).Item("NumNotaCredito")
                        ' @Devolucion is always sent as False, whatever the line holds.
                        cmd.Parameters("@Devolucion").Value = False
                        cmd.ExecuteNonQuery()

                    End If
                End If
            Next i

            ' The commit happens only after all four stages have finished without an exception.
            ' Until then, none of the inserts or updates are visible as committed.
            sqlT.Commit()

            ' The connection is closed and disposed after the commit. On this path the state check
            ' is always true, since the connection was opened above.
            If Conn.State = ConnectionState.Open Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()

            End If

            ' Success is reported only through this literal string. Failures never return a value;
            ' they surface as an exception.
            Return "SUCCESSFULL"

        Catch ex As Exception

            ' sqlT is assigned before the Try, so on this path it is never Nothing. The rollback
            ' undoes the header, lines, audit, tax and invoice-line work done so far.
            If Not IsNothing(sqlT) Then
                sqlT.Rollback()
            End If

            ' The connection is closed on the failure path too, after the rollback, so the
            ' transaction is resolved before the connection is released.
            If Conn.State = ConnectionState.Open Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()

            End If

            ' The caller receives a new exception whose message is the caught error's description,
            ' a space, and the stage name. For example, a missing column in the lines table yields
            ' the error text followed by " NCREDITOLINE".
            Throw New Exception(Err.Description & " " & Tabla)

        End Try

    End Function

End Class
