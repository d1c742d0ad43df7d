Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.HttpContext

Imports WSPOS.Framework
Imports WSPOS.Security

Imports System.Data

Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing


Imports System.Data.Common
Imports System.Math
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Integra los documentos procesados en el POS
    ''' </summary>
    Function ProfitIntegrarDocumCC2K8(ByRef Connexion As SqlClient.SqlConnection, ByRef Command As SqlClient.SqlCommand, ByVal TipoDocumento As String, ByVal NroDocumento As Integer, ByVal CodCliente As String,
                              ByVal Contribuyente As Boolean, ByVal FechaDocumento As DateTime, ByVal CodigoVendedor As String, ByVal SubTotal As Decimal, ByVal MontoImpuesto As Decimal, ByVal PorcDescuento As Decimal, ByVal MontoDescuento As Decimal, ByVal Total As Decimal, ByVal SerialImpresora As String, ByVal NumTicketFiscal As String, ByVal NCorteZ As String, ByVal DocOrigen As String, ByVal NroOrigen As Integer) As String

        ' The parameter list is cleared first because the caller passes in a shared command that
        ' may still hold parameters from an earlier call. The procedure would otherwise receive
        ' duplicate or stale names. The command's connection must already be open, with any
        ' transaction already set: this method neither opens nor closes it, and errors are not
        ' caught here.
        Command.Parameters.Clear()

        Command.Parameters.Add("@tipo_doc", SqlDbType.Char).Value = TipoDocumento
        Command.Parameters.Add("@nro_doc", SqlDbType.Int).Value = NroDocumento
        Command.Parameters.Add("@anulado", SqlDbType.Bit).Value = False
        Command.Parameters.Add("@movi", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@aut", SqlDbType.Bit).Value = True
        Command.Parameters.Add("@num_control", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@co_cli", SqlDbType.Char).Value = CodCliente
        Command.Parameters.Add("@contrib", SqlDbType.Bit).Value = Contribuyente
        ' The due date is given the issue date, so the document falls due on the day it was
        ' issued.
        Command.Parameters.Add("@fec_emis", SqlDbType.SmallDateTime).Value = FechaDocumento
        Command.Parameters.Add("@fec_venc", SqlDbType.SmallDateTime).Value = FechaDocumento
        Command.Parameters.Add("@observa", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@doc_orig", SqlDbType.Char).Value = DocOrigen
        Command.Parameters.Add("@nro_orig", SqlDbType.Int).Value = NroOrigen
        Command.Parameters.Add("@co_ban", SqlDbType.Char).Value = "0"
        Command.Parameters.Add("@nro_che", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@co_ven", SqlDbType.Char).Value = CodigoVendedor
        Command.Parameters.Add("@tipo", SqlDbType.Char).Value = "6" 'Tipo Precio
        ' The exchange rate is fixed at 1 and the currency code at "BS", so every amount is
        ' recorded in that one currency without conversion.
        Command.Parameters.Add("@tasa", SqlDbType.Decimal).Value = 1
        Command.Parameters.Add("@moneda", SqlDbType.Char).Value = "BS"
        ' Tax, gross and discount amounts are passed through exactly as the caller computed them.
        ' Nothing here checks that SubTotal, MontoDescuento, MontoImpuesto and Total agree with
        ' each other.
        Command.Parameters.Add("@monto_imp", SqlDbType.Decimal).Value = MontoImpuesto
        Command.Parameters.Add("@monto_gen", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@monto_a1", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@monto_a2", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@monto_bru", SqlDbType.Decimal).Value = SubTotal
        ' The discount percentage is a Decimal but is bound to a Char parameter, so it reaches the
        ' procedure as text rather than as a number.
        Command.Parameters.Add("@descuentos", SqlDbType.Char).Value = PorcDescuento
        Command.Parameters.Add("@monto_des", SqlDbType.Decimal).Value = MontoDescuento
        Command.Parameters.Add("@recargo", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@monto_rec", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@monto_otr", SqlDbType.Decimal).Value = 0
        ' The net amount and the open balance are both set to Total. The document is therefore
        ' recorded as fully unpaid; no payment is applied at this point.
        Command.Parameters.Add("@monto_net", SqlDbType.Decimal).Value = Total
        Command.Parameters.Add("@saldo", SqlDbType.Decimal).Value = Total
        ' Date.Now is evaluated separately for each timestamp parameter. The stored times can
        ' therefore differ by a few milliseconds within one document.
        Command.Parameters.Add("@feccom", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@numcom", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""
        Command.Parameters.Add("@comis1", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@comis2", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@comis3", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@comis4", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@adicional", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@campo1 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo2 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo3 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo4 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo5 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo6 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo7 ", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo8 ", SqlDbType.VarChar).Value = ""
        ' The insert, modify and delete user codes and the branch code are all fixed at "001" and
        ' do not come from the caller.
        Command.Parameters.Add("@co_us_in", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@fe_us_in", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@co_us_mo", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@fe_us_mo", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@co_us_el", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@fe_us_el", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@revisado", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@trasnfe", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@numcon", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@co_sucu", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@mon_ilc", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@otros1", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@otros2", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@otros3", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@reng_si", SqlDbType.Bit).Value = False
        Command.Parameters.Add("@comis5", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@comis6", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@aux02", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@salestax", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@origen", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@origen_d", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fec_reg", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@prov_ter", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@reng_ter", SqlDbType.Int).Value = 0
        ' The fiscal printer serial, the fiscal ticket number and the Z-cut number are copied as
        ' given. They tie the ERP document to the POS receipt that produced it.
        Command.Parameters.Add("@impfis", SqlDbType.Char).Value = SerialImpresora
        Command.Parameters.Add("@impfisfac", SqlDbType.Char).Value = NumTicketFiscal
        Command.Parameters.Add("@imp_nro_z", SqlDbType.Char).Value = NCorteZ
        Command.Parameters.Add("@ven_ter", SqlDbType.Bit).Value = 0
        Command.Parameters.Add("@fcomproban", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@PtoVta", SqlDbType.Bit).Value = False

        ' The stored procedure runs with every parameter above. Any SQL error propagates to the
        ' caller, which owns the connection and decides whether to roll back.
        Command.CommandText = "NORVALOR_INTEGRAR_DOCUM_CC"
        Command.CommandType = CommandType.StoredProcedure
        Command.ExecuteNonQuery()

        ' The parameters are cleared again so that the shared command is empty when the caller
        ' reuses it for its next statement.
        Command.Parameters.Clear()

        ' The result is always this fixed string. A failure shows up as an exception, never as a
        ' different return value.
        ProfitIntegrarDocumCC2K8 = "SUCCESSFULL"

    End Function


    ''' <summary>
    ''' Integra los clientes de norvalor en profit, estructura comun para todos los profits (2.000, 2008 y 2012)
    ''' </summary>
    <WebMethod(Description:="Integra los clientes de NORVALOR a Profit 2K8")> _
    Function ProfitIntegrarCliente2K8(ByVal Datos As DataSet) As String
        ' The connection is created and disposed inside this call, unlike
        ' ProfitIntegrarDocumCC2K8, which works on a connection supplied by the caller.
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand

        Connexion.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connexion
        ' The connection is opened outside the Try block. If the Profit database cannot be
        ' reached, the exception goes to the web service caller as a fault instead of being
        ' returned as a message string.
        Command.Connection.Open()

        Try
            Command.Parameters.Clear()

            ' Only the first row of the first table is read, and any further rows are ignored.
            ' Hyphens are removed from the client code, so "J-1234-5" becomes "J12345". An empty
            ' table throws inside the Try block, and the error text is returned to the caller.
            Command.Parameters.Add("@co_cli", SqlDbType.VarChar).Value = Datos.Tables(0).Rows(0)("CodCliente").ToString.Replace("-", "")
            Command.Parameters.Add("@tipo", SqlDbType.VarChar).Value = "VENE"
            ' Name, address and phone are passed as raw column values. A DBNull in the input
            ' therefore reaches the procedure as SQL NULL rather than as an empty string.
            Command.Parameters.Add("@cli_des", SqlDbType.VarChar).Value = Datos.Tables(0).Rows(0)("NomCliente")
            Command.Parameters.Add("@direc1", SqlDbType.Text).Value = Datos.Tables(0).Rows(0)("Direccion")
            Command.Parameters.Add("@direc2", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@telefonos", SqlDbType.VarChar).Value = Datos.Tables(0).Rows(0)("Telefono")
            Command.Parameters.Add("@fax", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@inactivo", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@comentario", SqlDbType.Text).Value = ""
            Command.Parameters.Add("@respons", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@fecha_reg", SqlDbType.SmallDateTime).Value = DateTime.Now
            Command.Parameters.Add("@puntaje", SqlDbType.Int).Value = 0
            Command.Parameters.Add("@saldo", SqlDbType.Float).Value = 0
            Command.Parameters.Add("@saldo_ini", SqlDbType.Float).Value = 0
            Command.Parameters.Add("@fac_ult_ve", SqlDbType.Int).Value = 0
            Command.Parameters.Add("@fec_ult_ve", SqlDbType.SmallDateTime).Value = DateTime.Now
            Command.Parameters.Add("@net_ult_ve", SqlDbType.Decimal).Value = 0
            Command.Parameters.Add("@mont_cre", SqlDbType.Decimal).Value = 0
            Command.Parameters.Add("@plaz_pag", SqlDbType.Int).Value = 0
            Command.Parameters.Add("@desc_ppago", SqlDbType.Decimal).Value = 0
            Command.Parameters.Add("@co_zon", SqlDbType.VarChar).Value = "001"
            Command.Parameters.Add("@co_seg", SqlDbType.VarChar).Value = "001"
            ' New clients get the fixed zone "001", segment "001" and seller "NA", whatever values
            ' the POS holds for them.
            Command.Parameters.Add("@co_ven", SqlDbType.VarChar).Value = "NA"
            Command.Parameters.Add("@desc_glob", SqlDbType.Decimal).Value = 0
            Command.Parameters.Add("@horar_caja", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@frecu_vist", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@lunes", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@martes", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@miercoles", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@jueves", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@viernes", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@sabado", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@domingo", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@dir_ent2", SqlDbType.Text).Value = ""
            Command.Parameters.Add("@tipo_iva", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@iva", SqlDbType.Decimal).Value = 0
            ' The tax id reuses the same hyphen-stripped client code, so the client code and the
            ' tax id are always identical for clients created here.
            Command.Parameters.Add("@rif", SqlDbType.Char).Value = Datos.Tables(0).Rows(0)("CodCliente").ToString.Replace("-", "")
            Command.Parameters.Add("@contribu", SqlDbType.Bit).Value = 0
            Command.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""
            Command.Parameters.Add("@nit", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@email", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@co_ingr", SqlDbType.VarChar).Value = "ACC-01"
            Command.Parameters.Add("@campo1", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo2", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo3", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo4", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo5", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo6", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo7", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@campo8", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@co_us_in", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@fe_us_in", SqlDbType.DateTime).Value = DateTime.Now
            Command.Parameters.Add("@co_us_mo", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@fe_us_mo", SqlDbType.DateTime).Value = DateTime.Now
            Command.Parameters.Add("@co_us_el", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@fe_us_el", SqlDbType.DateTime).Value = DateTime.Now
            Command.Parameters.Add("@revisado", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@trasnfe", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@co_sucu", SqlDbType.VarChar).Value = "001"
            Command.Parameters.Add("@juridico", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@tipo_adi", SqlDbType.Decimal).Value = 1
            Command.Parameters.Add("@matriz", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@co_tab", SqlDbType.Int).Value = 0
            Command.Parameters.Add("@tipo_per", SqlDbType.Char).Value = "1"
            Command.Parameters.Add("@serialp", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@valido", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@estado", SqlDbType.Char).Value = "A"
            ' The Id is sent as -1 for every call, and no value is read back from the procedure.
            Command.Parameters.Add("@Id", SqlDbType.Int).Value = -1
            Command.Parameters.Add("@co_pais", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@ciudad", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@zip", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@login", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@password", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@website", SqlDbType.VarChar).Value = ""
            Command.Parameters.Add("@salestax", SqlDbType.Char).Value = ""
            Command.Parameters.Add("@sincredito", SqlDbType.Bit).Value = False
            Command.Parameters.Add("@porc_esp", SqlDbType.Float).Value = 0
            Command.Parameters.Add("@contribu_e", SqlDbType.Bit).Value = False

            ' Whether an existing client is updated or a duplicate code is rejected is decided by
            ' this procedure; this method only reports an exception if one is raised.
            Command.CommandText = "NORVALOR_INTEGRAR_CLIENTE"
            Command.CommandType = CommandType.StoredProcedure
            Command.ExecuteNonQuery()


        Catch ex As Exception
            ' On failure the connection is closed here and the exception message is returned as
            ' the result. Callers must compare the result with "SUCCESSFULL" rather than rely on a
            ' SOAP fault.
            Command.Connection.Close()
            Command.Connection.Dispose()
            Return ex.Message
        End Try

        ' This is the success path. The connection is released before the fixed success string is
        ' returned.
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return "SUCCESSFULL"


    End Function

#Region "Bancos"

    ''' <summary>
    ''' The banks are read from the back-office database, not from Profit. The connection is never
    ''' opened explicitly: the adapter's Fill opens a closed connection and closes it again, so the
    ''' Close call that follows is only a safeguard.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las banco del POS")> _
    Function GetBancoIntAll() As DataSet


        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Connexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = Connexion

        Command.CommandText = "sp_NORVALOR_BANCO_INT_SelectAll"
        Command.CommandType = CommandType.StoredProcedure
        Adaptador.SelectCommand = Command
        ' Fill puts each result set of the procedure into its own table inside the returned
        ' DataSet.
        Adaptador.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' The cashboxes are read from the back-office database, using the same open-on-demand Fill
    ''' pattern as GetBancoIntAll.
    ''' </summary>
    <WebMethod(Description:="Obtiene los datos guardados en la maestra SAP_CAJAS")> _
    Function GetCajasERP() As DataSet
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Connexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = Connexion

        Command.CommandText = "NORVALOR_GET_SAP_CAJA"
        Command.CommandType = CommandType.StoredProcedure
        Adaptador.SelectCommand = Command
        Adaptador.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return Ds

    End Function

    ''' <summary>
    ''' Despite the description, this calls the banks procedure on the Profit database.
    ''' ProfitSincronizarBancos2K8 reads columns co_ban and des_ban from its input, so a dataset
    ''' passed to it needs those columns.
    ''' </summary>
    <WebMethod(Description:="Obtiene las cajas de PROFIT 2K8")> _
    Function ProfitGetBancos2K8() As DataSet
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Connexion.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connexion

        Command.CommandText = "NORVALOR_GET_BANCOS"
        Command.CommandType = CommandType.StoredProcedure
        Adaptador.SelectCommand = Command
        Adaptador.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return Ds

    End Function

    <WebMethod(Description:="Sincroniza los bancos de PROFIT con el POS")> _
    Function ProfitSincronizarBancos2K8(ByVal Datos As DataSet) As String
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand

        ' A DataSet with no tables, or with an empty first table, skips all database work and
        ' still returns "SUCCESSFULL". The existing rows are then left untouched instead of being
        ' deleted.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                Connexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                Command.Connection = Connexion
                Command.Connection.Open()
                ' The delete and every insert share one transaction, so the table is either fully
                ' replaced or left as it was.
                Dim Transaccion As SqlClient.SqlTransaction = Command.Connection.BeginTransaction()
                Command.Transaction = Transaccion

                Try
                ' Every existing row is deleted before the input is inserted. After a commit the
                ' table holds exactly the banks sent in this call.
                Command.CommandText = "DELETE NORVALOR_SAP_BANCO_INT"
                Command.ExecuteNonQuery()
                'BORRO TODOS LOS DATOS EXISTENTES EN BANCOS INT

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Command.Parameters.Clear()
                    ' The code and name are trimmed to remove surrounding spaces that fixed-width
                    ' values can carry.
                    Command.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("co_ban").ToString.Trim
                    Command.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("des_ban").ToString.Trim
                    Command.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = "VE"
                    Command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    Command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    Command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                    ' The command text and type must switch from the plain DELETE statement to a
                    ' stored procedure before the first call. Setting them on every pass of the
                    ' loop has no further effect.
                    Command.CommandText = "NORVALOR_POS_InsertOrUpdateBancoInt"
                    Command.CommandType = CommandType.StoredProcedure
                    Command.ExecuteNonQuery()
                Next
                ' The commit is reached only if the delete and all inserts succeeded. If any of
                ' them throws, control goes straight to Finally. Closing the connection there with
                ' the transaction still pending discards the delete, and the exception propagates
                ' to the caller.
                Transaccion.Commit()
                Finally
                    ' The connection is closed and disposed whether or not the commit was reached.
                    Command.Connection.Close()
                    Command.Connection.Dispose()
                End Try

            End If
        End If

        ' Command.Connection stays Nothing when the input had no rows, so this block only runs
        ' after the connection has already been closed in Finally.
        If Command.Connection IsNot Nothing Then
            Command.Connection.Close()
            Command.Connection.Dispose()
        End If

        Return "SUCCESSFULL"


    End Function


    ''' <summary>
    ''' The cashboxes are read from the Profit database. ProfitSincronizarCajas2K8 expects rows with
    ''' cod_caja, descrip and moneda columns.
    ''' </summary>
    <WebMethod(Description:="Obtiene las cajas de PROFIT 2K8")> _
    Function ProfitGetCajas2K8() As DataSet
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Connexion.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connexion

        Command.CommandText = "NORVALOR_GET_CAJAS"
        Command.CommandType = CommandType.StoredProcedure
        Adaptador.SelectCommand = Command
        Adaptador.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return Ds

    End Function

    <WebMethod(Description:="Sincroniza las cajas de PROFIT con el POS")> _
    Function ProfitSincronizarCajas2K8(ByVal Datos As DataSet) As String
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand

        ' As with banks, empty input skips the replacement entirely and still reports success.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                Connexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                Command.Connection = Connexion
                Command.Connection.Open()
                Command.Transaction = Command.Connection.BeginTransaction()

                Try
                ' The whole cashbox table is cleared inside the transaction before the input rows
                ' are inserted.
                Command.CommandText = "DELETE NORVALOR_SAP_CAJA"
                Command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Command.Parameters.Clear()
                    Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("cod_caja").ToString.Trim
                    Command.Parameters.Add("@NomCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("descrip").ToString.Trim
                    ' The currency comes from each input row, unlike the bank and card sync, which
                    ' send fixed codes.
                    Command.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("moneda").ToString.Trim
                    ' The procedure is an insert-or-update. Because the table was just emptied, a
                    ' code repeated in the input is written once more rather than creating a
                    ' second row, provided the procedure matches rows on that code.
                    Command.CommandText = "NORVALOR_POS_InsertOrUpdateCajaERP"
                    Command.CommandType = CommandType.StoredProcedure
                    Command.ExecuteNonQuery()
                Next
                ' The commit is reached only when every row was inserted. An error skips it, and
                ' closing the connection in Finally rolls back the delete.
                Command.Transaction.Commit()
                Finally
                    Command.Connection.Close()
                    Command.Connection.Dispose()
                End Try

            End If
        End If

        ' This block is reached only when the input had rows; in that case the connection is
        ' already closed by Finally.
        If Command.Connection IsNot Nothing Then
            Command.Connection.Close()
            Command.Connection.Dispose()
        End If

        Return "SUCCESSFULL"


    End Function

    ''' <summary>
    ''' The cards are read from the Profit database. ProfitSincronizarTarjetas2K8 reads the co_tar
    ''' and des_tar columns from its input.
    ''' </summary>
    <WebMethod(Description:="Obtiene las tarjetas de PROFIT 2K8")> _
    Function ProfitGetTarjetas2K8() As DataSet
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Connexion.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connexion

        Command.CommandText = "NORVALOR_GET_TARJETAS"
        Command.CommandType = CommandType.StoredProcedure
        Adaptador.SelectCommand = Command
        Adaptador.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return Ds

    End Function

    ''' <summary>
    ''' Despite the description, this replaces the card table, not the bank table, using the same
    ''' delete-then-insert transaction as the bank and cashbox sync.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de PROFIT con el POS")> _
    Function ProfitSincronizarTarjetas2K8(ByVal Datos As DataSet) As String
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                Connexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                Command.Connection = Connexion
                Command.Connection.Open()
                Command.Transaction = Command.Connection.BeginTransaction()

                Try
                ' All existing cards are deleted inside the transaction, so after the commit only
                ' the input rows remain.
                Command.CommandText = "DELETE NORVALOR_SAP_TARJETA"
                Command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Command.Parameters.Clear()
                    Command.Parameters.Add("@CodigoTarjeta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("co_tar").ToString.Trim
                    Command.Parameters.Add("@NombreTarjeta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(CInt(i))("des_tar").ToString.Trim
                    Command.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = "VE"
                    Command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                    Command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                    Command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                    ' The currency code is fixed to the same "VE" value used as the country code,
                    ' for every card.
                    Command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = "VE"
                    Command.CommandText = "NORVALOR_POS_InsertOrUpdateTarjeta"
                    Command.CommandType = CommandType.StoredProcedure
                    Command.ExecuteNonQuery()
                Next
                ' The commit happens only after every card row succeeded. On any error, Finally
                ' closes the connection and the pending delete is rolled back.
                Command.Transaction.Commit()
                Finally
                    Command.Connection.Close()
                    Command.Connection.Dispose()
                End Try

            End If
        End If

        ' This cleanup only applies when a connection was assigned, which happens only for
        ' non-empty input.
        If Command.Connection IsNot Nothing Then
            Command.Connection.Close()
            Command.Connection.Dispose()
        End If

        Return "SUCCESSFULL"


    End Function

#End Region

#Region "Articulos"

    ''' <summary>
    ''' The full article list is read from the Profit database in one call. The adapter opens and
    ''' closes the connection around Fill, and no filter parameters are sent to the procedure.
    ''' </summary>
    <WebMethod(Description:="Obtiene los articulos de PROFIT 2K8")> _
    Function ProfitGetArticulosAll2K8() As DataSet
        Dim Connexion As New SqlClient.SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim Adaptador As New SqlClient.SqlDataAdapter
        Dim Ds As New DataSet

        Connexion.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connexion

        Command.CommandText = "NORVALOR_GET_ARTICULOS"
        Command.CommandType = CommandType.StoredProcedure
        Adaptador.SelectCommand = Command
        Adaptador.Fill(Ds)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return Ds

    End Function


#End Region

End Class
