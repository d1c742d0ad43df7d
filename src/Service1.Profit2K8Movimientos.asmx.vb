' Records a POS collection line in the ERP's cash-box or bank-account movements through stored
' procedures, then applies the same amount to that box's or account's balance. Both functions
' follow the same path on the caller's SqlCommand: clear parameters, bind one full parameter set,
' run the insert procedure, clear again, bind code and amount, run the balance procedure, clear,
' and return "SUCCESSFULL". Most values are fixed constants; only a few come from the DataRow or
' the arguments. If the ComentarioUSD column is empty, the movement is in BS at rate 1 using
' Monto; otherwise it is in US$ using MontoUsd and TasaUSD. There is no error handling, so a
' failure in the balance call leaves the inserted movement to whatever transaction the caller
' attached to the command.
#Region "Imports"

Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Data.SqlClient

Imports System.Web.HttpContext
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports System.Web.UI.Page ' si da error agrege una referencia
Imports System.Web.HttpServerUtility
Imports WSPOS.klsConexionSQL

Imports WSPOS.clsFunciones
Imports WSPOS.clsFP
Imports WSPOS.ProfitDLL

Imports REALLib
Imports System.EnterpriseServices
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports WSPOS.klsConfiguracionSistema
Imports WSPOS.clsContifico
Imports WSPOS.CLS
Imports WSPOS.klsPedimento

Imports System.Web.UI
Imports System.Security.Cryptography.X509Certificates

Imports System.Data.OracleClient

#End Region

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    '201904002051
    Public Function ProfitIntegrarMovimientoCaja2K8(ByRef Connexion As SqlConnection,
                                           ByRef Command As SqlCommand, CobroLine As DataRow,
                                           FactNum As Integer, CobNum As Integer, movNum As Integer) As String


        ' The command is shared with the caller, so parameters from earlier calls are removed
        ' first. Only the set below then reaches NORVALOR_INTEGRAR_MOV_CAJA.
        Command.Parameters.Clear()

        Dim FP As String = CobroLine.Item("FormaPagoERP")
        ' The row's ERP payment form is converted to the code written to forma_pag. That code also
        ' decides which column supplies banc_tarj below.
        Dim TipoFPeProfit As String = ObtenerFormadePagoProfit2K8(FP, "CAJAS")
        Dim bancoTransferencia As String = ""

        ' For example, "CH" takes CodigoBancoFPago and "TJ" takes CodigoTarjeta. "EF" and any
        ' other code leave banc_tarj as an empty string.
        Select Case TipoFPeProfit
            Case "CH"
                bancoTransferencia = CobroLine.Item("CodigoBancoFPago")
            Case "EF"
            Case "TJ"
                bancoTransferencia = CobroLine.Item("CodigoTarjeta")
            Case Else
        End Select

        Command.Parameters.Add("@mov_num", SqlDbType.Int).Value = movNum
        Command.Parameters.Add("@codigo", SqlDbType.Char).Value = CobroLine.Item("CodigoCajaERP")
        Command.Parameters.Add("@dep_num", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@reng_num", SqlDbType.Int).Value = 0

        Command.Parameters.Add("@mov_afec", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@mon_dep", SqlDbType.Decimal).Value = 0

        Command.Parameters.Add("@origen", SqlDbType.Char).Value = "COB"
        Command.Parameters.Add("@tipo_op", SqlDbType.Char).Value = "I"
        Command.Parameters.Add("@forma_pag", SqlDbType.Char).Value = TipoFPeProfit
        ' The cash movement is dated from the row's Fecha. The bank movement further down uses the
        ' current time instead.
        Command.Parameters.Add("@fecha", SqlDbType.SmallDateTime).Value = CobroLine.Item("Fecha")
        Command.Parameters.Add("@doc_num", SqlDbType.Char).Value = CobroLine.Item("NTransaccion")
        ' The description carries both the invoice and the collection number, e.g. "Factura: 120
        ' Cobro: 45".
        Command.Parameters.Add("@descrip", SqlDbType.VarChar).Value = String.Format("Factura: {0} Cobro: {1}", FactNum, CobNum)

        Command.Parameters.Add("@monto_d", SqlDbType.Decimal).Value = 0
        ' IIf evaluates both branches before choosing, so the row must have both Monto and
        ' MontoUsd columns even when only one is used.
        Command.Parameters.Add("@monto_h", SqlDbType.Decimal).Value = IIf(CobroLine.Item("ComentarioUSD") = "", CobroLine.Item("Monto"), CobroLine.Item("MontoUsd"))

        Command.Parameters.Add("@cta_egre", SqlDbType.Char).Value = "ACC-01"
        Command.Parameters.Add("@cob_pag", SqlDbType.Int).Value = CobNum
        Command.Parameters.Add("@ori_dep", SqlDbType.Bit).Value = True
        Command.Parameters.Add("@dep_con", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@banc_tarj", SqlDbType.Char).Value = bancoTransferencia

        Command.Parameters.Add("@cod_ingben", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fecha_che", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@feccom", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@numcom", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""

        Command.Parameters.Add("@moneda", SqlDbType.Char).Value = IIf(CobroLine.Item("ComentarioUSD") = "", "BS", "US$")
        ' For example, if ComentarioUSD is non-empty and TasaUSD is 36.5, the movement is sent as
        ' US$ at rate 36.5 with MontoUsd as the amount. If ComentarioUSD is empty, it is sent as
        ' BS at rate 1 with Monto.
        Command.Parameters.Add("@tasa", SqlDbType.Decimal).Value = IIf(CobroLine.Item("ComentarioUSD") = "", 1, CobroLine.Item("TasaUSD"))

        Command.Parameters.Add("@co_us_in", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@fe_us_in", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@co_us_mo", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fe_us_mo", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@co_us_el", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fe_us_el", SqlDbType.DateTime).Value = Date.Now

        Command.Parameters.Add("@revisado", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@trasnfe", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@co_sucu", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@anulado", SqlDbType.Bit).Value = False
        ' num_turno and movt_gen are constants. They are not derived from the row or the
        ' arguments.
        Command.Parameters.Add("@num_turno", SqlDbType.Int).Value = 1044
        Command.Parameters.Add("@movt_ori", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@movt_gen", SqlDbType.Int).Value = 62199
        Command.Parameters.Add("@tracaja", SqlDbType.Bit).Value = True
        Command.Parameters.Add("@operador", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@clave", SqlDbType.Char).Value = ""

        Command.Parameters.Add("@moneda2", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@tasa2", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@aux02", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo1", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo2", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo3", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo4", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@doc_sel", SqlDbType.Bit).Value = 0

        ' The command runs only through Command, so it must already be bound to an open
        ' connection.
        Command.CommandText = "NORVALOR_INTEGRAR_MOV_CAJA"
        Command.CommandType = CommandType.StoredProcedure
        Command.ExecuteNonQuery()

        'actaulizo monto caja
        Command.Parameters.Clear()
        ' CommandType is still StoredProcedure from the previous call, so only the text and
        ' parameters change here.
        Command.CommandText = "NORVALOR_UPDATE_SALDO_CAJA"
        Command.Parameters.Add("@cod_caja", SqlDbType.Char).Value = CobroLine.Item("CodigoCajaERP")
        ' The amount follows the same currency rule as monto_h, so the cash balance moves by
        ' exactly the amount recorded in the movement.
        Command.Parameters.Add("@monto", SqlDbType.Decimal).Value = IIf(CobroLine.Item("ComentarioUSD") = "", CobroLine.Item("Monto"), CobroLine.Item("MontoUsd"))
        Command.ExecuteNonQuery()

        ' Parameters are cleared so the caller gets the command back with nothing bound.
        Command.Parameters.Clear()

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Posts the collection as a deposit in the bank account from CodigoCuentaBancaria, then
    ''' updates that account's balance, following the same clear/bind/execute sequence as the cash
    ''' version.
    ''' </summary>
    Public Function ProfitIntegrarMovimientoBanco2K8(ByRef Connexion As SqlConnection,
                                                     ByRef Command As SqlCommand,
                                                     CobroLine As DataRow,
                                                     FactNum As Integer,
                                                     CobNum As Integer, movNum As Integer) As String

        ' Clearing first keeps parameters from a previous cash or bank call from being sent to
        ' NORVALOR_INTEGRAR_MOV_BAN.
        Command.Parameters.Clear()

        Command.Parameters.Add("@mov_num", SqlDbType.Int).Value = movNum
        Command.Parameters.Add("@codigo", SqlDbType.Char).Value = CobroLine.Item("CodigoCuentaBancaria")
        Command.Parameters.Add("@dep_num", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@reng_num", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@origen", SqlDbType.Char).Value = "COB"
        ' Unlike the cash movement, this one is of type "DP" and has no payment form. Its date is
        ' the current time, not the row's Fecha.
        Command.Parameters.Add("@tipo_op", SqlDbType.Char).Value = "DP"
        Command.Parameters.Add("@forma_pag", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fecha", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@doc_num", SqlDbType.Char).Value = CobroLine.Item("NTransaccion")
        ' Only the collection number goes into the description; FactNum is not used in this
        ' method.
        Command.Parameters.Add("@descrip", SqlDbType.VarChar).Value = String.Format("Cobro: {0}", CobNum)

        Command.Parameters.Add("@monto_d", SqlDbType.Decimal).Value = 0
        ' Same currency rule as the cash movement. IIf reads both Monto and MontoUsd, so both
        ' columns must exist in the row.
        Command.Parameters.Add("@monto_h", SqlDbType.Decimal).Value =
            IIf(CobroLine.Item("ComentarioUSD") = "", CobroLine.Item("Monto"), CobroLine.Item("MontoUsd"))
        ' This parameter set differs from the cash one: idb, fec_con, COMISIONTV and IMPUESTOTV
        ' are added here, while mov_afec, mon_dep, num_turno and the turn fields are left out. The
        ' two lists must match their own procedures.
        Command.Parameters.Add("@idb", SqlDbType.Decimal).Value = 0

        Command.Parameters.Add("@cta_egre", SqlDbType.Char).Value = "ACC-01"
        Command.Parameters.Add("@cob_pag", SqlDbType.Int).Value = CobNum
        Command.Parameters.Add("@ori_dep", SqlDbType.Bit).Value = True

        Command.Parameters.Add("@dep_con", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@fec_con", SqlDbType.SmallDateTime).Value = Date.Now

        ' No bank or card code is sent for a bank deposit, regardless of the payment form.
        Command.Parameters.Add("@banc_tarj", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@cod_ingben", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fecha_che", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@feccom", SqlDbType.SmallDateTime).Value = Date.Now
        Command.Parameters.Add("@numcom", SqlDbType.Int).Value = 0
        Command.Parameters.Add("@dis_cen", SqlDbType.Text).Value = ""

        Command.Parameters.Add("@moneda", SqlDbType.Char).Value = IIf(CobroLine.Item("ComentarioUSD") = "", "BS", "US$")
        ' As in the cash movement, an empty ComentarioUSD gives BS at rate 1; otherwise it gives
        ' US$ at the row's TasaUSD.
        Command.Parameters.Add("@tasa", SqlDbType.Decimal).Value = IIf(CobroLine.Item("ComentarioUSD") = "", 1, CobroLine.Item("TasaUSD"))

        Command.Parameters.Add("@co_us_in", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@fe_us_in", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@co_us_mo", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fe_us_mo", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@co_us_el", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@fe_us_el", SqlDbType.DateTime).Value = Date.Now
        Command.Parameters.Add("@revisado", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@trasnfe", SqlDbType.Char).Value = ""
        Command.Parameters.Add("@co_sucu", SqlDbType.Char).Value = "001"
        Command.Parameters.Add("@anulado", SqlDbType.Bit).Value = False
        Command.Parameters.Add("@COMISIONTV", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@IMPUESTOTV", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@moneda2", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@tasa2", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@aux01", SqlDbType.Decimal).Value = 0
        Command.Parameters.Add("@aux02", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo1", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo2", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo3", SqlDbType.VarChar).Value = ""
        Command.Parameters.Add("@campo4", SqlDbType.VarChar).Value = ""


        ' Setting CommandType here also covers the balance call that follows. That call changes
        ' only CommandText and parameters.
        Command.CommandText = "NORVALOR_INTEGRAR_MOV_BAN"
        Command.CommandType = CommandType.StoredProcedure
        Command.ExecuteNonQuery()

        Command.Parameters.Clear()

        ' The account is identified by the same CodigoCuentaBancaria used for the movement, so the
        ' balance and the movement refer to one account.
        Command.CommandText = "NORVALOR_UPDATE_SALDO_CUENTA_BANCO"
        Command.Parameters.Add("@cod_cta", SqlDbType.Char).Value = CobroLine.Item("CodigoCuentaBancaria")
        Command.Parameters.Add("@monto", SqlDbType.Decimal).Value =
            IIf(CobroLine.Item("ComentarioUSD") = "", CobroLine.Item("Monto"), CobroLine.Item("MontoUsd"))
        Command.ExecuteNonQuery()


        ' Parameters are cleared so the next integration call on this shared command starts empty.
        Command.Parameters.Clear()

        Return "SUCCESSFULL"
    End Function

End Class
