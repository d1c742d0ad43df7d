' Receives a credit note from a point of sale as a DataSet and stores it in the back-office SQL
' Server database through two stored procedures. The first row of table 0 supplies the header, and
' each row of table 1 supplies one line. The header and all lines are written in a single
' transaction, so they are committed together or not at all. An existence check keyed on the
' header's NumNota, CodCaja and CodApertura plus the branch argument runs first and can end the
' call with success before anything is written. After the commit, UpdateExistenciaConsolidado is
' called once per line, outside the transaction, and its failures do not change the reply.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data.OracleClient
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' The WebMethod attribute publishes this function as an ASMX operation, so the DataSet arrives
    ''' serialized from the caller and the returned string or a thrown exception goes back as the
    ''' reply. Callers get exactly "SUCCESSFULL" both when the note is newly stored and when the
    ''' existence check stops the call early. Every other outcome reaches them as an error, not as a
    ''' different return value.
    ''' </summary>
    <WebMethod(Description:="Envia Nota de credito al POS")>
    Public Function CreateUpdateNotaCreditoConsolidado(NotaCredito As DataSet, IDSucursal As String, Sucursal As String) As String
        ' The connection is created before the Try so the Catch block can always dispose it. At
        ' that point it may be unopened, if the existence check or a data read failed, or open
        ' with an uncommitted transaction, if an insert failed.
        Dim Cnx As New SqlConnection
        Try


            ' GetNCExisteConsolidado receives the header's NumNota, CodCaja and CodApertura plus
            ' the IDSucursal argument. A True result returns the success string before any
            ' connection is opened or any row is written. This line reads Tables(0).Rows(0), so a
            ' DataSet with no first table, or with an empty header table, throws here and surfaces
            ' through the outer Catch.
            If GetNCExisteConsolidado(NotaCredito.Tables(0).Rows(0).Item("NumNota"), NotaCredito.Tables(0).Rows(0).Item("CodCaja"), NotaCredito.Tables(0).Rows(0).Item("CodApertura"), IDSucursal) = True Then
                Return "SUCCESSFULL"
            End If

            Dim StrSQL As String

            Dim Cmm As New SqlCommand

            ' All writes go to the database named by Globales.NORVALOR_BACKOFICE_ConnectionString.
            ' The existence check above is not given this connection, which is not yet open when
            ' the check runs.
            Cnx.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            Dim daDatosRepor As SqlDataAdapter = New SqlDataAdapter
            Dim i As Int16
            i = 0

            Dim Tabla As String
            Tabla = "NCREDITOHDR"

            Cmm.Connection = Cnx
            ' Opening through Cmm.Connection opens Cnx itself, because both refer to the same
            ' object.
            Cmm.Connection.Open()
            ' One local transaction covers the header insert and every line insert. SqlClient
            ' throws on ExecuteNonQuery if a command runs on a connection with a pending local
            ' transaction without its Transaction property set to it. The same Cmm is reused for
            ' all inserts, so setting it once here is enough.
            Cmm.Transaction = Cnx.BeginTransaction()

            'Guardar Cabecera

            Cmm.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            ' The parameters are declared with a type but no size, so SqlClient derives the size
            ' of each string parameter from its assigned value. With CommandType.StoredProcedure
            ' they are bound to the procedure's parameters by name. The names must therefore match
            ' the header procedure's parameters, while their order here does not matter.
            Cmm.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@FechaNota", SqlDbType.[Date])
            Cmm.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            Cmm.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            Cmm.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Exento", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Total", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Rif", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            Cmm.Parameters.Add("@FacturaAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@FechaFactura", SqlDbType.[Date])
            Cmm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Orden", SqlDbType.Int)
            Cmm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            Cmm.Parameters.Add("@DocEntry", SqlDbType.Int)
            Cmm.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Error", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@FechaCreacion", SqlDbType.[Date])
            Cmm.Parameters.Add("@FechaModificacion", SqlDbType.[Date])
            Cmm.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Devuelto", SqlDbType.Bit)
            Cmm.Parameters.Add("@Aplicado", SqlDbType.Bit)
            Cmm.Parameters.Add("@LogErrorIntegrador", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Hora", SqlDbType.Time)
            Cmm.Parameters.Add("@CorteX", SqlDbType.Bit)
            Cmm.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaUSDFact", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaEURFact", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaCOPFact", SqlDbType.Decimal)
            Cmm.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CodCajaFactAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodAperturaFactAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodFPagoIGTF", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CuentaSAPIGTF", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@FormadePagoIGTF", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TipoNotaCredito", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TotalUSD", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Aplicable", SqlDbType.Bit)
            Cmm.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@MontoAplicable", SqlDbType.Decimal)
            Cmm.Parameters.Add("@MontoAplicableUSD", SqlDbType.Decimal)
            Cmm.Parameters.Add("@NumFactFiscalAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@SerialImpresoraFiscalAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            Cmm.Parameters.Add("@Retencion", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PorcRetencion", SqlDbType.Decimal)


            ' Each header value is copied by column name from the first row of table 0. A missing
            ' column throws ArgumentException and aborts the whole call, so the caller's DataSet
            ' must carry every column named here. DBNull values pass through as SQL NULL. Values
            ' are converted to the declared SqlDbType at execution, and a value that cannot be
            ' converted fails the insert.
            Cmm.Parameters("@NumNota").Value = NotaCredito.Tables(0).Rows(0).Item("NumNota")
            Cmm.Parameters("@NumTicketFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NumTicketFiscal")
            ' FechaNota, FechaFactura, FechaCreacion and FechaModificacion are sent as
            ' SqlDbType.Date, which carries only the date part. The header's time of day travels
            ' separately in @Hora as SqlDbType.Time. For example, a FechaNota holding 14:35 on
            ' some day is sent as that day alone, and the 14:35 reaches the procedure only through
            ' Hora.
            Cmm.Parameters("@FechaNota").Value = NotaCredito.Tables(0).Rows(0).Item("FechaNota")
            Cmm.Parameters("@CodCliente").Value = NotaCredito.Tables(0).Rows(0).Item("CodCliente")
            Cmm.Parameters("@NomCliente").Value = NotaCredito.Tables(0).Rows(0).Item("NomCliente")
            Cmm.Parameters("@Direccion").Value = NotaCredito.Tables(0).Rows(0).Item("Direccion")
            Cmm.Parameters("@CodigoVendedorSAP").Value = NotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP")
            Cmm.Parameters("@NombreVendedorSAP").Value = NotaCredito.Tables(0).Rows(0).Item("NombreVendedorSAP")
            Cmm.Parameters("@CodigoVendedorPOS").Value = NotaCredito.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            Cmm.Parameters("@NombreVendedorPOS").Value = NotaCredito.Tables(0).Rows(0).Item("NombreVendedorPOS")
            Cmm.Parameters("@SubTotal").Value = NotaCredito.Tables(0).Rows(0).Item("SubTotal")
            Cmm.Parameters("@PorcDescuento").Value = NotaCredito.Tables(0).Rows(0).Item("PorcDescuento")
            Cmm.Parameters("@MontoDescuento").Value = NotaCredito.Tables(0).Rows(0).Item("MontoDescuento")
            Cmm.Parameters("@MontoImpuesto").Value = NotaCredito.Tables(0).Rows(0).Item("MontoImpuesto")
            Cmm.Parameters("@Exento").Value = NotaCredito.Tables(0).Rows(0).Item("Exento")
            Cmm.Parameters("@Total").Value = NotaCredito.Tables(0).Rows(0).Item("Total")
            Cmm.Parameters("@Comentario").Value = NotaCredito.Tables(0).Rows(0).Item("Comentario")
            Cmm.Parameters("@CodCaja").Value = NotaCredito.Tables(0).Rows(0).Item("CodCaja")
            Cmm.Parameters("@NomCaja").Value = NotaCredito.Tables(0).Rows(0).Item("NomCaja")
            Cmm.Parameters("@NCorteZ").Value = NotaCredito.Tables(0).Rows(0).Item("NCorteZ")
            Cmm.Parameters("@SerieSAP").Value = NotaCredito.Tables(0).Rows(0).Item("SerieSAP")
            Cmm.Parameters("@Rif").Value = NotaCredito.Tables(0).Rows(0).Item("Rif")
            Cmm.Parameters("@Telefono").Value = NotaCredito.Tables(0).Rows(0).Item("Telefono")
            Cmm.Parameters("@EnviadoASAP").Value = NotaCredito.Tables(0).Rows(0).Item("EnviadoASAP")
            Cmm.Parameters("@FacturaAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("FacturaAfectada")
            Cmm.Parameters("@FechaFactura").Value = NotaCredito.Tables(0).Rows(0).Item("FechaFactura")
            Cmm.Parameters("@CodApertura").Value = NotaCredito.Tables(0).Rows(0).Item("CodApertura")
            Cmm.Parameters("@Orden").Value = NotaCredito.Tables(0).Rows(0).Item("Orden")
            Cmm.Parameters("@CodigoMoneda").Value = NotaCredito.Tables(0).Rows(0).Item("CodigoMoneda")
            Cmm.Parameters("@NumDocConsPOS").Value = NotaCredito.Tables(0).Rows(0).Item("NumDocConsPOS")
            Cmm.Parameters("@DocEntry").Value = NotaCredito.Tables(0).Rows(0).Item("DocEntry")
            Cmm.Parameters("@CodClienteContado").Value = NotaCredito.Tables(0).Rows(0).Item("CodClienteContado")
            Cmm.Parameters("@Error").Value = NotaCredito.Tables(0).Rows(0).Item("Error")
            Cmm.Parameters("@FechaCreacion").Value = NotaCredito.Tables(0).Rows(0).Item("FechaCreacion")
            Cmm.Parameters("@FechaModificacion").Value = NotaCredito.Tables(0).Rows(0).Item("FechaModificacion")
            Cmm.Parameters("@Usuario").Value = NotaCredito.Tables(0).Rows(0).Item("Usuario")
            Cmm.Parameters("@Devuelto").Value = NotaCredito.Tables(0).Rows(0).Item("Devuelto")
            Cmm.Parameters("@Aplicado").Value = NotaCredito.Tables(0).Rows(0).Item("Aplicado")
            Cmm.Parameters("@LogErrorIntegrador").Value = NotaCredito.Tables(0).Rows(0).Item("LogErrorIntegrador")
            ' IDSucursal and Sucursal come from the method arguments, not from the DataSet. The
            ' branch recorded with the note is therefore the one given by the caller of the web
            ' method. The same pair is also sent with every line and passed to the stock update.
            Cmm.Parameters("@IDSucursal").Value = IDSucursal
            Cmm.Parameters("@Sucursal").Value = Sucursal
            Cmm.Parameters("@Hora").Value = NotaCredito.Tables(0).Rows(0).Item("Hora")
            Cmm.Parameters("@CorteX").Value = NotaCredito.Tables(0).Rows(0).Item("CorteX")
            Cmm.Parameters("@NCorteX").Value = NotaCredito.Tables(0).Rows(0).Item("NCorteX")
            Cmm.Parameters("@TasaUSD").Value = NotaCredito.Tables(0).Rows(0).Item("TasaUSD")
            Cmm.Parameters("@TasaEUR").Value = NotaCredito.Tables(0).Rows(0).Item("TasaEUR")
            Cmm.Parameters("@TasaCOP").Value = NotaCredito.Tables(0).Rows(0).Item("TasaCOP")
            Cmm.Parameters("@TasaUSDFact").Value = NotaCredito.Tables(0).Rows(0).Item("TasaUSDFact")
            Cmm.Parameters("@TasaEURFact").Value = NotaCredito.Tables(0).Rows(0).Item("TasaEURFact")
            Cmm.Parameters("@TasaCOPFact").Value = NotaCredito.Tables(0).Rows(0).Item("TasaCOPFact")
            Cmm.Parameters("@MontoIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("MontoIGTF")
            Cmm.Parameters("@CodCajaFactAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("CodCajaFactAfectada")
            Cmm.Parameters("@CodAperturaFactAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("CodAperturaFactAfectada")
            Cmm.Parameters("@CodFPagoIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("CodFPagoIGTF")
            Cmm.Parameters("@CuentaSAPIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("CuentaSAPIGTF")
            Cmm.Parameters("@FormadePagoIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("FormadePagoIGTF")
            Cmm.Parameters("@TipoCobroIGTF").Value = NotaCredito.Tables(0).Rows(0).Item("TipoCobroIGTF")
            Cmm.Parameters("@TipoNotaCredito").Value = NotaCredito.Tables(0).Rows(0).Item("TipoNotaCredito")
            Cmm.Parameters("@TotalUSD").Value = NotaCredito.Tables(0).Rows(0).Item("TotalUSD")
            Cmm.Parameters("@Motivo").Value = NotaCredito.Tables(0).Rows(0).Item("Motivo")
            Cmm.Parameters("@Aplicable").Value = NotaCredito.Tables(0).Rows(0).Item("Aplicable")
            Cmm.Parameters("@DocumentoBase").Value = NotaCredito.Tables(0).Rows(0).Item("DocumentoBase")
            Cmm.Parameters("@MontoAplicable").Value = NotaCredito.Tables(0).Rows(0).Item("MontoAplicable")
            Cmm.Parameters("@MontoAplicableUSD").Value = NotaCredito.Tables(0).Rows(0).Item("MontoAplicableUSD")
            Cmm.Parameters("@NumFactFiscalAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("NumFactFiscalAfectada")
            Cmm.Parameters("@SerialImpresoraFiscalAfectada").Value = NotaCredito.Tables(0).Rows(0).Item("SerialImpresoraFiscalAfectada")
            Cmm.Parameters("@NoFiscal").Value = NotaCredito.Tables(0).Rows(0).Item("NoFiscal")
            Cmm.Parameters("@Retencion").Value = NotaCredito.Tables(0).Rows(0).Item("Retencion")
            Cmm.Parameters("@PorcRetencion").Value = NotaCredito.Tables(0).Rows(0).Item("PorcRetencion")

            ' CommandText names the procedure, and the parameters are matched to it by name.
            Cmm.CommandType = CommandType.StoredProcedure
            ' The header procedure runs once. If it raises an error, control jumps to the outer
            ' Catch before any line is inserted, and the open transaction is discarded there.
            Cmm.CommandText = "NORVALOR_INSERTAR_NCREDITOHDR_CONSOLIDADO"
            Cmm.ExecuteNonQuery()

            'Guardar Notas de crédito Lineas

            Cmm.Parameters.Clear()

            ' The Parameters.Clear above is needed because SQL Server rejects a stored-procedure
            ' call that passes parameters the procedure does not declare. Several names, such as
            ' @NumNota, @TasaUSD and @NoFiscal, are declared again here for the line procedure.
            Cmm.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NumLineas", SqlDbType.Int)
            Cmm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Precio", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            Cmm.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Exento", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            ' For the lines, @Orden is declared as NVarChar, while the header's @Orden is Int.
            Cmm.Parameters.Add("@Orden", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            ' Unlike the header's @FechaNota, the line @FechaNota is a DateTime, so the time part
            ' of each line's FechaNota is kept.
            Cmm.Parameters.Add("@FechaNota", SqlDbType.DateTime)
            Cmm.Parameters.Add("@PorcComisionVend", SqlDbType.Decimal)
            Cmm.Parameters.Add("@ComisionVendedor", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PorcComisionEncarg", SqlDbType.Decimal)
            Cmm.Parameters.Add("@ComisionEncarg", SqlDbType.Decimal)
            Cmm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaUSDFact", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaEURFact", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TasaCOPFact", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CodCajaFactAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodAperturaFactAfectada", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            Cmm.Parameters.Add("@TipoNotaCredito", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Serial", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@Imei", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            Cmm.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
            Cmm.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            Cmm.Parameters.Add("@NumLineaFacturaAfectada", SqlDbType.Int)
            Cmm.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            Cmm.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            Cmm.Parameters.Add("@NumNCFiscal", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            Cmm.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            Cmm.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            Cmm.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            Cmm.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)
            Cmm.Parameters.Add("@Precio_UM", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PrecioUsd_UM", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PrecioUnt_UM", SqlDbType.Decimal)
            Cmm.Parameters.Add("@PrecioUntUSD_UM", SqlDbType.Decimal)
            Tabla = "NCREDITOLINE"

            ' CommandType is still StoredProcedure from the header step, so only the procedure
            ' name has to change. The parameter objects are created once, and only their values
            ' are replaced for each line.
            Cmm.CommandText = "NORVALOR_INSERTAR_NCREDITOLINE_CONSOLIDADO"

            ' Runs one line-procedure call per row of table 1, in row order, inside the same
            ' transaction as the header. For example, a note with three lines gives one header
            ' insert, three line inserts and then three stock-update calls after the commit. An
            ' empty table 1 skips this loop, and the header is committed alone. A failure on any
            ' row discards the earlier rows together with the header.
            For ci As Integer = 0 To NotaCredito.Tables(1).Rows.Count - 1


                ' Line values are read by column name from row ci of table 1, so every named
                ' column must exist in that table, as for the header. NumNota is taken from the
                ' line row itself and is not compared with the header's NumNota.
                Cmm.Parameters("@NumNota").Value = NotaCredito.Tables(1).Rows(ci).Item("NumNota")
                Cmm.Parameters("@NumLineas").Value = NotaCredito.Tables(1).Rows(ci).Item("NumLineas")
                Cmm.Parameters("@CodArticulo").Value = NotaCredito.Tables(1).Rows(ci).Item("CodArticulo")
                Cmm.Parameters("@Descripcion").Value = NotaCredito.Tables(1).Rows(ci).Item("Descripcion")
                Cmm.Parameters("@Cantidad").Value = NotaCredito.Tables(1).Rows(ci).Item("Cantidad")
                Cmm.Parameters("@Precio").Value = NotaCredito.Tables(1).Rows(ci).Item("Precio")
                Cmm.Parameters("@PorcDescuento").Value = NotaCredito.Tables(1).Rows(ci).Item("PorcDescuento")
                Cmm.Parameters("@MontoDescuento").Value = NotaCredito.Tables(1).Rows(ci).Item("MontoDescuento")
                Cmm.Parameters("@TotalLinea").Value = NotaCredito.Tables(1).Rows(ci).Item("TotalLinea")
                Cmm.Parameters("@Exento").Value = NotaCredito.Tables(1).Rows(ci).Item("Exento")
                Cmm.Parameters("@CodigoAlmacen").Value = NotaCredito.Tables(1).Rows(ci).Item("CodigoAlmacen")
                Cmm.Parameters("@CodBarra").Value = NotaCredito.Tables(1).Rows(ci).Item("CodBarra")
                Cmm.Parameters("@MontoImpuesto").Value = NotaCredito.Tables(1).Rows(ci).Item("MontoImpuesto")
                Cmm.Parameters("@CodImpuesto").Value = NotaCredito.Tables(1).Rows(ci).Item("CodImpuesto")
                Cmm.Parameters("@CodCaja").Value = NotaCredito.Tables(1).Rows(ci).Item("CodCaja")
                ' For every line, @Orden takes the header row's CodApertura instead of a column of
                ' the line row, so all lines of one note receive the same value.
                Cmm.Parameters("@Orden").Value = NotaCredito.Tables(0).Rows(0).Item("CodApertura")
                Cmm.Parameters("@PorcImpuesto").Value = NotaCredito.Tables(1).Rows(ci).Item("PorcImpuesto")
                Cmm.Parameters("@FechaNota").Value = NotaCredito.Tables(1).Rows(ci).Item("FechaNota")
                Cmm.Parameters("@PorcComisionVend").Value = NotaCredito.Tables(1).Rows(ci).Item("PorcComisionVend")
                Cmm.Parameters("@ComisionVendedor").Value = NotaCredito.Tables(1).Rows(ci).Item("ComisionVendedor")
                Cmm.Parameters("@PorcComisionEncarg").Value = NotaCredito.Tables(1).Rows(ci).Item("PorcComisionEncarg")
                Cmm.Parameters("@ComisionEncarg").Value = NotaCredito.Tables(1).Rows(ci).Item("ComisionEncarg")
                ' The branch values are the method arguments again and are identical for every
                ' line.
                Cmm.Parameters("@IDSucursal").Value = IDSucursal
                Cmm.Parameters("@Sucursal").Value = Sucursal
                Cmm.Parameters("@TasaUSD").Value = NotaCredito.Tables(1).Rows(ci).Item("TasaUSD")
                Cmm.Parameters("@TasaEUR").Value = NotaCredito.Tables(1).Rows(ci).Item("TasaEUR")
                Cmm.Parameters("@TasaCOP").Value = NotaCredito.Tables(1).Rows(ci).Item("TasaCOP")
                Cmm.Parameters("@TasaUSDFact").Value = NotaCredito.Tables(1).Rows(ci).Item("TasaUSDFact")
                Cmm.Parameters("@TasaEURFact").Value = NotaCredito.Tables(1).Rows(ci).Item("TasaEURFact")
                Cmm.Parameters("@TasaCOPFact").Value = NotaCredito.Tables(1).Rows(ci).Item("TasaCOPFact")
                Cmm.Parameters("@CodCajaFactAfectada").Value = NotaCredito.Tables(1).Rows(ci).Item("CodCajaFactAfectada")
                Cmm.Parameters("@CodAperturaFactAfectada").Value = NotaCredito.Tables(1).Rows(ci).Item("CodAperturaFactAfectada")
                Cmm.Parameters("@PrecioUSD").Value = NotaCredito.Tables(1).Rows(ci).Item("PrecioUSD")
                Cmm.Parameters("@TipoNotaCredito").Value = NotaCredito.Tables(1).Rows(ci).Item("TipoNotaCredito")
                Cmm.Parameters("@CodVendedorPOS").Value = NotaCredito.Tables(1).Rows(ci).Item("CodVendedorPOS")
                Cmm.Parameters("@Serial").Value = NotaCredito.Tables(1).Rows(ci).Item("Serial")
                Cmm.Parameters("@Imei").Value = NotaCredito.Tables(1).Rows(ci).Item("Imei")
                Cmm.Parameters("@ArtSerializado").Value = NotaCredito.Tables(1).Rows(ci).Item("ArtSerializado")
                Cmm.Parameters("@ArtIMEI").Value = NotaCredito.Tables(1).Rows(ci).Item("ArtIMEI")
                Cmm.Parameters("@CodCombo").Value = NotaCredito.Tables(1).Rows(ci).Item("CodCombo")
                Cmm.Parameters("@TienePromocion").Value = NotaCredito.Tables(1).Rows(ci).Item("TienePromocion")
                Cmm.Parameters("@CodPromocion").Value = NotaCredito.Tables(1).Rows(ci).Item("CodPromocion")
                Cmm.Parameters("@ModPromocion").Value = NotaCredito.Tables(1).Rows(ci).Item("ModPromocion")
                Cmm.Parameters("@PorcDescPro").Value = NotaCredito.Tables(1).Rows(ci).Item("PorcDescPro")
                Cmm.Parameters("@CantidadLlevar").Value = NotaCredito.Tables(1).Rows(ci).Item("CantidadLlevar")
                Cmm.Parameters("@CantidadPagar").Value = NotaCredito.Tables(1).Rows(ci).Item("CantidadPagar")
                Cmm.Parameters("@CantidadMaximaExistencia").Value = NotaCredito.Tables(1).Rows(ci).Item("CantidadMaximaExistencia")
                Cmm.Parameters("@CostoBs").Value = NotaCredito.Tables(1).Rows(ci).Item("CostoBs")
                Cmm.Parameters("@CostoUsd").Value = NotaCredito.Tables(1).Rows(ci).Item("CostoUsd")
                Cmm.Parameters("@NumLineaFacturaAfectada").Value = NotaCredito.Tables(1).Rows(ci).Item("NumLineaFacturaAfectada")
                Cmm.Parameters("@ArtMedible").Value = NotaCredito.Tables(1).Rows(ci).Item("ArtMedible")
                Cmm.Parameters("@ArtUMVenta").Value = NotaCredito.Tables(1).Rows(ci).Item("ArtUMVenta")
                Cmm.Parameters("@ArtFactorUM").Value = NotaCredito.Tables(1).Rows(ci).Item("ArtFactorUM")
                Cmm.Parameters("@NumNCFiscal").Value = NotaCredito.Tables(1).Rows(ci).Item("NumNCFiscal")
                Cmm.Parameters("@CodigoListaPrecio").Value = NotaCredito.Tables(1).Rows(ci).Item("CodigoListaPrecio")
                Cmm.Parameters("@NoFiscal").Value = NotaCredito.Tables(1).Rows(ci).Item("NoFiscal")
                Cmm.Parameters("@AplicoDescuentoEspecial").Value = NotaCredito.Tables(1).Rows(ci).Item("AplicoDescuentoEspecial")
                Cmm.Parameters("@PrecioUnt").Value = NotaCredito.Tables(1).Rows(ci).Item("PrecioUnt")
                Cmm.Parameters("@PrecioUntUSD").Value = NotaCredito.Tables(1).Rows(ci).Item("PrecioUntUSD")
                Cmm.Parameters("@CodListaArtAlt").Value = NotaCredito.Tables(1).Rows(ci).Item("CodListaArtAlt")
                Cmm.Parameters("@TotalCantidadXUndMed").Value = NotaCredito.Tables(1).Rows(ci).Item("TotalCantidadXUndMed")
                Cmm.Parameters("@Precio_UM").Value = NotaCredito.Tables(1).Rows(ci).Item("Precio_UM")
                Cmm.Parameters("@PrecioUsd_UM").Value = NotaCredito.Tables(1).Rows(ci).Item("PrecioUsd_UM")
                Cmm.Parameters("@PrecioUnt_UM").Value = NotaCredito.Tables(1).Rows(ci).Item("PrecioUnt_UM")
                Cmm.Parameters("@PrecioUntUSD_UM").Value = NotaCredito.Tables(1).Rows(ci).Item("PrecioUntUSD_UM")

                ' Every parameter has been reassigned for row ci before this call, so no value
                ' from the previous row carries over.
                Cmm.ExecuteNonQuery()
            Next ci
            ' The commit makes the header and lines durable together. From here on the note stays
            ' stored even if the stock updates below fail.
            Cmm.Transaction.Commit()

            ' The inner Try with an empty Catch keeps stock-update failures from reaching the
            ' outer Catch, so the call still returns SUCCESSFULL once the commit has happened.
            ' Because the For loop sits inside this Try, an exception on one line also skips the
            ' updates for all later lines.
            Try
                Dim Msg As String

                For ci As Integer = 0 To NotaCredito.Tables(1).Rows.Count - 1

                    ' UpdateExistenciaConsolidado receives the line's CodArticulo, CodigoAlmacen
                    ' and Cantidad plus IDSucursal. Its returned string goes into Msg, is
                    ' overwritten on the next iteration and never affects the reply. These calls
                    ' run after the commit and are given neither this connection nor its
                    ' transaction.
                    Msg = UpdateExistenciaConsolidado(NotaCredito.Tables(1).Rows(ci).Item("CodArticulo"), NotaCredito.Tables(1).Rows(ci).Item("CodigoAlmacen"), NotaCredito.Tables(1).Rows(ci).Item("Cantidad"), IDSucursal)
                Next ci

            Catch ex As Exception
            End Try

            ' The connection is released here only on the success path; on failure, the Catch
            ' disposes it.
            Cmm.Connection.Close()
            Cmm.Connection.Dispose()

            ' This same string is returned for a newly stored note and for the early exit taken
            ' when the existence check returns True.
            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Disposing closes the connection if it is open. Closing a SqlConnection rolls back a
            ' local transaction that was begun but not committed. A failure during the header or
            ' line inserts therefore leaves neither the header nor any line stored.
            Cnx.Dispose()
            ' Err.Description holds the message of the exception just caught, so the caller
            ' receives a plain Exception carrying only that text. The original exception type and
            ' stack trace are not passed on. In an ASMX web method, the thrown exception is
            ' returned to the client as a SOAP fault.
            Throw New System.Exception(Err.Description)
        End Try

    End Function

End Class
