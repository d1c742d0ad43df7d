Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.EnterpriseServices
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports Newtonsoft
Imports System.Net.Mail
Imports System.Data.OracleClient
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "POS_NORVALOR"


    ''' <summary>
    ''' Copies one held ("en espera") invoice from a client-supplied DataSet into the back-office
    ''' SQL Server database through two stored procedures. The header comes from the first row of
    ''' table 0 and goes to NORVALOR_INSERTAR_FACTURAHDR. Each non-deleted row of table 1 then goes
    ''' to NORVALOR_INSERTAR_FACTURALINE. One connection and one SqlCommand are shared by both
    ''' stages; the parameter collection is cleared between them because each procedure takes a
    ''' different set. The method returns the fixed string "SUCCESSFULL" on success. Any failure is
    ''' rethrown as a plain Exception whose message ends with the name of the stage that was
    ''' running.
    ''' </summary>
    <WebMethod(Description:="Envia factura en espera al POS")> _
    Public Function CreateUpdateFacturaenEsperaTrans(Factura As DataSet) As String
        ' Stage marker, either "FACTURAHDR" or "FACTURALINE", appended to the rethrown error
        ' message. If an exception occurs before it is first assigned, it is still Nothing; VB
        ' string concatenation treats Nothing as empty, so the message then ends with just a
        ' space.
        Dim Ubicacion As String
        ' Declared outside the Try so that the Finally block can dispose it on both the success
        ' path and the failure path.
        Dim sql1 As New SqlClient.SqlConnection
        Try
            Dim SQLComm As New SqlClient.SqlCommand
            ' The connection string comes from a Service1 member. A malformed value fails here,
            ' before Ubicacion has been set.
            sql1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            ' Set before the connection opens, so connection failures are also reported under the
            ' header stage.
            Ubicacion = "FACTURAHDR"

            SQLComm.Connection = sql1
            ' Opened once and reused for the header insert and every line insert. The connection
            ' stays open until the explicit close or the Finally block.
            SQLComm.Connection.Open()


            '############### FACTURAHDR ###############

            SQLComm.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            ' Only names and SQL types are fixed here; values are assigned below. With
            ' CommandType.StoredProcedure, SqlClient binds parameters by name, so the order of
            ' these Add calls does not have to match the procedure's signature. Each name must
            ' match a procedure parameter.
            SQLComm.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@FechaFactura", SqlDbType.Date)
            SQLComm.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Exento", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Total", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Rif", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Cobrada", SqlDbType.Bit)
            SQLComm.Parameters.Add("@EnEspera", SqlDbType.Bit)
            SQLComm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SQLComm.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Almacen", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Orden", SqlDbType.Int)
            SQLComm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            SQLComm.Parameters.Add("@DocEntry", SqlDbType.Int)
            SQLComm.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Error", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            SQLComm.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            SQLComm.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Retencion", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Comprobante", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Tasa", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CantDiasCredito", SqlDbType.Int)
            SQLComm.Parameters.Add("@FechaVencimiento", SqlDbType.Date)
            SQLComm.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Hora", SqlDbType.Time)
            SQLComm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            SQLComm.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Anulado", SqlDbType.Bit)
            SQLComm.Parameters.Add("@Procesado", SqlDbType.Bit)
            SQLComm.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NoFiscal", SqlDbType.Bit)

            'Aqui RellenaMos los Datos del SqlComm

            SQLComm.Parameters("@NumFactura").Value = Factura.Tables(0).Rows(0).Item("NumFactura")
            ' Every header value except a few is read from Tables(0).Rows(0). An empty table 0
            ' therefore raises IndexOutOfRangeException, and a missing column raises
            ' ArgumentException; both are reported with the "FACTURAHDR" stage. A DBNull cell is
            ' passed through as DBNull.
            SQLComm.Parameters("@NumTicketFiscal").Value = Factura.Tables(0).Rows(0).Item("NumTicketFiscal")
            ' The invoice date comes from the server's current local date, not from the DataSet.
            ' Date.Today has a zero time part, which fits the Date parameter type.
            SQLComm.Parameters("@FechaFactura").Value = Date.Today
            SQLComm.Parameters("@CodCliente").Value = Factura.Tables(0).Rows(0).Item("CodCliente")
            SQLComm.Parameters("@NomCliente").Value = Factura.Tables(0).Rows(0).Item("NomCliente")
            SQLComm.Parameters("@Direccion").Value = Factura.Tables(0).Rows(0).Item("Direccion")
            SQLComm.Parameters("@CodigoVendedorSAP").Value = Factura.Tables(0).Rows(0).Item("CodigoVendedorSAP")
            SQLComm.Parameters("@NombreVendedorSAP").Value = Factura.Tables(0).Rows(0).Item("NombreVendedorSAP")
            SQLComm.Parameters("@CodigoVendedorPOS").Value = Factura.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            SQLComm.Parameters("@NombreVendedorPOS").Value = Factura.Tables(0).Rows(0).Item("NombreVendedorPOS")
            SQLComm.Parameters("@SubTotal").Value = Factura.Tables(0).Rows(0).Item("SubTotal")
            SQLComm.Parameters("@PorcDescuento").Value = Factura.Tables(0).Rows(0).Item("PorcDescuento")
            SQLComm.Parameters("@MontoDescuento").Value = Factura.Tables(0).Rows(0).Item("MontoDescuento")
            SQLComm.Parameters("@MontoImpuesto").Value = Factura.Tables(0).Rows(0).Item("MontoImpuesto")
            SQLComm.Parameters("@Exento").Value = Factura.Tables(0).Rows(0).Item("Exento")
            SQLComm.Parameters("@Total").Value = Factura.Tables(0).Rows(0).Item("Total")
            SQLComm.Parameters("@MontoSinAplicar").Value = Factura.Tables(0).Rows(0).Item("MontoSinAplicar")
            SQLComm.Parameters("@NCobro").Value = Factura.Tables(0).Rows(0).Item("NCobro")
            SQLComm.Parameters("@Comentario").Value = Factura.Tables(0).Rows(0).Item("Comentario")
            SQLComm.Parameters("@CodCaja").Value = Factura.Tables(0).Rows(0).Item("CodCaja")
            SQLComm.Parameters("@NomCaja").Value = Factura.Tables(0).Rows(0).Item("NomCaja")
            SQLComm.Parameters("@NCorteZ").Value = Factura.Tables(0).Rows(0).Item("NCorteZ")
            SQLComm.Parameters("@SerieSAP").Value = Factura.Tables(0).Rows(0).Item("SerieSAP")
            SQLComm.Parameters("@Rif").Value = Factura.Tables(0).Rows(0).Item("Rif")
            SQLComm.Parameters("@Telefono").Value = Factura.Tables(0).Rows(0).Item("Telefono")
            ' The Cobrada, EnEspera and EnviadoASAP flags are taken as sent by the caller; nothing
            ' here forces EnEspera to True.
            SQLComm.Parameters("@Cobrada").Value = Factura.Tables(0).Rows(0).Item("Cobrada")
            SQLComm.Parameters("@EnEspera").Value = Factura.Tables(0).Rows(0).Item("EnEspera")
            SQLComm.Parameters("@EnviadoASAP").Value = Factura.Tables(0).Rows(0).Item("EnviadoASAP")
            SQLComm.Parameters("@NumNotaCredito").Value = Factura.Tables(0).Rows(0).Item("NumNotaCredito")
            SQLComm.Parameters("@Almacen").Value = Factura.Tables(0).Rows(0).Item("Almacen")
            SQLComm.Parameters("@CodApertura").Value = Factura.Tables(0).Rows(0).Item("CodApertura")
            ' Orden, NumDocConsPOS and DocEntry are Int parameters. The cell values must convert
            ' to Int32 when the command executes, or ExecuteNonQuery fails under the header stage.
            SQLComm.Parameters("@Orden").Value = Factura.Tables(0).Rows(0).Item("Orden")
            SQLComm.Parameters("@NumDocConsPOS").Value = Factura.Tables(0).Rows(0).Item("NumDocConsPOS")
            SQLComm.Parameters("@DocEntry").Value = Factura.Tables(0).Rows(0).Item("DocEntry")
            SQLComm.Parameters("@CodClienteContado").Value = Factura.Tables(0).Rows(0).Item("CodClienteContado")
            SQLComm.Parameters("@Error").Value = Factura.Tables(0).Rows(0).Item("Error")
            SQLComm.Parameters("@CodigoMoneda").Value = Factura.Tables(0).Rows(0).Item("CodigoMoneda")
            ' Unlike FechaFactura, the creation and modification dates are passed as given in the
            ' DataSet.
            SQLComm.Parameters("@FechaCreacion").Value = Factura.Tables(0).Rows(0).Item("FechaCreacion")
            SQLComm.Parameters("@FechaModificacion").Value = Factura.Tables(0).Rows(0).Item("FechaModificacion")
            SQLComm.Parameters("@Usuario").Value = Factura.Tables(0).Rows(0).Item("Usuario")
            SQLComm.Parameters("@Retencion").Value = Factura.Tables(0).Rows(0).Item("Retencion")
            SQLComm.Parameters("@Comprobante").Value = Factura.Tables(0).Rows(0).Item("Comprobante")
            SQLComm.Parameters("@Tasa").Value = Factura.Tables(0).Rows(0).Item("Tasa")
            SQLComm.Parameters("@CantDiasCredito").Value = Factura.Tables(0).Rows(0).Item("CantDiasCredito")
            SQLComm.Parameters("@FechaVencimiento").Value = Factura.Tables(0).Rows(0).Item("FechaVencimiento")
            SQLComm.Parameters("@TipoFacturacion").Value = Factura.Tables(0).Rows(0).Item("TipoFacturacion")
            ' The time is also server time, taken as a TimeSpan, which is the type SqlDbType.Time
            ' expects. If FechaFactura is read just before midnight and Hora just after, the two
            ' values can fall on adjacent days.
            SQLComm.Parameters("@Hora").Value = DateTime.Now.TimeOfDay
            SQLComm.Parameters("@TasaUSD").Value = Factura.Tables(0).Rows(0).Item("TasaUSD")
            SQLComm.Parameters("@TasaEUR").Value = Factura.Tables(0).Rows(0).Item("TasaEUR")
            SQLComm.Parameters("@TasaCOP").Value = Factura.Tables(0).Rows(0).Item("TasaCOP")
            SQLComm.Parameters("@MontoIGTF").Value = Factura.Tables(0).Rows(0).Item("MontoIGTF")
            SQLComm.Parameters("@BaseIGTF").Value = Factura.Tables(0).Rows(0).Item("BaseIGTF")
            SQLComm.Parameters("@MontoSinAplicarUSD").Value = Factura.Tables(0).Rows(0).Item("MontoSinAplicarUSD")
            SQLComm.Parameters("@FacturaACredito").Value = Factura.Tables(0).Rows(0).Item("FacturaACredito")
            SQLComm.Parameters("@RefFactCredito").Value = Factura.Tables(0).Rows(0).Item("RefFactCredito")
            ' Anulado and Procesado are always sent as False, whatever the DataSet contains; the
            ' DataSet is not expected to carry these two columns.
            SQLComm.Parameters("@Anulado").Value = False
            SQLComm.Parameters("@Procesado").Value = False
            SQLComm.Parameters("@DocumentoBase").Value = Factura.Tables(0).Rows(0).Item("DocumentoBase")
            SQLComm.Parameters("@NCotizacion").Value = Factura.Tables(0).Rows(0).Item("NCotizacion")
            SQLComm.Parameters("@TipoDescuento").Value = Factura.Tables(0).Rows(0).Item("TipoDescuento")
            SQLComm.Parameters("@NoFiscal").Value = Factura.Tables(0).Rows(0).Item("NoFiscal")


            ' This command type stays in effect for the line stage, because that stage changes
            ' only CommandText.
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "NORVALOR_INSERTAR_FACTURAHDR"
            ' The header is inserted before any line, so if a line insert fails afterwards, the
            ' header call has already been executed.
            SQLComm.ExecuteNonQuery()
            ' Needed because the line procedure takes a different parameter set. Names such as
            ' @PorcDescuento, @Exento and @CodCaja appear in both sets, and adding them again
            ' without clearing would raise a duplicate-name error; leftover header-only parameters
            ' would also be sent to the line procedure.
            SQLComm.Parameters.Clear()
            '###########################################


            '############### FACTURALINE ###############
            SQLComm.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            ' Added once, outside the loop. Each iteration reassigns every one of these values, so
            ' no value from a previous row carries over to the next call.
            SQLComm.Parameters.Add("@NumLineas", SqlDbType.Int)
            SQLComm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Precio", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Exento", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Orden", SqlDbType.Int)
            SQLComm.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Devolucion", SqlDbType.Bit)
            SQLComm.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            ' Declared as DateTime here, whereas the header uses Date, but it is filled with the
            ' same midnight value from Date.Today.
            SQLComm.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            SQLComm.Parameters.Add("@CodTecnico", SqlDbType.Int)
            SQLComm.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Serial", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@Imei", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            SQLComm.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
            SQLComm.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@AutorizaDesc", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@AutorizaCambioPrecio", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            SQLComm.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            SQLComm.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            SQLComm.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            SQLComm.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@Precio_UM", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@PrecioUsd_UM", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@PrecioUnt_UM", SqlDbType.Decimal)
            SQLComm.Parameters.Add("@PrecioUntUSD_UM", SqlDbType.Decimal)

            ' Set before table 1 is first touched, so a missing second table or a bad line value
            ' is reported as "FACTURALINE".
            Ubicacion = "FACTURALINE"
            ' Reuses the open connection and the StoredProcedure command type set for the header.
            SQLComm.CommandText = "NORVALOR_INSERTAR_FACTURALINE"
            ' One procedure call per surviving row. For example, with three rows where row 1 is
            ' marked Deleted, the procedure runs twice, for rows 0 and 2. With an empty table 1,
            ' only the header is inserted.
            For i = 0 To Factura.Tables(1).Rows.Count - 1
                ' Reading Item on a row in the Deleted state throws
                ' DeletedRowInaccessibleException, so such rows must be skipped before any column
                ' is read.
                If Not Factura.Tables(1).Rows(i).RowState = DataRowState.Deleted Then
                    ' Each line carries its own NumFactura from table 1; the code does not check
                    ' that it matches the header's NumFactura.
                    SQLComm.Parameters("@NumFactura").Value = Factura.Tables(1).Rows(i).Item("NumFactura")
                    SQLComm.Parameters("@NumLineas").Value = Factura.Tables(1).Rows(i).Item("NumLineas")
                    SQLComm.Parameters("@CodArticulo").Value = Factura.Tables(1).Rows(i).Item("CodArticulo")
                    SQLComm.Parameters("@Descripcion").Value = Factura.Tables(1).Rows(i).Item("Descripcion")
                    SQLComm.Parameters("@Cantidad").Value = Factura.Tables(1).Rows(i).Item("Cantidad")
                    SQLComm.Parameters("@Precio").Value = Factura.Tables(1).Rows(i).Item("Precio")
                    SQLComm.Parameters("@PorcDescuento").Value = Factura.Tables(1).Rows(i).Item("PorcDescuento")
                    SQLComm.Parameters("@MontoDescuento").Value = Factura.Tables(1).Rows(i).Item("MontoDescuento")
                    SQLComm.Parameters("@TotalLinea").Value = Factura.Tables(1).Rows(i).Item("TotalLinea")
                    SQLComm.Parameters("@Exento").Value = Factura.Tables(1).Rows(i).Item("Exento")
                    SQLComm.Parameters("@CodigoAlmacen").Value = Factura.Tables(1).Rows(i).Item("CodigoAlmacen")
                    SQLComm.Parameters("@CodBarra").Value = Factura.Tables(1).Rows(i).Item("CodBarra")
                    SQLComm.Parameters("@MontoImpuesto").Value = Factura.Tables(1).Rows(i).Item("MontoImpuesto")
                    SQLComm.Parameters("@CodCaja").Value = Factura.Tables(1).Rows(i).Item("CodCaja")
                    SQLComm.Parameters("@CodImpuesto").Value = Factura.Tables(1).Rows(i).Item("CodImpuesto")
                    SQLComm.Parameters("@CodApertura").Value = Factura.Tables(1).Rows(i).Item("CodApertura")
                    SQLComm.Parameters("@Orden").Value = Factura.Tables(1).Rows(i).Item("Orden")
                    SQLComm.Parameters("@PorcImpuesto").Value = Factura.Tables(1).Rows(i).Item("PorcImpuesto")
                    SQLComm.Parameters("@Devolucion").Value = Factura.Tables(1).Rows(i).Item("Devolucion")
                    SQLComm.Parameters("@NumNotaCredito").Value = Factura.Tables(1).Rows(i).Item("NumNotaCredito")
                    ' Uses the same server date as the header's FechaFactura; both are read with
                    ' Date.Today, so they agree unless the two calls straddle midnight.
                    SQLComm.Parameters("@FechaFactura").Value = Date.Today
                    SQLComm.Parameters("@CodTecnico").Value = Factura.Tables(1).Rows(i).Item("CodTecnico")
                    SQLComm.Parameters("@NomTecnico").Value = Factura.Tables(1).Rows(i).Item("NomTecnico")
                    ' Taken from the header row rather than the line row, so every line gets the
                    ' header's billing type.
                    SQLComm.Parameters("@TipoFacturacion").Value = Factura.Tables(0).Rows(0).Item("TipoFacturacion")
                    SQLComm.Parameters("@PrecioUSD").Value = Factura.Tables(1).Rows(i).Item("PrecioUSD")
                    SQLComm.Parameters("@TotalLineaUSD").Value = Factura.Tables(1).Rows(i).Item("TotalLineaUSD")
                    SQLComm.Parameters("@IvaUSD").Value = Factura.Tables(1).Rows(i).Item("IvaUSD")
                    SQLComm.Parameters("@DescuentoUSD").Value = Factura.Tables(1).Rows(i).Item("DescuentoUSD")
                    SQLComm.Parameters("@Serial").Value = Factura.Tables(1).Rows(i).Item("Serial")
                    ' The column name in the DataSet is IMEI; only the parameter name differs in
                    ' case.
                    SQLComm.Parameters("@Imei").Value = Factura.Tables(1).Rows(i).Item("IMEI")
                    SQLComm.Parameters("@TasaUSD").Value = Factura.Tables(1).Rows(i).Item("TasaUSD")
                    SQLComm.Parameters("@TasaEUR").Value = Factura.Tables(1).Rows(i).Item("TasaEUR")
                    SQLComm.Parameters("@TasaCOP").Value = Factura.Tables(1).Rows(i).Item("TasaCOP")
                    SQLComm.Parameters("@TienePromocion").Value = Factura.Tables(1).Rows(i).Item("TienePromocion")
                    SQLComm.Parameters("@CodPromocion").Value = Factura.Tables(1).Rows(i).Item("CodPromocion")
                    SQLComm.Parameters("@ModPromocion").Value = Factura.Tables(1).Rows(i).Item("ModPromocion")
                    SQLComm.Parameters("@PorcDescPro").Value = Factura.Tables(1).Rows(i).Item("PorcDescPro")
                    SQLComm.Parameters("@CantidadLlevar").Value = Factura.Tables(1).Rows(i).Item("CantidadLlevar")
                    SQLComm.Parameters("@CantidadPagar").Value = Factura.Tables(1).Rows(i).Item("CantidadPagar")
                    SQLComm.Parameters("@CantidadMaximaExistencia").Value = Factura.Tables(1).Rows(i).Item("CantidadMaximaExistencia")
                    SQLComm.Parameters("@CostoBs").Value = Factura.Tables(1).Rows(i).Item("CostoBs")
                    SQLComm.Parameters("@CostoUsd").Value = Factura.Tables(1).Rows(i).Item("CostoUsd")
                    SQLComm.Parameters("@ArtSerializado").Value = Factura.Tables(1).Rows(i).Item("ArtSerializado")
                    SQLComm.Parameters("@ArtIMEI").Value = Factura.Tables(1).Rows(i).Item("ArtIMEI")
                    SQLComm.Parameters("@CodCombo").Value = Factura.Tables(1).Rows(i).Item("CodCombo")
                    SQLComm.Parameters("@AutorizaDesc").Value = Factura.Tables(1).Rows(i).Item("AutorizaDesc")
                    SQLComm.Parameters("@AutorizaCambioPrecio").Value = Factura.Tables(1).Rows(i).Item("AutorizaCambioPrecio")
                    SQLComm.Parameters("@ArtMedible").Value = Factura.Tables(1).Rows(i).Item("ArtMedible")
                    SQLComm.Parameters("@ArtUMVenta").Value = Factura.Tables(1).Rows(i).Item("ArtUMVenta")
                    SQLComm.Parameters("@ArtFactorUM").Value = Factura.Tables(1).Rows(i).Item("ArtFactorUM")
                    ' The line's fiscal number is the header's NumTicketFiscal, copied onto every
                    ' line.
                    SQLComm.Parameters("@NumFactFiscal").Value = Factura.Tables(0).Rows(0).Item("NumTicketFiscal")
                    SQLComm.Parameters("@CodigoListaPrecio").Value = Factura.Tables(1).Rows(i).Item("CodigoListaPrecio")
                    SQLComm.Parameters("@CodVendedorPOS").Value = Factura.Tables(1).Rows(i).Item("CodVendedorPOS")
                    ' NoFiscal also comes from the header, keeping every line consistent with the
                    ' header's fiscal flag.
                    SQLComm.Parameters("@NoFiscal").Value = Factura.Tables(0).Rows(0).Item("NoFiscal")
                    SQLComm.Parameters("@AplicoDescuentoEspecial").Value = Factura.Tables(1).Rows(i).Item("AplicoDescuentoEspecial")
                    SQLComm.Parameters("@PrecioUnt").Value = Factura.Tables(1).Rows(i).Item("PrecioUnt")
                    SQLComm.Parameters("@PrecioUntUSD").Value = Factura.Tables(1).Rows(i).Item("PrecioUntUSD")
                    SQLComm.Parameters("@CodListaArtAlt").Value = Factura.Tables(1).Rows(i).Item("CodListaArtAlt")
                    SQLComm.Parameters("@TotalCantidadXUndMed").Value = Factura.Tables(1).Rows(i).Item("TotalCantidadXUndMed")
                    SQLComm.Parameters("@Precio_UM").Value = Factura.Tables(1).Rows(i).Item("Precio_UM")
                    SQLComm.Parameters("@PrecioUsd_UM").Value = Factura.Tables(1).Rows(i).Item("PrecioUsd_UM")
                    SQLComm.Parameters("@PrecioUnt_UM").Value = Factura.Tables(1).Rows(i).Item("PrecioUnt_UM")
                    SQLComm.Parameters("@PrecioUntUSD_UM").Value = Factura.Tables(1).Rows(i).Item("PrecioUntUSD_UM")

                    ' Executed with whatever values were just assigned. A conversion or database
                    ' error here aborts the loop, leaving the header and any earlier lines already
                    ' sent.
                    SQLComm.ExecuteNonQuery()
                End If
            Next
            ' Empties the shared parameter collection once all lines are done.
            SQLComm.Parameters.Clear()
            '###########################################

            SQLComm.Connection.Close()
            ' SQLComm.Connection is the same object as sql1. Disposing it again in Finally has no
            ' further effect, since Dispose on an already-disposed SqlConnection does nothing.
            SQLComm.Connection.Dispose()

            ' Success is signaled only by this fixed string; every failure surfaces as an
            ' exception instead.
            Return ("SUCCESSFULL")
        Catch ex As Exception
            ' Err.Description holds the message of the caught exception. The caller gets a new
            ' Exception whose message is that text, a space, and the stage name, for example
            ' "<message> FACTURALINE" when a line insert fails.
            Throw New Exception(Err.Description + " " + Ubicacion)
        Finally
            ' Runs on both paths, so the connection is closed and released even when an exception
            ' is rethrown.
            sql1.Dispose()
        End Try

    End Function

#End Region

End Class
