Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System
Imports System.Data.OracleClient
Imports WSPOS.EntidadesWS
Imports System.Web.Script.Services
Imports System.Data.SqlTypes

Imports Newtonsoft
Imports Newtonsoft.Json.Linq

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs the stand-alone closing-summary procedure and returns whatever result sets it produces
    ''' as the tables of one DataSet. The connection is never opened explicitly: DataAdapter.Fill
    ''' opens a closed connection itself and closes it again afterwards, so the Close and Dispose
    ''' below only release the connection object. Any error from the procedure leaves Fill as an
    ''' exception, which reaches the caller as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con los Resumen Cierre Caja por integrar al servidor central")>
    Public Function GetInfoCajaPorEnviarStandAlone() As DataSet



        Dim sqlCnn As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlCmd2 As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        sqlCmd.Connection = sqlCnn
        sqlCmd.CommandText = "sp_NORVALOR_RESUMENCIERRECAJA_StandAlone"
        sqlCmd.CommandType = CommandType.StoredProcedure

        Adaptador.SelectCommand = sqlCmd
        Adaptador.Fill(Dataset)
        sqlCmd.Connection.Close()
        sqlCmd.Connection.Dispose()

        ' The result is handed back by assigning to the function name rather than with Return. In
        ' VB both forms produce the same value.
        GetInfoCajaPorEnviarStandAlone = Dataset

    End Function

    ''' <summary>
    ''' Marks one closing summary, identified by NroCierre, as sent. The procedure runs with the
    ''' same back-office connection string as the read above.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del ResumenCierreCaja")>
    Public Function UpdateCajaEnviadoStandAlone(ByVal NroCierre As String) As String

        Dim sqlCnn As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        Try

            sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            sqlCmd.Connection = sqlCnn
            sqlCmd.CommandText = "NORVALOR_UpdateResumenCierreCajaEnviadoStandAlone"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = NroCierre
            sqlCmd.Connection.Open()

            ' ExecuteNonQuery returns the number of rows the procedure affected. Any positive
            ' count yields "SUCCESSFULL". Zero yields "UNSUCCESSFULL", for example when no summary
            ' has that NroCierre. So does -1, which is what ADO.NET returns when the procedure
            ' reports no row count.
            If sqlCmd.ExecuteNonQuery() > 0 Then
                UpdateCajaEnviadoStandAlone = "SUCCESSFULL"
            Else
                UpdateCajaEnviadoStandAlone = "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            ' Errors are not raised to the caller. The exception message itself becomes the return
            ' value, so a caller has to compare the result against the exact "SUCCESSFULL" text to
            ' tell success from failure.
            UpdateCajaEnviadoStandAlone = ex.Message

        Finally
            ' The Finally block runs on both paths, so the connection opened above is released
            ' whether the update succeeded, affected nothing, or threw.
            sqlCnn.Close()
            sqlCnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes one closing summary, received as a DataSet, through the insert procedure. Only row 0
    ''' of table 0 is read. Any further rows or tables in DatosResumen are ignored.
    ''' </summary>
    <WebMethod(Description:="Crea el ResumenCierreCaja en el servidor central de POS")>
    Public Function CreateUpdateInfoCajaStandAlone(ByVal DatosResumen As DataSet) As String

        Dim sqlCnn As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        Try
            sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            sqlCmd.Connection = sqlCnn

            ' The connection is opened before the parameters are built. If DatosResumen has no
            ' table or no row, the first Rows(0) access throws and the Finally below still closes
            ' it.
            sqlCmd.Connection.Open()

            ' Each parameter takes the raw object from the row's column of the same name. A
            ' missing column throws, and a DBNull cell is sent to the procedure as SQL NULL.
            ' @FechaCierre is declared as Date, so only the date part of the column's value is
            ' kept.
            sqlCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("NroCierre")
            sqlCmd.Parameters.Add("@FechaCierre", SqlDbType.Date).Value = DatosResumen.Tables(0).Rows(0)("FechaCierre")
            sqlCmd.Parameters.Add("@TotalFacturaHDR", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalFacturaHDR")
            sqlCmd.Parameters.Add("@TotalFacturaLINE", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalFacturaLINE")
            sqlCmd.Parameters.Add("@TotalCobroHDR", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalCobroHDR")
            sqlCmd.Parameters.Add("@TotalCobroLINE", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalCobroLINE")
            sqlCmd.Parameters.Add("@TotalNCreditoHDR", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalNCreditoHDR")
            sqlCmd.Parameters.Add("@TotalNCreditoLINE", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalNCreditoLINE")
            sqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("CodCaja")
            sqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("CodApertura")
            sqlCmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("IDSucursal")
            sqlCmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("Sucursal")
            sqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = DatosResumen.Tables(0).Rows(0)("EnviadoASAP")

            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = "NORVALOR_INSERTAR_RESUMENCIERRECAJA_STANDALONE"
            sqlCmd.ExecuteNonQuery()
            ' Clearing the parameters after execution leaves the command empty. This only matters
            ' if the command object were reused, which it is not within this method.
            sqlCmd.Parameters.Clear()
            CreateUpdateInfoCajaStandAlone = "SUCCESSFULL"

        Catch ex As Exception

            ' The original exception is replaced by a new one carrying just Err.Description, which
            ' is the message of the caught exception. The SOAP fault the client sees therefore has
            ' that text but not the inner exception or stack.
            Throw New Exception(Err.Description)

        Finally
            sqlCnn.Close()
            sqlCnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Looks up licence status, key and expiry for a device, filtered by Rif, Llave and Sucursal.
    ''' All three are passed as NVarChar parameters to the procedure. Whatever it selects comes back
    ''' unchanged as the DataSet's tables. An empty table means no matching licence row.
    ''' </summary>
    <WebMethod(Description:="Devuelve el estatus, llave y fecha de vencimiento del equipo")>
    Public Function Get_Vencimiento_ByRif_Llave(ByVal Rif As String, ByVal Llave As String, ByVal Sucursal As String) As DataSet


        Dim sqlCnn As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDTA As New SqlClient.SqlDataAdapter
        Dim sqlDTS As New DataSet

        sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlCmd.Connection = sqlCnn
        sqlCmd.CommandText = "sp_NORVALOR_LICENCIA_Get_Vencimiento"
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
        sqlCmd.Parameters.Add("@Llave", SqlDbType.NVarChar).Value = Llave
        sqlCmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

        sqlDTA.SelectCommand = sqlCmd

        sqlDTA.Fill(sqlDTS)
        sqlCmd.Connection.Close()
        sqlCmd.Connection.Dispose()

        Return sqlDTS

    End Function

    ''' <summary>
    ''' Returns the branch data tied to the licence. The procedure takes no parameters, so every
    ''' call returns the same result for the current database contents.
    ''' </summary>
    <WebMethod(Description:="Devuelve datos de la sucursal de la licencia a validar")>
    Public Function Get_InfoSucursalLicencia() As DataSet

        Dim sqlCnn As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDta As New SqlClient.SqlDataAdapter
        Dim sqlDts As New DataSet

        sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlCmd.Connection = sqlCnn
        sqlCmd.CommandText = "KLKPOS_infoLisenciaSucursal"

        sqlCmd.CommandType = CommandType.StoredProcedure

        sqlDta.SelectCommand = sqlCmd
        sqlDta.Fill(sqlDts)
        sqlCmd.Connection.Close()
        sqlCmd.Connection.Dispose()


        Return sqlDts

    End Function

    ''' <summary>
    ''' Reports the web server's own local clock with its time of day, not the database server's
    ''' time and not a UTC value.
    ''' </summary>
    <WebMethod(Description:="Devuelve fecha del servidor")>
    Public Function GetFechaServidor() As Date
        Dim fecha As DateTime = DateTime.Now
        Return fecha
    End Function

    ''' <summary>
    ''' Reads all price lists and writes them as JSON straight to the HTTP response, bypassing the
    ''' SOAP envelope.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las listas de precio de SAP B1")>
    Public Function GetListasDePrecioSAPB1Movil() As String
        Dim Respuesta As String

        Dim sqlCnn As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDta As New SqlClient.SqlDataAdapter
        Dim sqlDts As New DataSet

        sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlCmd.Connection = sqlCnn
        ' The connection is opened before the Try, so a failure to open propagates without
        ' reaching the Finally. A failure inside Fill still closes and disposes it.
        sqlCmd.Connection.Open()
        Try
            sqlCmd.CommandText = "sp_NORVALOR_SAP_LISTAPRECIO_SelectAll"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlDta.SelectCommand = sqlCmd
            sqlDta.Fill(sqlDts)
        Finally
            sqlCmd.Connection.Close()
            sqlCmd.Connection.Dispose()
        End Try

        HttpContext.Current.Response.ContentType = "application/json"
        ' JsonConvert serializes a DataSet as an object keyed by table name, each table being an
        ' array of row objects. For example, one table named Table with two rows becomes
        ' {"Table":[{...},{...}]}.
        HttpContext.Current.Response.Write(Newtonsoft.Json.JsonConvert.SerializeObject(sqlDts))
        ' Response.End ends the request at this point, so the JSON written above is the entire
        ' response body. The string returned below does not reach the client as a SOAP result.
        HttpContext.Current.Response.End()

        Return Respuesta
    End Function

    ''' <summary>
    ''' Stores an on-hold invoice header sent from the mobile client. It combines the caller's
    ''' amounts and rates with client data from GetClienteSelectRif and fixed defaults, then answers
    ''' with a bare JSON string instead of a SOAP result.
    ''' </summary>
    <WebMethod(Description:="Envia factura en espera al POS")>
    Public Function CreateUpdateFacturaenEsperaTransMovilHDR(ByVal NumFactura As String, ByVal Tipo As Integer, ByVal CodCliente As String, ByVal CodigoVendedorSAP As String, ByVal NombreVendedorSAP As String, ByVal CodigoVendedorPOS As String, ByVal NombreVendedorPOS As String, ByVal Total As Decimal, ByVal CodCaja As String, ByVal TotalUSD As Decimal, ByVal TasaUSD As Decimal, ByVal TasaEUR As Decimal, ByVal TasaCOP As Decimal, ByVal PorcDescuento As Decimal, ByVal MontoDescuento As Decimal, ByVal SubTotal As Decimal, ByVal MontoImpuesto As Decimal, ByVal TipoFacturacion As String, ByVal NoFiscal As Boolean) As String
        Dim Respuesta As String
        Dim NomTabla As String
        Dim Dataset As New DataSet
        Dim DatasetDetalle As New DataSet
        Dim Dataset2 As New DataSet
        ' This lookup runs before the Try, so an exception here is not turned into the JSON error
        ' reply below and instead reaches the caller as a SOAP fault.
        Dataset2 = GetUsuariosSelect(CodigoVendedorSAP)

        Dim sqlCnn As New SqlClient.SqlConnection
        Try

            ' DeleteFacturasEnEspera runs before the header insert. It receives CodCliente in both
            ' of its first two arguments and "000001", the same opening code later written to
            ' @CodApertura. Its returned string is not examined.
            Dim result As String = DeleteFacturasEnEspera(CodCliente, CodCliente, "000001")
            Dim sqlCmd As New SqlClient.SqlCommand
            sqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            ' NomTabla names the table being written, for the error text in the Catch. If an
            ' exception happens before this assignment, NomTabla is still Nothing, and the error
            ' reply is just the message followed by a space.
            NomTabla = "FACTURAHDR"

            sqlCmd.Connection = sqlCnn
            sqlCmd.Connection.Open()

            ' The parameters are declared here by name and type and only given values further
            ' down. Every name must match a parameter of NORVALOR_INSERTAR_FACTURAHDR. A value
            ' assigned to a name that was not declared here would throw from the Parameters
            ' indexer.
            sqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            sqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@Exento", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@Total", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Rif", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Cobrada", SqlDbType.Bit)
            sqlCmd.Parameters.Add("@EnEspera", SqlDbType.Bit)
            sqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            sqlCmd.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Almacen", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Orden", SqlDbType.Int)
            sqlCmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            sqlCmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            sqlCmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            sqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            sqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Retencion", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@Comprobante", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Tasa", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@CantDiasCredito", SqlDbType.Int)
            sqlCmd.Parameters.Add("@FechaVencimiento", SqlDbType.Date)
            sqlCmd.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Hora", SqlDbType.Time)
            sqlCmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            sqlCmd.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            sqlCmd.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            sqlCmd.Parameters.Add("@Procesado", SqlDbType.Bit)
            sqlCmd.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)
            sqlCmd.Parameters.Add("@NoFiscal", SqlDbType.Bit)

            Dim Dataset3 As New DataSet
            ' The client is looked up by CodCliente, and its first row supplies NomCliente,
            ' Direccion and Telefono. If no row comes back, the Rows(0) access throws and the
            ' Catch reports that error text as JSON.
            Dataset3 = GetClienteSelectRif(CodCliente)

            Dim Dataset5 As New DataSet

            Dataset5 = GetParametrizacionSelectAll()


            Dim Dataset6 As New DataSet
            Dataset6 = GetCajaSelect(CodCaja)


            sqlCmd.Parameters("@NumFactura").Value = NumFactura
            ' The fiscal ticket number is filled with the invoice number, so both columns carry
            ' the same value for invoices created here.
            sqlCmd.Parameters("@NumTicketFiscal").Value = NumFactura
            ' The invoice date, creation date, modification date and due date all use today's
            ' date. @Hora takes the current time of day separately, for example 14:30:05.123.
            sqlCmd.Parameters("@FechaFactura").Value = System.DateTime.Today
            sqlCmd.Parameters("@CodCliente").Value = CodCliente
            sqlCmd.Parameters("@NomCliente").Value = Dataset3.Tables(0).Rows(0)("NomCliente")
            sqlCmd.Parameters("@Direccion").Value = Dataset3.Tables(0).Rows(0)("Direccion")
            sqlCmd.Parameters("@CodigoVendedorSAP").Value = CodigoVendedorSAP
            sqlCmd.Parameters("@NombreVendedorSAP").Value = NombreVendedorSAP
            sqlCmd.Parameters("@CodigoVendedorPOS").Value = CodigoVendedorPOS
            sqlCmd.Parameters("@NombreVendedorPOS").Value = NombreVendedorPOS
            sqlCmd.Parameters("@SubTotal").Value = SubTotal
            sqlCmd.Parameters("@PorcDescuento").Value = PorcDescuento
            sqlCmd.Parameters("@MontoDescuento").Value = MontoDescuento
            sqlCmd.Parameters("@MontoImpuesto").Value = MontoImpuesto
            sqlCmd.Parameters("@Exento").Value = 0
            sqlCmd.Parameters("@Total").Value = Total
            sqlCmd.Parameters("@MontoSinAplicar").Value = 0
            sqlCmd.Parameters("@NCobro").Value = ""
            sqlCmd.Parameters("@Comentario").Value = ""
            sqlCmd.Parameters("@CodCaja").Value = CodCaja
            ' The caller supplies only a cash-register code, so that code also fills the register
            ' name. In the same way, CodCliente is reused for @Rif and @CodClienteContado, and
            ' NombreVendedorPOS for @Usuario.
            sqlCmd.Parameters("@NomCaja").Value = CodCaja
            sqlCmd.Parameters("@NCorteZ").Value = 1
            sqlCmd.Parameters("@SerieSAP").Value = 70
            sqlCmd.Parameters("@Rif").Value = CodCliente
            sqlCmd.Parameters("@Telefono").Value = Dataset3.Tables(0).Rows(0)("Telefono")
            ' The invoice is written as collected and on hold, not yet sent to SAP, not credit,
            ' not voided and not processed. It has base document "PD", currency "BSS" and zero for
            ' exempt, unapplied, IGTF and retention amounts.
            sqlCmd.Parameters("@Cobrada").Value = True
            sqlCmd.Parameters("@EnEspera").Value = True
            sqlCmd.Parameters("@EnviadoASAP").Value = False
            sqlCmd.Parameters("@NumNotaCredito").Value = ""
            sqlCmd.Parameters("@Almacen").Value = ""
            sqlCmd.Parameters("@CodApertura").Value = "000001"
            sqlCmd.Parameters("@Orden").Value = 1
            sqlCmd.Parameters("@CodigoMoneda").Value = "BSS"
            sqlCmd.Parameters("@NumDocConsPOS").Value = 0
            sqlCmd.Parameters("@DocEntry").Value = 0
            sqlCmd.Parameters("@CodClienteContado").Value = CodCliente
            sqlCmd.Parameters("@Error").Value = ""
            sqlCmd.Parameters("@FechaCreacion").Value = System.DateTime.Today
            sqlCmd.Parameters("@FechaModificacion").Value = System.DateTime.Today
            sqlCmd.Parameters("@Usuario").Value = NombreVendedorPOS
            sqlCmd.Parameters("@Retencion").Value = 0
            sqlCmd.Parameters("@Comprobante").Value = ""
            sqlCmd.Parameters("@Tasa").Value = 0
            sqlCmd.Parameters("@CantDiasCredito").Value = 0
            sqlCmd.Parameters("@FechaVencimiento").Value = System.DateTime.Today
            sqlCmd.Parameters("@TipoFacturacion").Value = TipoFacturacion
            sqlCmd.Parameters("@Hora").Value = System.DateTime.Now.TimeOfDay
            sqlCmd.Parameters("@TasaUSD").Value = TasaUSD
            sqlCmd.Parameters("@TasaEUR").Value = TasaEUR
            sqlCmd.Parameters("@TasaCOP").Value = TasaCOP
            sqlCmd.Parameters("@MontoIGTF").Value = 0
            sqlCmd.Parameters("@BaseIGTF").Value = 0
            sqlCmd.Parameters("@MontoSinAplicarUSD").Value = 0
            sqlCmd.Parameters("@FacturaACredito").Value = False
            sqlCmd.Parameters("@RefFactCredito").Value = ""
            sqlCmd.Parameters("@Anulado").Value = False
            sqlCmd.Parameters("@Procesado").Value = False
            sqlCmd.Parameters("@DocumentoBase").Value = "PD"
            sqlCmd.Parameters("@NCotizacion").Value = ""
            sqlCmd.Parameters("@TipoDescuento").Value = ""
            sqlCmd.Parameters("@NoFiscal").Value = NoFiscal

            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = "NORVALOR_INSERTAR_FACTURAHDR"
            sqlCmd.ExecuteNonQuery()
            ' The connection is closed as soon as the insert returns. Close and Dispose in the
            ' Finally then run again on the same object, which ADO.NET accepts without error.
            sqlCmd.Connection.Close()
            sqlCmd.Connection.Dispose()

            ' The result is written as a JSON string, for example "SUCCESSFULL" with its quotes.
            ' Flush sends it, and SuppressContent discards anything written later, including the
            ' SOAP serialization of the return value. CompleteRequest then skips the rest of the
            ' ASP.NET pipeline without aborting the thread.
            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(Newtonsoft.Json.JsonConvert.SerializeObject("SUCCESSFULL"))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        Catch ex As Exception

            ' Failures use the same JSON channel as success, so the client receives a JSON string
            ' either way. It must compare that string against "SUCCESSFULL" to tell the two apart.
            ' A failed insert is reported as the error message followed by " FACTURAHDR".
            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(Newtonsoft.Json.JsonConvert.SerializeObject(Err.Description & " " & NomTabla))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        Finally
            sqlCnn.Close()
            sqlCnn.Dispose()
        End Try

        ' This Return is reached after either reply has been written, but because SuppressContent
        ' is set, whatever it returns is not sent to the client.
        Return Respuesta

    End Function


End Class
