Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Math
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Integracion Profit"

#Region "Get Data"
    ''' <summary>
    ''' Moves catalog data between a remote PROFIT REST API and the back-office SQL Server database.
    ''' The Get methods each download one resource under Globales.UrlAPIProfit and return its raw
    ''' body. A Sincronizar method receives such a catalog back as a DataSet and, in one
    ''' transaction, empties a local table and refills it from the first table's rows through a
    ''' stored procedure. The caller must turn the JSON into a DataSet between the two calls. The
    ''' Put methods post POS clients and invoices to the API as JSON and return its reply or its
    ''' error text.
    ''' </summary>
    <WebMethod(Description:="Obtiene los impuestos de PROFIT")>
    Public Function ProfitGetImpuestos() As String
        ' A new WebClient is built per call with UTF-8 set, so non-ASCII characters in a UTF-8
        ' reply decode correctly; no headers or credentials are added, so the download is a plain
        ' GET.
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            ' The path is joined by plain concatenation, so a base address ending in a slash would
            ' put a double slash before integracion.
            Dim url As String = Globales.UrlAPIProfit
            Dim urlParam As String = url & "/integracion/despacho/"
            ' DownloadString blocks until the whole body has arrived and returns it unparsed; the
            ' JSON goes back to the caller as is.
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            ' Any failure, including HTTP error statuses that WebClient raises as WebException,
            ' comes back as the exception message in place of JSON, so callers can only tell data
            ' from error text by its content.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces NORVALOR_SAP_IMPUESTOS with the taxes in Datos.Tables(0). A DataSet with no tables
    ''' or an empty first table skips all database work and still returns SUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los impuestos de PROFIT con el POS")>
    Public Function ProfitSincronizarImpuestos(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                ' One transaction is bound to the command, so the DELETE and every row either all
                ' commit, or all roll back when the connection closes in Finally after an
                ' exception.
                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                ' This runs as plain text because CommandType is still Text here; it must come
                ' before the loop, which switches the command to StoredProcedure and leaves it
                ' that way.
                command.CommandText = "DELETE NORVALOR_SAP_IMPUESTOS"
                command.ExecuteNonQuery()

                ' The Decimal counter is converted to an integer index by Rows(i); rows are
                ' written in table order.
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' tipo_imp feeds both the code and the name, and these cells are passed
                    ' without ToString, so a DBNull cell reaches the procedure as a database null
                    ' rather than as text.
                    command.Parameters.Add("@CodigoImpuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("tipo_imp")
                    command.Parameters.Add("@NombreImpuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("tipo_imp")
                    ' porc_vent goes in as a Decimal parameter; a cell that cannot be converted
                    ' fails ExecuteNonQuery and rolls back the whole sync, including the DELETE.
                    command.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("porc_vent")
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    ' usuario is defined outside these methods and stamped on every row of every
                    ' sync.
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateImpuesto"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    ' The same parameter names are added again on the next pass, so without this
                    ' Clear the command would carry duplicate parameters and the next call would
                    ' fail.
                    command.Parameters.Clear()
                Next
                ' Commit is reached only after every row succeeded; an exception from any row
                ' skips it.
                command.Transaction.Commit()
                Finally
                    ' Closing a connection with an uncommitted transaction rolls that transaction
                    ' back, and the exception then propagates to the web service caller as a
                    ' fault.
                    command.Connection.Close()
                End Try

            End If
        End If
        ' On the success path Finally has already closed the connection, so this Close has no
        ' further effect and Dispose releases it; both lines are skipped when an exception
        ' escapes.
        conn.Close()
        conn.Dispose()

        ' The same text is returned whether rows were written or the input was empty.
        Return "SUCCESSFULL"

    End Function

    <WebMethod(Description:="Obtiene las listas de precios de PROFIT")>
    Public Function ProfitGetListasPrecios() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' Price list types are read from /TipoPrecio with the same download and error handling
            ' as the tax getter.
            Dim urlParam As String = url & "/TipoPrecio"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Replaces NORVALOR_SAP_LISTAPRECIO with the price lists in Datos.Tables(0), using the same
    ''' open, delete, per-row procedure, commit sequence as the tax sync.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los impuestos de PROFIT con el POS")>
    Public Function ProfitSincronizarListaPrecios(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_LISTAPRECIO"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' Code and name pass through ToString and Trim, so a DBNull cell becomes an
                    ' empty string, and padded values such as "  01 " are stored as "01".
                    command.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_precio").ToString.Trim()
                    command.Parameters.Add("@NombreListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("des_precio").ToString.Trim()
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ' The last five fields get fixed values for every list: no base list, factor
                    ' 1, no primary currency, not blocked and sale allowed.
                    command.Parameters.Add("@CodListaBase", SqlDbType.NVarChar).Value = ""
                    command.Parameters.Add("@Factor", SqlDbType.Decimal).Value = 1
                    command.Parameters.Add("@CodMonedaPrimaria", SqlDbType.NVarChar).Value = ""
                    command.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                    command.Parameters.Add("@PermiteVenta", SqlDbType.Bit).Value = True
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateListaPrecio"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        Return "SUCCESSFULL"

    End Function


    <WebMethod(Description:="Obtiene las listas de impuestos de PROFIT")>
    Public Function ProfitGetListasImpuestos() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' This getter reads /ListaDeImpuestos.
            Dim urlParam As String = url & "/ListaDeImpuestos"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' This sync targets the same table and stored procedure as ProfitSincronizarListaPrecios and
    ''' reads co_precio and des_precio, so whichever of the two runs last decides the table's
    ''' contents.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los impuestos de PROFIT con el POS")>
    Public Function ProfitSincronizarListaImpuestos(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_LISTAPRECIO"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    command.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_precio").ToString.Trim()
                    command.Parameters.Add("@NombreListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("des_precio").ToString.Trim()
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    ' Only five parameters are sent here, without the base list, factor, currency
                    ' and status values that the price list sync passes.
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateListaPrecio"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        Return "SUCCESSFULL"

    End Function

    <WebMethod(Description:="Obtiene los bancos de PROFIT")>
    Public Function ProfitGetCuentasBancos() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' Bank accounts are read from /Cuentas.
            Dim urlParam As String = url & "/Cuentas"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces NORVALOR_SAP_CUENTABANCO with the accounts in Datos.Tables(0) in one transaction,
    ''' keyed by cod_cta and named by des_ban.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de PROFIT con el POS")>
    Public Function ProfitSincronizarCuentasBancos(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_CUENTABANCO"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    command.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("cod_cta").ToString.Trim()
                    command.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("des_ban").ToString.Trim()
                    ' The country is derived from the trimmed currency. " BS " trims to "BS" and
                    ' yields "VE", while "USD", "bs" or an empty cell yield "US", because the
                    ' comparison is case-sensitive and anything but exactly BS takes the second
                    ' branch.
                    command.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(i)("co_mone").ToString.Trim() = "BS", "VE", "US")
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ' The trimmed currency code itself is stored alongside the derived country.
                    command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_mone").ToString.Trim()
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateCuentaBanco"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        Return "SUCCESSFULL"

    End Function

    <WebMethod(Description:="Obtiene la tasa de cambio de PROFIT segun el codigo de moneda")>
    Public Function ProfitGetTasa(CodigoMoneda As String) As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' CodigoMoneda is placed into the query string as given, so a code of BS requests
            ' /Tasa?moneda=BS.
            Dim urlParam As String = url & "/Tasa?moneda=" & CodigoMoneda
            JsonString = client.DownloadString(urlParam)
            ' The rate reply is returned as raw text, and failures come back as the exception
            ' message, as in the other getters.
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Obtiene los bancos de PROFIT")>
    Public Function ProfitGetTarjetas() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' Cards are read from /Tarjeta.
            Dim urlParam As String = url & "/Tarjeta"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Replaces NORVALOR_SAP_TARJETA with the cards in Datos.Tables(0) in one transaction.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de PROFIT con el POS")>
    Public Function ProfitSincronizarTarjetas(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_TARJETA"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' co_tar and des_tar supply the trimmed code and name.
                    command.Parameters.Add("@CodigoTarjeta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_tar").ToString.Trim()
                    command.Parameters.Add("@NombreTarjeta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("des_tar").ToString.Trim()
                    ' Country and currency are both the fixed value "VE" for every card, unlike
                    ' the account sync, which derives the country from co_mone.
                    command.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = "VE"
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = "VE"
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateTarjeta"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        Return "SUCCESSFULL"

    End Function

    <WebMethod(Description:="Obtiene los bancos de PROFIT")>
    Public Function ProfitGetBancos() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' Banks are read from /Bancos.
            Dim urlParam As String = url & "/Bancos"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces NORVALOR_SAP_BANCO with the banks in Datos.Tables(0) in one transaction.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de PROFIT con el POS")>
    Public Function ProfitSincronizarBancos(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_BANCO"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' Banks are keyed by co_ban, whereas the account sync reads cod_cta; the
                    ' country is fixed to "VE" and no currency is sent.
                    command.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_ban").ToString.Trim()
                    command.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("des_ban").ToString.Trim()
                    command.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = "VE"
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    command.CommandText = "NORVALOR_POS_InsertOrUpdateBanco"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        Return "SUCCESSFULL"

    End Function


    <WebMethod(Description:="Obtiene las monedas de PROFIT")>
    Public Function ProfitGetPlanDeCuentas() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' The chart of accounts is read from /PlanDeCuenta.
            Dim urlParam As String = url & "/PlanDeCuenta"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces NORVALOR_SAP_PLANDECUENTA with the accounts in Datos.Tables(0) in one transaction.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las cuentas contables de PROFIT con el POS")>
    Public Function ProfitSincronizarPlanDeCuentas(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_PLANDECUENTA"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' co_cta_ingr_egr supplies the account code and descrip the description, both
                    ' trimmed.
                    command.Parameters.Add("@CodigoCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_cta_ingr_egr").ToString.Trim()
                    command.Parameters.Add("@DescripcionCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("descrip").ToString.Trim()
                    ' TarjetaCredito and IdFPagoSAP are sent as 0 through NVarChar parameters for
                    ' every account.
                    command.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar).Value = 0
                    command.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar).Value = 0
                    command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    command.CommandText = "NORVALOR_POS_InsertOrUpdatePlandeCuenta"
                    command.CommandType = CommandType.StoredProcedure
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        Return "SUCCESSFULL"

    End Function

    <WebMethod(Description:="Obtiene las monedas de PROFIT")>
    Public Function ProfitGetMonedas() As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Dim JsonString As String
        Dim jsonResult As Newtonsoft.Json.Linq.JObject
        Try

            Dim url As String = Globales.UrlAPIProfit
            ' Currencies are read from /Monedas.
            Dim urlParam As String = url & "/Monedas"
            JsonString = client.DownloadString(urlParam)
            Return JsonString

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces NORVALOR_SAP_MONEDA with the currencies in Datos.Tables(0), but returns row errors
    ''' as text instead of throwing.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las monedas de PROFIT con el POS")>
    Public Function ProfitSincronizarMonedas(Datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim command As New SqlCommand
        Dim da As New SqlDataAdapter

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                command.Connection = conn

                command.Connection.Open()
                command.Transaction = command.Connection.BeginTransaction()
                Try
                command.CommandText = "DELETE NORVALOR_SAP_MONEDA"
                command.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        ' Parameters are cleared at the start of each pass rather than after the
                        ' call, which has the same effect on a run where every row succeeds.
                        command.Parameters.Clear()
                        command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_mone").ToString.Trim()
                        command.Parameters.Add("@DescripcionMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("mone_des").ToString.Trim()
                        command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                        command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                        command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                        command.CommandText = "NORVALOR_POS_InsertOrUpdateMoneda"
                        command.CommandType = CommandType.StoredProcedure
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        ' A failing row returns its error text, and on the way out Finally closes
                        ' the connection before Commit. The DELETE and the earlier rows are
                        ' therefore rolled back, and the caller gets the message instead of a
                        ' fault.
                        Return ex.Message
                    End Try


                Next
                command.Transaction.Commit()
                Finally
                    command.Connection.Close()
                End Try

            End If
        End If
        conn.Close()
        conn.Dispose()

        ' Reached only when every row succeeded or there was nothing to sync.
        Return "SUCCESSFULL"

    End Function
#End Region

#Region "Put Data"
    ''' <summary>
    ''' Posts one client JSON document to /Clientes and returns the API's reply text, or on failure
    ''' the most specific error text available.
    ''' </summary>
    <WebMethod(Description:="Integra clientes del POS a PROFIT")>
    Public Function ProfitIntegrarCliente(jsonCliente As String) As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Try

            Dim url As String = Globales.UrlAPIProfit
            Dim urlParam As String = url & "/Clientes"
            Dim result As String
            ' Content-Type must be set before UploadString, which sends the string as a POST body
            ' encoded with the client's UTF-8 setting.
            client.Headers.Add("Content-Type", "application/json")
            ' jsonCliente is sent exactly as given, with no parsing or wrapping.
            result = client.UploadString(urlParam, jsonCliente)
            Return result

        Catch ex As WebException
            ' An HTTP error status still carries a response, so its body is returned instead of
            ' the generic WebException message. A timeout or an unreachable host has no response
            ' and falls back to ex.Message.
            If Not IsNothing(ex.Response) Then
                Using responseReader = New StreamReader(ex.Response.GetResponseStream())
                    Dim mensaje As String = responseReader.ReadToEnd()
                    ' An empty error body falls back to ex.Message, so a failure never comes back
                    ' as an empty string.
                    If mensaje = "" Then
                        Return ex.Message
                    Else
                        Return mensaje
                    End If
                End Using
            Else
                Return ex.Message
            End If
        Catch ex1 As Exception
            ' Any other exception returns its message text.
            If Not IsNothing(ex1.Message) Then
                Return ex1.Message
            Else
                Return ex1.Message
            End If
        End Try
    End Function

    ''' <summary>
    ''' Posts one invoice to /FacturaVenta and returns the reply text or the error text.
    ''' </summary>
    <WebMethod(Description:="Integra clientes del POS a PROFIT")>
    Public Function ProfitIntegrarFactura(jsonFactura As String) As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Dim json_parameters As New Dictionary(Of String, Object)
        Try

            Dim url As String = Globales.UrlAPIProfit
            Dim urlParam As String = url & "/FacturaVenta"
            Dim result As String
            client.Headers.Add("Content-Type", "application/json")
            ' The body is sent as a JSON array by wrapping the given text in brackets: {"n":1}
            ' becomes [{"n":1}], and a value that is already an array would end up inside another
            ' array.
            result = client.UploadString(urlParam, "[" & jsonFactura & "]")

            Return result

        Catch ex As WebException
            ' Unlike the client method, the error body is returned even when it is empty, so a
            ' failed post with no body yields an empty string.
            If Not IsNothing(ex.Response) Then
                Using responseReader = New StreamReader(ex.Response.GetResponseStream())
                    Return responseReader.ReadToEnd()
                End Using
            Else
                Return ex.Message
            End If

        Catch ex1 As Exception
            ' Non-HTTP failures, such as a malformed base address, return the exception message.
            Return ex1.Message
        End Try
    End Function
#End Region

#End Region

End Class
