' Exposes web methods that each run one stored procedure against the back-office database and
' return its result sets to the caller as a DataSet, for the ARQUEOCAJA and CIERRE data. Every
' method follows the same path: build a fresh connection from NORVALOR_BACKOFICE_ConnectionString,
' bind the caller's arguments as named procedure parameters, and let a SqlDataAdapter fill a new
' DataSet. No state survives between calls, and no method needs another to run first, so the
' client decides the call order. Two methods rename result tables by position, so their procedures
' must return a fixed number of result sets in a fixed order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web
Imports System.Drawing.Color
Imports System.Drawing.Imaging
Imports System.Drawing.Image
Imports System.Web.Security.AntiXss

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs NORVALOR_Get_ARQUEOCAJA_MovimientosNC filtered by opening code, POS seller code, charge
    ''' type and report type. All selection logic lives in the procedure, so the returned tables
    ''' keep the default names Fill gives them (Table, Table1, and so on).
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimie Notas Credito para el arqueo ")> _
    Public Function GetArqueoCaja_MovimientosNC(CodApertura As String, CodigoVendedorPOS As String, TipoCobro As String, TipoReporte As String) As DataSet

        ' The connection is never opened by hand. SqlDataAdapter.Fill opens a closed connection
        ' and closes it again when it finishes, which keeps each request from holding a connection
        ' after it returns.
        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        ' The connection string is read on every call, so a change to
        ' NORVALOR_BACKOFICE_ConnectionString takes effect on the next request without any cached
        ' state.
        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_MovimientosNC"
        SqlCmd.CommandType = CommandType.StoredProcedure

        ' Parameters are NVarChar with no declared size, so the size is taken from each value's
        ' length. A Nothing argument is stored as a null Value, not DBNull.Value, and ADO.NET then
        ' sends the parameter as not supplied. The procedure uses its own default in that case, or
        ' fails if it has none.
        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoCobro", SqlDbType.NVarChar).Value = TipoCobro
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte

        SqlCmd.CommandType = CommandType.StoredProcedure
        ' Only a SelectCommand is set, so the adapter can read but has no commands to write
        ' changes back to the database.
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        ' The DataSet is serialized to XML by the web service runtime, so callers receive every
        ' table and column the procedure produced.
        Return SqlDs

    End Function

    ''' <summary>
    ''' Differs from the other lookups by passing two charge types, TipoCobro and TipoCobro2, to
    ''' NORVALOR_Get_ARQUEOCAJA_Vueltos. Both are sent even when equal, so any combining or
    ''' comparing of them is done by the procedure.
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimientos de los sobrantes para el arqueo ")>
    Public Function GetArqueoCaja_Vueltos(CodApertura As String, CodigoVendedorPOS As String, TipoCobro As String, TipoCobro2 As String, TipoReporte As String) As DataSet

        ' Like every method here, it creates its own connection, command, adapter and DataSet, so
        ' concurrent web requests share no ADO.NET objects.
        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_Vueltos"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoCobro", SqlDbType.NVarChar).Value = TipoCobro
        SqlCmd.Parameters.Add("@TipoCobro2", SqlDbType.NVarChar).Value = TipoCobro2
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Replaces the charge-type filter with a currency type (TipoMoneda). The client picks the
    ''' currency per call, so showing several currencies means one request per value.
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimientos del efectivo y efectivo OM para el arqueo ")>
    Public Function GetArqueoCaja_Vueltos_Efectivo_EOM(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String, TipoMoneda As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_Vueltos_Efectivo_EOM"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        ' TipoMoneda is passed through as text. Any check that it is a known currency happens in
        ' the procedure, not here.
        SqlCmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Queries NORVALOR_Get_ARQUEOCAJA_FondoCaja with the common three filters (opening, seller,
    ''' report type). The attribute text is shared with other methods, so the procedure name is the
    ''' reliable guide to what comes back.
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimientos del efectivo y efectivo OM para el arqueo ")>
    Public Function GetArqueoCaja_FondoDeCaja(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_FondoCaja"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Calls NORVALOR_Get_ARQUEOCAJA_Egresos with opening, seller and report type. The result shape
    ''' is whatever the procedure defines, since no table is renamed.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo por vendedor")>
    Public Function GetArqueoCaja_Egresos(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_Egresos"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Fetches rows from NORVALOR_Get_ARQUEOCAJA_Reintegros using the same three string filters as
    ''' the other single-procedure lookups.
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimientos de reintegros para el arqueo ")>
    Public Function GetArqueoCaja_Reintegros(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_Reintegros"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Uses NORVALOR_Get_ARQUEOCAJA_EgresosNC, a separate procedure from GetArqueoCaja_Egresos,
    ''' with an identical parameter list. Clients wanting both sets call both methods.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo Egresos Reintegro por Pago Nc")>
    Public Function GetArqueoCaja_EgresosNC(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_EgresosNC"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Reads from NORVALOR_Get_ARQUEOCAJA_AnticiposGenerados. Apart from the procedure name, the
    ''' code is the same as the other three-parameter lookups.
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimientos del efectivo y efectivo OM para el arqueo ")>
    Public Function GetArqueoCaja_AnticiposGenerados(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_AnticiposGenerados"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Targets NORVALOR_Get_ARQUEOCAJA_FACTURACREDITO. Stored-procedure names are matched without
    ''' regard to case under the usual SQL Server collations, so the upper-case spelling still
    ''' resolves.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo de Facturas a Credito")>
    Public Function GetArqueoCaja_FacturaCredito(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_FACTURACREDITO"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Calls NORVALOR_Get_ARQUEOCAJA_TotalesOM. Unlike its siblings, the method name lacks the
    ''' GetArqueoCaja_ prefix, so clients must call it as GetTotales_OM.
    ''' </summary>
    <WebMethod(Description:="Obtiene los movimientos del efectivo y efectivo OM para el arqueo ")>
    Public Function GetTotales_OM(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_TotalesOM"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Returns the result sets of NORVALOR_Get_ARQUEOCAJA_PasesaBoveda. Note that the procedure
    ''' name spells the word differently from the method name.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo Egresos Reintegro por Pago Nc")>
    Public Function GetArqueoCaja_PaseBoveda(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_PasesaBoveda"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Wraps NORVALOR_Get_ARQUEOCAJA_IGTF with the standard opening, seller and report-type filters
    ''' and no post-processing of the rows.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo Egresos Reintegro por Pago Nc")>
    Public Function GetArqueoCaja_IGTF(CodApertura As String, CodigoVendedorPOS As String, TipoReporte As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_IGTF"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        Return SqlDs

    End Function

    ''' <summary>
    ''' Takes only the opening code, with no seller or report filter, and calls
    ''' NORVALOR_CIERRE_StructuraTablas.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con almacenes aignados a una caja")>
    Public Function GetStructuraTablasCierre(CodApertura As String) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_CIERRE_StructuraTablas"
        SqlCmd.CommandType = CommandType.StoredProcedure

        ' With a single parameter, a Nothing CodApertura leaves the procedure with no filter value
        ' at all. What it returns then depends entirely on its default.
        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        ' Tables are renamed by position, so the procedure must return at least three result sets
        ' in this order. With fewer, Tables(2) throws and the call fails after the query has
        ' already run. Any extra sets keep their default names.
        SqlDs.Tables(0).TableName = "Arqueo"
        SqlDs.Tables(1).TableName = "Apertura"
        SqlDs.Tables(2).TableName = "Cierre"

        ' Fill has already returned the connection to the closed state it found it in, so Close
        ' does nothing more here. Dispose releases the connection object before the method
        ' returns.
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()

        Return SqlDs

    End Function

    ''' <summary>
    ''' Reads the combined per-seller data in one round trip. An integer Orden is passed together
    ''' with the opening and seller codes.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo por vendedor")>
    Public Function GetArqueoCaja_MontosporVendedor(CodApertura As String, CodigoVendedorPOS As String, Orden As Integer) As DataSet

        Dim NORVALORConnection As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim SqlDs As New DataSet

        NORVALORConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = NORVALORConnection
        '---------- Parameters ------------
        SqlCmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_MontosporVendedor"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        ' Orden is sent as Int, the only non-text parameter in this file, so the procedure
        ' receives a number rather than a string to parse.
        SqlCmd.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden

        SqlCmd.CommandType = CommandType.StoredProcedure
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(SqlDs)

        ' Nine result sets are labeled by position, so the procedure must return at least nine, in
        ' exactly this order. If it returns fewer, Tables(n) throws. If it reorders them, the data
        ' is mislabeled with no error, because names are assigned without checking content.
        ' Callers look these tables up by name, so renaming one here breaks them.
        SqlDs.Tables(0).TableName = "Montos"
        SqlDs.Tables(1).TableName = "Contadores"
        SqlDs.Tables(2).TableName = "Egresos"
        SqlDs.Tables(3).TableName = "NCreditos"
        SqlDs.Tables(4).TableName = "Vueltos"
        SqlDs.Tables(5).TableName = "Boveda"
        SqlDs.Tables(6).TableName = "Anticipos"
        SqlDs.Tables(7).TableName = "FondoDeCaja"
        SqlDs.Tables(8).TableName = "Reintegros"

        Return SqlDs

    End Function

End Class
