Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient
Imports WSPOS.Funciones
Imports System.Math
Imports Newtonsoft.Json.JsonConvert
Imports System.Web.Script
Imports System.Web.Script.Serialization


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Posts one credit note, sent as three DataSets (invoice, customer, credit note with its lines
    ''' in a second table), into the Profit database, with every write made through a single
    ''' connection, command and SQL transaction. The stored procedures run in this order: the
    ''' credit-note header, then one line insert and one stock update (through
    ''' ProfitActualizarExistencia) per line row, then an N/CR and an N/DB document through
    ''' ProfitIntegrarDocumCC2K8, then a cobro header, two cobro lines that pair those two
    ''' documents, and one cash cobro tipo row. The same SqlCommand is reused for every step, so its
    ''' parameters are cleared between procedures, and the helpers receive that command and
    ''' connection so they share the transaction. The method returns "SUCCESSFULL" after a commit,
    ''' or the exception message after a rollback, and never throws to the caller.
    ''' </summary>
    <WebMethod(Description:="Integra los clientes de NORVALOR a Profit 2K8")> _
    Public Function ProfitIntegrarNotaCredito2K8(ByVal DatosFactura As DataSet, ByVal DatosCliente As DataSet, ByVal DatosNotaCredito As DataSet) As String
        ' The connection and command are created before the Try block so that the Catch block and
        ' the success path can both close the same objects.
        Dim cnnProfit As New SqlConnection
        Dim cmdProfit As New SqlCommand
        ' This stays Nothing until BeginTransaction succeeds. The Catch block tests for that
        ' before it rolls back, so a failure while opening the connection skips the rollback.
        Dim trnProfit As SqlTransaction
        ' This number is used for the header's fact_num and nc_num, for every line's fact_num, and
        ' as the last argument of the N/CR document, which ties all of those rows together.
        Dim CorrelativoNotaCreditoProfit As Integer
        ' This receives the status string returned by each stock update, and each line overwrites
        ' the previous value.
        Dim estado As String

        ' Every failure inside this block leads to the same single exit: the transaction is rolled
        ' back and the exception message is returned. An empty Tables(0) in any of the three
        ' DataSets throws on Rows(0) and ends up there too.
        Try
            ' The connection string comes from KLKPOS_ConnectionString_PROFIT and is not taken
            ' from the caller.
            cnnProfit.ConnectionString = KLKPOS_ConnectionString_PROFIT
            cmdProfit.Connection = cnnProfit
            ' The connection is opened through the command's Connection property, which is the
            ' same object as cnnProfit.
            cmdProfit.Connection.Open()
            ' From here on, every ExecuteNonQuery must have cmdProfit.Transaction set. That is why
            ' the helpers are handed cmdProfit itself and not a new command.
            trnProfit = cnnProfit.BeginTransaction
            ' The command is bound to the transaction once. Later steps only change CommandText
            ' and Parameters, so the binding carries over to every procedure below.
            cmdProfit.Transaction = trnProfit
            'Notas de credito 
            CorrelativoNotaCreditoProfit = ObtenerCorrelativoProfitNotaCredito() + 1
            ' The header parameters are added straight onto the fresh command. They stay attached
            ' until the Parameters.Clear at the top of the first line loop.
            cmdProfit.Parameters.Add("@fact_num", SqlDbType.Int).Value = CorrelativoNotaCreditoProfit
            ' Literal values such as this flag, the empty text fields and the zero amounts below
            ' are sent the same way for every credit note, whatever the input.
            cmdProfit.Parameters.Add("@contrib", SqlDbType.Bit).Value = True
            cmdProfit.Parameters.Add("@nombre", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@rif", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@nit", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@num_control", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@status", SqlDbType.Char).Value = "0"
            cmdProfit.Parameters.Add("@comentario", SqlDbType.Text).Value = ""
            cmdProfit.Parameters.Add("@descrip", SqlDbType.VarChar).Value = ""
            ' The opening balance is set to the credit note's Total, the same value sent below as
            ' tot_neto.
            cmdProfit.Parameters.Add("@saldo ", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("Total")
            ' The issue date, due date and feccom all come from FechaNota, so the document is due
            ' on the day it is issued.
            cmdProfit.Parameters.Add("@fec_emis ", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@fec_venc ", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            ' The customer code has its dashes removed before use; for example "J-1234-5" becomes
            ' "J12345". The same transformation is repeated for the DocumCC calls and the cobro
            ' header, so the customer key matches across all of them.
            cmdProfit.Parameters.Add("@co_cli", SqlDbType.Char).Value = DatosCliente.Tables(0).Rows(0).Item("CodCliente").ToString.Replace("-", "")
            ' A vendor code of "" or "-1" is replaced by "NA"; any other value, such as "V05", is
            ' passed through unchanged. This same expression is rebuilt for the DocumCC calls and
            ' for each cobro row.
            cmdProfit.Parameters.Add("@co_ven", SqlDbType.Char).Value = IIf(DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "" Or DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "-1", "NA", DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP"))
            cmdProfit.Parameters.Add("@co_tran", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@dir_ent", SqlDbType.Text).Value = ""
            ' Payment terms are taken from the original invoice, not from the credit note: a true
            ' FacturaACredito gives "CRED" and a false one gives "CONT".
            cmdProfit.Parameters.Add("@forma_pag", SqlDbType.Char).Value = IIf(DatosFactura.Tables(0).Rows(0).Item("FacturaACredito"), "CRED", "CONT")
            ' The gross amount is SubTotal, the net amount is Total, and the discount is
            ' MontoDescuento, all read from the first row of the credit-note header table.
            cmdProfit.Parameters.Add("@tot_bruto ", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("SubTotal")
            cmdProfit.Parameters.Add("@tot_neto ", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("Total")
            cmdProfit.Parameters.Add("@glob_desc ", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("MontoDescuento")
            cmdProfit.Parameters.Add("@tot_reca ", SqlDbType.Decimal).Value = 0
            ' The discount percentage is sent as a Char parameter, so whatever PorcDescuento holds
            ' is converted to text for the procedure.
            cmdProfit.Parameters.Add("@porc_gdesc", SqlDbType.Char).Value = DatosNotaCredito.Tables(0).Rows(0).Item("PorcDescuento")
            cmdProfit.Parameters.Add("@porc_reca", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@total_uc ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@total_cp ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@tot_flete ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@monto_dev ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@totklu ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@anulada", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@impresa", SqlDbType.Bit).Value = True
            ' The tax amount comes from MontoImpuesto. The tax rate sent below in tasag is the
            ' fixed literal 16, whatever amount arrives here.
            cmdProfit.Parameters.Add("@iva ", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("MontoImpuesto")
            cmdProfit.Parameters.Add("@iva_dev ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@feccom ", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@numcom", SqlDbType.Int).Value = 0
            ' The exchange rate is fixed at 1 and the currency at "BS", as the trailing notes say,
            ' so foreign-currency credit notes are not handled by this path.
            cmdProfit.Parameters.Add("@tasa ", SqlDbType.Decimal).Value = 1 '------------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda extranjera
            cmdProfit.Parameters.Add("@moneda", SqlDbType.Char).Value = "BS" '--------------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda
            cmdProfit.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""
            ' nc_num repeats the correlative used as fact_num, so the header references its own
            ' number.
            cmdProfit.Parameters.Add("@nc_num", SqlDbType.Int).Value = CorrelativoNotaCreditoProfit
            cmdProfit.Parameters.Add("@seriales", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@tasag ", SqlDbType.Decimal).Value = 16
            cmdProfit.Parameters.Add("@tasag10 ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@tasag20 ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@campo1", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo2", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo3", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo4", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo5", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo6", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo7", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo8", SqlDbType.VarChar).Value = ""
            ' The insert user is always "001", and the three audit timestamps below use the web
            ' server's clock at the moment of the call.
            cmdProfit.Parameters.Add("@co_us_in", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@fe_us_in ", SqlDbType.DateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@co_us_mo", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@fe_us_mo ", SqlDbType.DateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@co_us_el", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@fe_us_el ", SqlDbType.DateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@revisado", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@trasnfe", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@numcon", SqlDbType.Char).Value = ""
            ' The branch code "001" is fixed. The cobro header further down sends the same value.
            cmdProfit.Parameters.Add("@co_sucu", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@mon_ilc ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@otros1 ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@otros2 ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@otros3 ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@num_cob", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@mov_caj", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@mov_ban", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@saldoNCR ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@num_turno", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@aux01 ", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@aux02", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@salestax", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@origen", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@origen_d", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@sta_prod", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@telefono", SqlDbType.VarChar).Value = ""

            ' The CommandType set on the next line is never reset. Every later ExecuteNonQuery in
            ' this method, including the cobro tipo insert, relies on it still being
            ' StoredProcedure.
            cmdProfit.CommandText = "NORVALOR_INTEGRAR_NOTA_CREDITO"
            cmdProfit.CommandType = CommandType.StoredProcedure
            cmdProfit.ExecuteNonQuery()

            'RENGLONES DE NOTAS DE CREDITO 
            For j As Integer = 0 To DatosNotaCredito.Tables(1).Rows.Count - 1
                ' Each pass reuses the command. The clear on the next line drops the header
                ' parameters on the first pass and the previous line's parameters on later passes.
                ' If Tables(1) has no rows, the loop is skipped entirely and the method goes on to
                ' the DocumCC documents with no lines or stock changes.
                cmdProfit.CommandText = "NORVALOR_INTEGRAR_NOTA_CREDITO_RENG"
                cmdProfit.Parameters.Clear()
                ' Every line row carries the header's correlative, which links it to the header
                ' inserted above.
                cmdProfit.Parameters.Add("@fact_num", SqlDbType.Int).Value = CorrelativoNotaCreditoProfit
                ' The line number comes from NumLineas, and reng_doc (NumLineasFactura), tipo_doc
                ' "F" and num_doc (the invoice's NumDocERP) point each returned line back to its
                ' line on the original invoice.
                cmdProfit.Parameters.Add("@reng_num", SqlDbType.Int).Value = DatosNotaCredito.Tables(1).Rows(j).Item("NumLineas")
                cmdProfit.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""
                cmdProfit.Parameters.Add("@tipo_doc", SqlDbType.Char).Value = "F"
                cmdProfit.Parameters.Add("@reng_doc", SqlDbType.Int).Value = DatosNotaCredito.Tables(1).Rows(j).Item("NumLineasFactura")
                cmdProfit.Parameters.Add("@num_doc", SqlDbType.Int).Value = DatosFactura.Tables(0).Rows(0).Item("NumDocERP")
                cmdProfit.Parameters.Add("@co_art", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CodArticulo")
                cmdProfit.Parameters.Add("@co_alma", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CodigoAlmacen")
                ' Both total_art and pendiente are set to the returned Cantidad, so the whole
                ' quantity of the line is left pending.
                cmdProfit.Parameters.Add("@total_art", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("Cantidad")
                cmdProfit.Parameters.Add("@stotal_art", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@pendiente", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("Cantidad")
                cmdProfit.Parameters.Add("@uni_venta", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("ArtUMVenta")
                ' The unit price, line discount, tax code and line net are copied from the line
                ' row as they are. Nothing in this method recomputes them.
                cmdProfit.Parameters.Add("@prec_vta", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("Precio")
                cmdProfit.Parameters.Add("@porc_desc", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("PorcDescuento")
                cmdProfit.Parameters.Add("@tipo_imp", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CodImpuesto")
                cmdProfit.Parameters.Add("@reng_neto", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("TotalLinea")
                cmdProfit.Parameters.Add("@cos_pro_un", SqlDbType.Decimal).Value = 0
                ' The last cost in local currency comes from CostoBs, and the cost in the other
                ' currency comes from CostoUsd.
                cmdProfit.Parameters.Add("@ult_cos_un", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CostoBs")
                cmdProfit.Parameters.Add("@ult_cos_om", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CostoUsd")
                cmdProfit.Parameters.Add("@cos_pro_om", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@total_dev", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@monto_dev", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@prec_vta2", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@anulado", SqlDbType.Bit).Value = False
                ' The article description is sent from the line row as it is.
                cmdProfit.Parameters.Add("@des_art", SqlDbType.Text).Value = DatosNotaCredito.Tables(1).Rows(j).Item("Descripcion")
                cmdProfit.Parameters.Add("@seleccion", SqlDbType.Bit).Value = False
                cmdProfit.Parameters.Add("@cant_imp", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@comentario", SqlDbType.Text).Value = ""
                ' The units per sale unit are derived as TotalCantidadXUndMed divided by Cantidad.
                ' For example, a line with Cantidad 2 and TotalCantidadXUndMed 24 sends 12.
                cmdProfit.Parameters.Add("@total_uni", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(1).Rows(j).Item("TotalCantidadXUndMed") / DatosNotaCredito.Tables(1).Rows(j).Item("Cantidad")
                cmdProfit.Parameters.Add("@mon_ilc", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@otros", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@nro_lote", SqlDbType.Char).Value = ""
                cmdProfit.Parameters.Add("@fec_lote", SqlDbType.SmallDateTime).Value = Date.Now
                cmdProfit.Parameters.Add("@pendiente2", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@tipo_doc2", SqlDbType.Char).Value = ""
                cmdProfit.Parameters.Add("@reng_doc2", SqlDbType.Int).Value = 0
                cmdProfit.Parameters.Add("@num_doc2", SqlDbType.Int).Value = 0
                ' The price list comes from CodigoListaPrecio. co_alma2 repeats the line's
                ' CodigoAlmacen, so both warehouse fields name the same warehouse.
                cmdProfit.Parameters.Add("@tipo_prec", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CodigoListaPrecio")
                cmdProfit.Parameters.Add("@co_alma2", SqlDbType.Char).Value = DatosNotaCredito.Tables(1).Rows(j).Item("CodigoAlmacen")
                cmdProfit.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@aux02", SqlDbType.VarChar).Value = ""
                cmdProfit.Parameters.Add("@cant_prod", SqlDbType.Decimal).Value = 0
                cmdProfit.Parameters.Add("@imp_prod", SqlDbType.Decimal).Value = 0
                ' After this line is inserted, ProfitActualizarExistencia is called with the same
                ' connection and command. It receives the article, the warehouse and
                ' TotalCantidadXUndMed (the quantity in base units, not Cantidad). Its changes
                ' therefore belong to this transaction.
                cmdProfit.ExecuteNonQuery()
                'Actualizamos los datos de las existencias por cada renglon 
                estado = ProfitActualizarExistencia(cnnProfit, cmdProfit, DatosNotaCredito.Tables(1).Rows(j).Item("CodArticulo"), DatosNotaCredito.Tables(1).Rows(j).Item("CodigoAlmacen"), DatosNotaCredito.Tables(1).Rows(j).Item("TotalCantidadXUndMed"))
            Next
            'Integramos el documento DocumCC para una nota de credito
            Dim CorrelativoDocumCCNotaCredito As Integer
            ' Two account documents are created: an N/CR for the credit note and an N/DB. The
            ' cobro lines below reference both numbers.
            Dim CorrelativoDocumCCNotaDebito As Integer

            ' Each document number is the value returned by its helper plus one. These helpers
            ' receive neither the connection nor the transaction.
            CorrelativoDocumCCNotaCredito = ObtenerCorrelativoProfitNotaCreditoDocumCC() + 1
            CorrelativoDocumCCNotaDebito = ObtenerCorrelativoProfitNotaDebito() + 1

            ' The N/CR document gets the customer, a Boolean that is true only when the customer's
            ' Agente equals "Si", the invoice date (FechaFactura), the vendor code, the amounts,
            ' Error, NumTicketFiscal and NCorteZ, plus "DEVO" and the credit-note correlative. The
            ' N/DB call that follows passes the same values, except that it sends "" and 0 in
            ' those last two places.
            ProfitIntegrarDocumCC2K8(cnnProfit, cmdProfit, "N/CR", CorrelativoDocumCCNotaCredito, DatosCliente.Tables(0).Rows(0).Item("CodCliente").ToString.Replace("-", ""), DatosCliente.Tables(0).Rows(0).Item("Agente") = "Si", DatosNotaCredito.Tables(0).Rows(0).Item("FechaFactura"), IIf(DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "" Or DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "-1", "NA", DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP")), DatosNotaCredito.Tables(0).Rows(0).Item("SubTotal"), DatosNotaCredito.Tables(0).Rows(0).Item("MontoImpuesto"), DatosNotaCredito.Tables(0).Rows(0).Item("PorcDescuento"), DatosNotaCredito.Tables(0).Rows(0).Item("MontoDescuento"), DatosNotaCredito.Tables(0).Rows(0).Item("Total"), DatosNotaCredito.Tables(0).Rows(0).Item("Error"), DatosNotaCredito.Tables(0).Rows(0).Item("NumTicketFiscal"), DatosNotaCredito.Tables(0).Rows(0).Item("NCorteZ"), "DEVO", CorrelativoNotaCreditoProfit)
            'Integramos el documento DocumCC para una nota de Debito
            ProfitIntegrarDocumCC2K8(cnnProfit, cmdProfit, "N/DB", CorrelativoDocumCCNotaDebito, DatosCliente.Tables(0).Rows(0).Item("CodCliente").ToString.Replace("-", ""), DatosCliente.Tables(0).Rows(0).Item("Agente") = "Si", DatosNotaCredito.Tables(0).Rows(0).Item("FechaFactura"), IIf(DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "" Or DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "-1", "NA", DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP")), DatosNotaCredito.Tables(0).Rows(0).Item("SubTotal"), DatosNotaCredito.Tables(0).Rows(0).Item("MontoImpuesto"), DatosNotaCredito.Tables(0).Rows(0).Item("PorcDescuento"), DatosNotaCredito.Tables(0).Rows(0).Item("MontoDescuento"), DatosNotaCredito.Tables(0).Rows(0).Item("Total"), DatosNotaCredito.Tables(0).Rows(0).Item("Error"), DatosNotaCredito.Tables(0).Rows(0).Item("NumTicketFiscal"), DatosNotaCredito.Tables(0).Rows(0).Item("NCorteZ"), "", 0)

            ' The DocumCC calls use cmdProfit, so its parameter list is cleared here before the
            ' cobro parameters are added.
            cmdProfit.Parameters.Clear()

            ' INTEGRAMOS EL COBRO !!!!!! 
            Dim CorrelativoCobro As Integer
            ' The cobro number is also the value returned by its helper plus one. It keys the
            ' header, both cobro lines and the cobro tipo row.
            CorrelativoCobro = ObtenerCorrelativoProfitCobro() + 1
            cmdProfit.Parameters.Add("@cob_num", SqlDbType.Int).Value = CorrelativoCobro
            cmdProfit.Parameters.Add("@recibo", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@co_cli", SqlDbType.Char).Value = DatosCliente.Tables(0).Rows(0).Item("CodCliente").ToString.Replace("-", "")
            cmdProfit.Parameters.Add("@co_ven", SqlDbType.Char).Value = IIf(DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "" Or DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "-1", "NA", DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP"))
            ' The cobro date and feccom come from FechaNota, while the audit timestamps below use
            ' the server's current time.
            cmdProfit.Parameters.Add("@fec_cob", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@anulado", SqlDbType.Bit).Value = False
            ' The header amount, discount-for-prompt-payment value and credit-note amount are all
            ' sent as 0. The amounts are carried only on the cobro lines.
            cmdProfit.Parameters.Add("@monto", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@dppago", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@mont_ncr", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@ncr", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@tcomi_porc", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@tcomi_line", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@tcomi_art", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@tcomi_conc", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@feccom", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@tasa", SqlDbType.Decimal).Value = 1 '------------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda extranjera
            cmdProfit.Parameters.Add("@moneda", SqlDbType.Char).Value = "BS" '--------------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda
            cmdProfit.Parameters.Add("@numcom", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""
            cmdProfit.Parameters.Add("@campo1", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo2", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo3", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo4", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo5", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo6", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo7", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@campo8", SqlDbType.VarChar).Value = ""
            ' Unlike the credit-note header, the cobro header fills the insert, modify and delete
            ' user codes all with "001".
            cmdProfit.Parameters.Add("@co_us_in", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@fe_us_in", SqlDbType.DateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@co_us_mo", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@fe_us_mo", SqlDbType.DateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@co_us_el", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@fe_us_el", SqlDbType.DateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@recargo", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@adel_num", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@revisado", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@trasnfe", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@co_sucu", SqlDbType.Char).Value = "001"
            cmdProfit.Parameters.Add("@descrip", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@num_dev", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@devdinero", SqlDbType.Bit).Value = 0
            cmdProfit.Parameters.Add("@num_turno", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@aux02", SqlDbType.VarChar).Value = ""
            cmdProfit.Parameters.Add("@origen", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@origen_d", SqlDbType.VarChar).Value = ""
            ' CommandType is set again here, but it already held StoredProcedure from the header
            ' step.
            cmdProfit.CommandText = "NORVALOR_INTEGRAR_COBRO"
            cmdProfit.CommandType = CommandType.StoredProcedure
            cmdProfit.ExecuteNonQuery()

            ' The cobro header parameters are cleared so that the first cobro line starts from an
            ' empty list.
            cmdProfit.Parameters.Clear()
            'COBRO RENGLON 
            cmdProfit.CommandText = "NORVALOR_INTEGRAR_COBRO_RENG"
            cmdProfit.Parameters.Add("@cob_num", SqlDbType.Int).Value = CorrelativoCobro
            cmdProfit.Parameters.Add("@reng_num", SqlDbType.Int).Value = 1
            cmdProfit.Parameters.Add("@tp_doc_cob", SqlDbType.Char).Value = "N/CR"
            cmdProfit.Parameters.Add("@doc_num", SqlDbType.Int).Value = CorrelativoDocumCCNotaCredito
            ' Both neto and mont_cob carry the credit note's Total, and imp_pago carries its
            ' MontoImpuesto. The N/DB line below repeats those same amounts.
            cmdProfit.Parameters.Add("@neto", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("Total")
            cmdProfit.Parameters.Add("@neto_tmp", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@dppago", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@dppago_tmp", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@reng_ncr", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@co_ven", SqlDbType.Char).Value = IIf(DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "" Or DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "-1", "NA", DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP"))
            cmdProfit.Parameters.Add("@comis1", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis2", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis3", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis4", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@sign_aju_c", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@porc_aju_c", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@por_cob", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comi_cob", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@mont_cob", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("Total")
            cmdProfit.Parameters.Add("@sino_pago", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@sino_reten", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@monto_dppago", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@monto_reten", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@imp_pago", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("MontoImpuesto")
            cmdProfit.Parameters.Add("@monto_obj", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@isv", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@nro_fact", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@moneda", SqlDbType.Char).Value = "BS" '---------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda
            cmdProfit.Parameters.Add("@tasa", SqlDbType.Decimal).Value = 1 '------------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda
            cmdProfit.Parameters.Add("@numcon", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@sustraen", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@co_islr", SqlDbType.Char).Value = ""
            ' The emission and due dates of the cobro line both come from FechaNota, while fec_com
            ' uses the server's current time.
            cmdProfit.Parameters.Add("@fec_emis", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@fec_venc", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@comis5", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis6", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@fact_iva", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@ret_iva", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@porc_retn", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@porc_desc", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@aux02", SqlDbType.VarChar).Value = 0
            cmdProfit.Parameters.Add("@prov_ter", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@reng_ter", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@fec_com", SqlDbType.SmallDateTime).Value = Date.Now
            cmdProfit.ExecuteNonQuery()

            cmdProfit.Parameters.Clear()
            cmdProfit.CommandText = "NORVALOR_INTEGRAR_COBRO_RENG"
            cmdProfit.Parameters.Add("@cob_num", SqlDbType.Int).Value = CorrelativoCobro
            cmdProfit.Parameters.Add("@reng_num", SqlDbType.Int).Value = 2
            cmdProfit.Parameters.Add("@tp_doc_cob", SqlDbType.Char).Value = "N/DB"
            cmdProfit.Parameters.Add("@doc_num", SqlDbType.Int).Value = CorrelativoDocumCCNotaDebito
            cmdProfit.Parameters.Add("@neto", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("Total")
            cmdProfit.Parameters.Add("@neto_tmp", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@dppago", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@dppago_tmp", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@reng_ncr", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@co_ven", SqlDbType.Char).Value = IIf(DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "" Or DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP") = "-1", "NA", DatosNotaCredito.Tables(0).Rows(0).Item("CodigoVendedorSAP"))
            cmdProfit.Parameters.Add("@comis1", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis2", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis3", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis4", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@sign_aju_c", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@porc_aju_c", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@por_cob", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comi_cob", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@mont_cob", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("Total")
            cmdProfit.Parameters.Add("@sino_pago", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@sino_reten", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@monto_dppago", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@monto_reten", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@imp_pago", SqlDbType.Decimal).Value = DatosNotaCredito.Tables(0).Rows(0).Item("MontoImpuesto")
            cmdProfit.Parameters.Add("@monto_obj", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@isv", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@nro_fact", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@moneda", SqlDbType.Char).Value = "BS" '---------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda
            cmdProfit.Parameters.Add("@tasa", SqlDbType.Decimal).Value = 1 '------------------------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda
            cmdProfit.Parameters.Add("@numcon", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@sustraen", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@co_islr", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@fec_emis", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@fec_venc", SqlDbType.SmallDateTime).Value = DatosNotaCredito.Tables(0).Rows(0).Item("FechaNota")
            cmdProfit.Parameters.Add("@comis5", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@comis6", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@fact_iva", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@ret_iva", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@porc_retn", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@porc_desc", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@aux02", SqlDbType.VarChar).Value = 0
            cmdProfit.Parameters.Add("@prov_ter", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@reng_ter", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@fec_com", SqlDbType.SmallDateTime).Value = Date.Now
            cmdProfit.ExecuteNonQuery()

            'COBRO TIPO 
            cmdProfit.Parameters.Clear()
            cmdProfit.Parameters.Add("@cob_num", SqlDbType.Int).Value = CorrelativoCobro
            ' This is the single payment-type row for the cobro, and it is numbered 1.
            cmdProfit.Parameters.Add("@reng_num", SqlDbType.Int).Value = 1
            ' The payment type is fixed as "EFEC", drawn from the "CHICA" cash box described as
            ' "CAJA CHICA", with mont_doc sent as 0.
            cmdProfit.Parameters.Add("@tip_cob", SqlDbType.Char).Value = "EFEC"
            cmdProfit.Parameters.Add("@movi", SqlDbType.Int).Value = 0
            cmdProfit.Parameters.Add("@num_doc", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@mont_doc", SqlDbType.Decimal).Value = 0
            cmdProfit.Parameters.Add("@mont_tmp", SqlDbType.Decimal).Value = 0
            ' As in the other steps, the currency is fixed at "BS".
            cmdProfit.Parameters.Add("@moneda", SqlDbType.Char).Value = "BS" '-------------------------------------------------------------------------------------------------------------------------------Cambiar segun la moneda extranjera
            cmdProfit.Parameters.Add("@banco", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@cod_caja", SqlDbType.Char).Value = "CHICA"
            cmdProfit.Parameters.Add("@des_caja", SqlDbType.Char).Value = "CAJA CHICA"
            ' The cheque date is filled with the current server time, even though the bank and
            ' number fields are left empty.
            cmdProfit.Parameters.Add("@fec_cheq", SqlDbType.SmallDateTime).Value = Date.Now
            cmdProfit.Parameters.Add("@nombre_ban", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@numero", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@devuelto", SqlDbType.Bit).Value = False
            cmdProfit.Parameters.Add("@operador", SqlDbType.Char).Value = ""
            cmdProfit.Parameters.Add("@clave", SqlDbType.Char).Value = ""
            ' No CommandType is set for this step. It runs as a stored procedure only because the
            ' value set after the header insert is still in place.
            cmdProfit.CommandText = "NORVALOR_INTEGRAR_COBRO_TIPO"
            ' This is the last write before the commit. A failure here still undoes every row
            ' inserted earlier, including the stock updates.
            cmdProfit.ExecuteNonQuery()
            'Finalizamos la transacion 
            trnProfit.Commit()

        Catch ex As Exception
            ' A rollback is attempted only when BeginTransaction has already run. If Open or
            ' BeginTransaction itself threw, trnProfit is still Nothing.
            If Not (IsNothing(trnProfit)) Then
                trnProfit.Rollback()
            End If
            ' The connection is closed and disposed here only if it actually opened, because the
            ' Return below skips the cleanup lines after End Try.
            If cnnProfit.State = ConnectionState.Open Then
                cmdProfit.Connection.Close()
                cmdProfit.Connection.Dispose()
            End If
            ' Errors are reported as text, not thrown, so a caller can only tell success from
            ' failure by comparing the result with "SUCCESSFULL".
            Return ex.Message
        End Try

        ' This point is reached only after a commit, so the connection is closed and released here
        ' on the success path.
        cmdProfit.Connection.Close()
        cmdProfit.Connection.Dispose()
        ' This exact literal is the success marker that callers test for.
        Return "SUCCESSFULL"
    End Function
  
End Class
