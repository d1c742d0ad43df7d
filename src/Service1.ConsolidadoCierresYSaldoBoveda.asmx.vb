Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Data.Common

Imports System.Web.Script.Serialization
Imports System.Xml.Serialization
Imports System.Web

Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "CONSULTAS POS"

    ''' <summary>
    ''' Inserts one register closing into the consolidated database from row 0 of DatosCierre,
    ''' tagged with the caller's branch. A closing already recorded for the same NroCierre, CodCaja,
    ''' CodApertura and IDSucursal returns "SUCCESSFULL" without a second insert. The existence
    ''' check sits outside the Try, so its failures, or an empty DatosCierre, reach the caller as
    ''' exceptions.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function NORVALORCierreDeCajaConsolidado(DatosCierre As DataTable, IDSucursal As String, Sucursal As String) As String

        ' The key values are read from the DataTable row before the Try, so a missing column here
        ' throws to the caller. After this point, such errors are returned as text.
        If GetCierreExisteConsolidado(DatosCierre.Rows(0).Item("NroCierre"), DatosCierre.Rows(0).Item("CodCaja"), DatosCierre.Rows(0).Item("CodApertura"), IDSucursal) = True Then
            Return "SUCCESSFULL"
        Else
            Dim con As New SqlConnection
            Dim cmd As New SqlCommand

            Try
                ' Globales. only qualifies where the connection string lives. It is the same
                ' back-office database used by the other consolidated methods.
                con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = con
                cmd.CommandText = "sp_NORVALOR_CIERRE_Insert_Consolidado"
                cmd.CommandType = System.Data.CommandType.StoredProcedure

                ' Each parameter is filled from the same-named column of row 0. A column missing
                ' from DatosCierre makes Item throw, which the Catch turns into returned text.
                cmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("NroCierre")
                cmd.Parameters.Add("@FechaCierre", SqlDbType.Date).Value = DatosCierre.Rows(0).Item("FechaCierre")
                cmd.Parameters.Add("@Facturas", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("Facturas")
                cmd.Parameters.Add("@Notas", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("Notas")
                cmd.Parameters.Add("@Efectivo", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Efectivo")
                cmd.Parameters.Add("@Cheque", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Cheque")
                cmd.Parameters.Add("@Debito", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Debito")
                cmd.Parameters.Add("@Credito", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Credito")
                cmd.Parameters.Add("@TALim", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TALim")
                cmd.Parameters.Add("@TiAlim", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TiAlim")
                cmd.Parameters.Add("@Transferencia", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Transferencia")
                cmd.Parameters.Add("@NC", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("NC")
                cmd.Parameters.Add("@Egresos", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Egresos")
                cmd.Parameters.Add("@Retenciones", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Retenciones")
                cmd.Parameters.Add("@Total", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Total")

                ' The totals come in three parallel groups, unsuffixed, suffix 1 and suffix 2.
                ' Each group has the same fields, and each maps to the same-named column.
                cmd.Parameters.Add("@Efectivo1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Efectivo1")
                cmd.Parameters.Add("@Cheque1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Cheque1")
                cmd.Parameters.Add("@Debito1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Debito1")
                cmd.Parameters.Add("@Credito1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Credito1")
                cmd.Parameters.Add("@TALim1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TALim1")
                cmd.Parameters.Add("@TiAlim1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TiAlim1")
                cmd.Parameters.Add("@Transferencia1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Transferencia1")
                cmd.Parameters.Add("@NC1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("NC1")
                cmd.Parameters.Add("@Egresos1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Egresos1")
                cmd.Parameters.Add("@Retenciones1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Retenciones1")
                cmd.Parameters.Add("@Total1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Total1")

                cmd.Parameters.Add("@Efectivo2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Efectivo2")
                cmd.Parameters.Add("@Cheque2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Cheque2")
                cmd.Parameters.Add("@Debito2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Debito2")
                cmd.Parameters.Add("@Credito2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Credito2")
                cmd.Parameters.Add("@TALim2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TALim2")
                cmd.Parameters.Add("@TiAlim2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TiAlim2")
                cmd.Parameters.Add("@Transferencia2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Transferencia2")
                cmd.Parameters.Add("@NC2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("NC2")
                cmd.Parameters.Add("@Egresos2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Egresos2")
                cmd.Parameters.Add("@Retenciones2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Retenciones2")
                cmd.Parameters.Add("@Total2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("Total2")
                ' TotalCierre is taken as sent and is not recomputed from the three groups here.
                cmd.Parameters.Add("@TotalCierre", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TotalCierre")
                cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("Comentario")
                cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("CodCaja")
                cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("CodApertura")
                cmd.Parameters.Add("@NcorteZ", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("NCorteZ")
                cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = DatosCierre.Rows(0).Item("CodVendedorPOS")
                cmd.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TotalPagoNotaCredito")
                cmd.Parameters.Add("@TotalPagoNotaCredito1", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TotalPagoNotaCredito1")
                cmd.Parameters.Add("@TotalPagoNotaCredito2", SqlDbType.Decimal).Value = DatosCierre.Rows(0).Item("TotalPagoNotaCredito2")
                cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
                cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

                cmd.Connection.Open()
                ' The affected row count is ignored. Any execution that does not throw counts as
                ' success, unlike the update methods, which check for rows > 0.
                cmd.ExecuteNonQuery()

                Return "SUCCESSFULL"


            Catch ex As Exception
                ' Errors, including missing columns, come back as the error text instead of an
                ' exception.
                Return Err.Description
            Finally
                con.Close()
                con.Dispose()
            End Try
        End If

    End Function

    ''' <summary>
    ''' Takes no parameters and returns every result set of PORTAL_SALDO_DISPONIBLE_BOVEDA under
    ''' default table names.
    ''' </summary>
    <WebMethod(Description:="Devuelve el saldo disponible de la boveda por POS")>
    Public Function GetSaldoDisponibleBovedaPOS() As System.Data.DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dap As SqlDataAdapter
        Dim ds As DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "PORTAL_SALDO_DISPONIBLE_BOVEDA"
        cmd.CommandType = CommandType.StoredProcedure

        dap = New SqlDataAdapter
        dap.SelectCommand = cmd
        ds = New DataSet
        dap.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Looks up the vault balance for one register type and currency, passing both the codes and
    ''' the descriptions to the procedure. The first table is renamed "HDR" so that callers can read
    ''' it by name. This requires the procedure to return at least one result set, or Tables(0)
    ''' throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Saldo Disponible by Codigo")>
    Public Function GetTablasSaldoDisponibleByCodigoConsolidado(CodigoTipoCaja As String, TipoCaja As String, CodigoMoneda As String, TipoMoneda As String) As System.Data.DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim dap As SqlDataAdapter
        Dim ds As DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_SALDODISPONIBLE_SelectConsolidado"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
        cmd.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
        cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda
        cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda

        dap = New SqlDataAdapter
        dap.SelectCommand = cmd
        ds = New DataSet
        dap.Fill(ds)

        ' Only the first table is renamed; any later tables keep their default names.
        ds.Tables(0).TableName = "HDR"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Writes one vault balance row for a register type and currency, tagged with the caller's
    ''' branch. The result follows the affected row count, and exceptions come back as text.
    ''' </summary>
    <WebMethod(Description:="Se realiza update al saldo de la boveda")>
    Public Function NORVALORUpdateSaldoBoveda(CodigoTipoCaja As String, TipoCaja As String, CodigoMoneda As String, TipoMoneda As String,
                                   MontoApertura As Decimal, SaldoDisponible As Decimal, FechaCreacion As Date, FechaModificacion As Date, usuario As String, IDSucursal As String, Sucursal As String) As String
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "sp_NORVALOR_Update_Saldo_Boveda_Consolidado"
            cmd.CommandType = System.Data.CommandType.StoredProcedure

            cmd.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            cmd.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
            cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda
            cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            cmd.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = MontoApertura
            cmd.Parameters.Add("@SaldoDisponible", SqlDbType.Decimal).Value = SaldoDisponible
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
            cmd.Parameters.Add("@usuario", SqlDbType.NVarChar).Value = usuario
            ' This flag is sent as True on every call. The parameter is matched by name, so its
            ' spelling must stay as the procedure declares it.
            cmd.Parameters.Add("@EviadoASAP", SqlDbType.Bit).Value = True
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
            cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

            cmd.Connection.Open()
            ' 0 affected rows, or -1 under SET NOCOUNT ON, gives "UNSUCCESSFULL".
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return Err.Description
        Finally
            con.Close()
            con.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Marks the balance row for CodigoTipoCaja and CodigoMoneda as sent to SAP. It returns
    ''' "SUCCESSFULL" when rows changed, "UNSUCCESSFULL" when none matched, and the exception
    ''' message on failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza Saldo Disponible A SAP Consolidado")>
    Public Function UpdateSaldoDispEnviadoASAPConsolidado(CodigoTipoCaja As String, CodigoMoneda As String) As String
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "NORVALOR_UpdateSaldoDispEnviadoASAPConsolidado"
            cmd.CommandType = System.Data.CommandType.StoredProcedure

            cmd.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda

            cmd.Connection.Open()
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            con.Close()
            con.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns every result set of the voucher-header procedure without parameters, under default
    ''' table names.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de VALESHDR")>
    Public Function GetValesHDRConsolidado() As System.Data.DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim dap As SqlDataAdapter
        Dim ds As DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_VALESHDR_Consolidado"
        cmd.CommandType = CommandType.StoredProcedure


        dap = New SqlDataAdapter
        dap.SelectCommand = cmd
        ds = New DataSet
        dap.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Loads one voucher by NroVale, CodTransaccion and the EnviadoASAP flag. The first two result
    ''' sets are renamed "HDR" and "LINE" for callers that read them by name.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura total")>
    Public Function GetTablasValesByCodigoConsolidado(NroVale As String, CodTransaccion As Integer, EnviadoASAP As Boolean) As System.Data.DataSet
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim dap As SqlDataAdapter
        Dim ds As DataSet

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_VALES_SelectRowConsolidado"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale
        cmd.Parameters.Add("@CodTransaccion", SqlDbType.Int).Value = CodTransaccion
        cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP

        dap = New SqlDataAdapter
        dap.SelectCommand = cmd
        ds = New DataSet
        dap.Fill(ds)

        ' The procedure must return at least two result sets; with fewer, Tables(1) throws
        ' IndexOutOfRangeException before the DataSet is returned.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

#End Region

End Class
