Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OracleClient

Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Web.HttpContext
Imports System.Web.HttpApplication
Imports System.Security.Cryptography
Imports WSPOS.Utilities

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Reads bank accounts from the Profit database by running NORVALOR_GET_CUENTAS_BANCOS and
    ''' returns every result set as a table of the DataSet. ProfitSincronizarCuentasBancos2K8
    ''' expects num_cta, cod_cta, des_ban, moneda and co_banco in the first table it receives.
    ''' </summary>
    <WebMethod(Description:="Obtiene los precios de PROFIT 2K8")>
    Public Function ProfitGetCuentasBancos2K8() As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_CUENTAS_BANCOS"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        ' Fill opens the still-closed connection itself and closes it again when it finishes, so
        ' no explicit Open is needed before it.
        da.Fill(ds)

        ' Close has no effect on the connection Fill already closed; Dispose then releases it.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


#Region "PRECIOS PROFIT"
    ''' <summary>
    ''' Replaces the whole POS bank-account table with the rows of Datos' first table inside one
    ''' transaction. All rows are deleted, then each row goes through
    ''' NORVALOR_POS_InsertOrUpdateCuentaBanco. On any error the transaction is never committed and
    ''' the exception is rethrown to the caller. A DataSet with no tables or no rows changes nothing
    ''' and still returns SUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de PROFIT con el POS")>
    Public Function ProfitSincronizarCuentasBancos2K8(ByVal Datos As DataSet) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection()
        Dim cmd As New SqlCommand

        ' Both checks guard the delete below: with no rows the existing accounts are kept rather
        ' than wiped.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = NORVALOR_BACKOFICE_Connection
                cmd.Connection.Open()
                ' The delete and every insert share this transaction, so a failure on any row
                ' leaves the old accounts in place once the connection closes without a commit.
                Dim Transaccion As SqlTransaction = cmd.Connection.BeginTransaction()
                cmd.Transaction = Transaccion
                Try

                ' The table is emptied first so accounts no longer present in the incoming data
                ' disappear from the POS.
                cmd.CommandText = "DELETE NORVALOR_SAP_CUENTABANCO"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Dim CodigoCuenta As String = Datos.Tables(0).Rows(i)("num_cta").ToString.Trim
                    cmd.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("cod_cta").ToString.Trim
                    ' The display name is the bank description followed by the last six characters
                    ' of the account number in parentheses. For example, des_ban "Alfa" and
                    ' num_cta "01021234567890" give "Alfa (567890)". A number shorter than six
                    ' characters, such as "1234", makes Math.Max pick start 0 and keeps it whole:
                    ' "Alfa (1234)".
                    cmd.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = String.Format("{0} ({1})", Datos.Tables(0).Rows(i)("des_ban").ToString.Trim, CodigoCuenta.Substring(Math.Max(0, CodigoCuenta.Length - 6)))
                    ' Currency BS maps to country VE; every other currency, including an empty
                    ' one, maps to US.
                    cmd.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(i)("moneda").ToString.Trim = "BS", "VE", "US")
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario

                    cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("moneda").ToString.Trim
                    cmd.Parameters.Add("@CodigoBancoInt", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_banco").ToString.Trim
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateCuentaBanco"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    ' Parameters are added fresh on every row, so clearing here keeps the next row
                    ' from adding duplicate names to the same command.
                    cmd.Parameters.Clear()
                Next
                Transaccion.Commit()
                Catch
                    cmd.Connection.Close()
                    cmd.Connection.Dispose()
                    Throw
                End Try
            End If
        End If

        ' Closes the connection opened above; when the guards skipped the work, cmd.Connection was
        ' never assigned and this block is skipped.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Same read pattern as ProfitGetCuentasBancos2K8, running NORVALOR_GET_PRECIOS with no filter
    ''' and returning all its result sets.
    ''' </summary>
    <WebMethod(Description:="Obtiene los precios de PROFIT 2K8")>
    Public Function ProfitGetPrecios2K8() As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_PRECIOS"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Like ProfitGetPrecios2K8, but passes a cutoff date to NORVALOR_GET_PRECIOS_TRANS.
    ''' </summary>
    <WebMethod(Description:="Obtiene los precios de PROFIT 2K8")>
    Public Function ProfitGetPrecios2K8Transaccional(ByVal DiasAnteriores As Integer) As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_PRECIOS_TRANS"
        ' The cutoff is today plus DiasAnteriores days, so a negative number looks back: -7 on the
        ' 10th of a month gives the 3rd. A positive value moves the date into the future.
        cmd.Parameters.Add("@FechaMinima", SqlDbType.Date).Value = Date.Today.AddDays(DiasAnteriores)
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Pushes prices into the POS for price list 01, with one stored-procedure call per row and no
    ''' transaction. Each row carries five USD prices that include tax. Each price is reduced to its
    ''' pre-tax value, then sent both in USD and converted with the dollar rate from the POS
    ''' parameters. An error stops the loop and is returned as text rather than thrown.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function ProfitSincronizarPrecios2K8(ByVal Datos As DataSet) As String
        ' The rate comes from the first row of table 0, and the warehouse code from the first row
        ' of table 1, of GetParametrizacionSelectAll; each line calls it separately. These reads
        ' sit outside the Try, so an empty table there raises an exception to the caller before
        ' any row is written.
        Dim TasaDolar As Decimal = GetParametrizacionSelectAll().Tables(0).Rows(0)("TasaDolar")
        Dim CodigoAlmacen As String = GetParametrizacionSelectAll().Tables(1).Rows(0)("CodigoAlmacen")

        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection()
        Dim cmd As New SqlCommand
        NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = NORVALOR_BACKOFICE_Connection

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cmd.Connection.Open()
                Try
                    ' Command text and type are set once because every row calls the same
                    ' procedure; only the parameters change per row.
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPreciosProfit2K8"
                    cmd.CommandType = CommandType.StoredProcedure

                    For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1
                        ' Clearing at the top of the loop keeps each row's parameter set to
                        ' exactly the names added below.
                        cmd.Parameters.Clear()
                        ' Dividing by 1 plus porc_vent over 100 removes the tax from the price.
                        ' For example, PrecioUSD1 116 with porc_vent 16 gives 116 / 1.16 = 100.
                        Dim Precio1 As Decimal = Datos.Tables(0).Rows(i)("PrecioUSD1") / (1 + (Datos.Tables(0).Rows(i)("porc_vent") / 100))
                        Dim Precio2 As Decimal = Datos.Tables(0).Rows(i)("PrecioUSD2") / (1 + (Datos.Tables(0).Rows(i)("porc_vent") / 100))
                        Dim Precio3 As Decimal = Datos.Tables(0).Rows(i)("PrecioUSD3") / (1 + (Datos.Tables(0).Rows(i)("porc_vent") / 100))
                        Dim Precio4 As Decimal = Datos.Tables(0).Rows(i)("PrecioUSD4") / (1 + (Datos.Tables(0).Rows(i)("porc_vent") / 100))
                        Dim Precio5 As Decimal = Datos.Tables(0).Rows(i)("PrecioUSD5") / (1 + (Datos.Tables(0).Rows(i)("porc_vent") / 100))

                        cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = "01"
                        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_art").ToString.Trim
                        ' The local-currency price is the pre-tax USD price times the rate. With
                        ' the 100 above and a rate of 36, @Precio is 3600 while @PrecioUsd stays
                        ' 100.
                        cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio1 * TasaDolar
                        cmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Precio1
                        ' Cost is always sent as zero and the currency as USD. The user is fixed
                        ' at ADMIN rather than the usuario value the other sync methods send.
                        cmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                        cmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                        cmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = CodigoAlmacen
                        cmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = Date.Now
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"

                        'AGREGADO NORVALOR SINCRONIZAR PRECIOS 5
                        cmd.Parameters.Add("@Precio2", SqlDbType.Decimal).Value = Precio2 * TasaDolar
                        ' Price levels 2 to 5 follow the same pair as level 1: the pre-tax USD
                        ' price and its converted value.
                        cmd.Parameters.Add("@PrecioUsd2", SqlDbType.Decimal).Value = Precio2
                        cmd.Parameters.Add("@Precio3", SqlDbType.Decimal).Value = Precio3 * TasaDolar
                        cmd.Parameters.Add("@PrecioUsd3", SqlDbType.Decimal).Value = Precio3
                        cmd.Parameters.Add("@Precio4", SqlDbType.Decimal).Value = Precio4 * TasaDolar
                        cmd.Parameters.Add("@PrecioUsd4", SqlDbType.Decimal).Value = Precio4
                        cmd.Parameters.Add("@Precio5", SqlDbType.Decimal).Value = Precio5 * TasaDolar
                        cmd.Parameters.Add("@PrecioUsd5", SqlDbType.Decimal).Value = Precio5
                        'FIN AGREGADO NORVALOR

                        cmd.ExecuteNonQuery()

                    Next

                    ' On success the connection is closed inside the Try, and the final return
                    ' then reports SUCCESSFULL.
                    cmd.Connection.Close()
                    cmd.Connection.Dispose()
                Catch ex As Exception
                    cmd.Connection.Close()
                    cmd.Connection.Dispose()
                    ' Rows before the failing one stay saved, since no transaction wraps the
                    ' calls. The full exception text follows UNSUCCESSFULL with no separator.
                    Return "UNSUCCESSFULL" & ex.ToString
                End Try

            End If
        End If
        ' Also reached when Datos has no tables or no rows, in which case nothing is written.
        Return "SUCCESSFULL"
    End Function
#End Region

#Region "EXISTENCIA PROFIT"
    ''' <summary>
    ''' Returns the stock of one warehouse by running NORVALOR_GET_EXISTENCIA with the given code.
    ''' </summary>
    <WebMethod(Description:="Obtiene los almacenes de PROFIT")>
    Public Function ProfitGetExistenciaByAlmacen2K8(ByVal CodigoAlmacen As String) As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_EXISTENCIA"
        cmd.CommandType = CommandType.StoredProcedure
        ' The code is sent as SqlDbType.Char, a fixed-length type, while the sync methods send
        ' their codes as NVarChar.
        cmd.Parameters.Add("@co_alma", SqlDbType.Char).Value = CodigoAlmacen
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Upserts stock rows into the POS one at a time through NORVALOR_POS_InsertOrUpdateExistencia,
    ''' with no transaction and no prior delete, so items absent from Datos keep their last stock.
    ''' The first failing row closes the connection and its message is returned; rows before it
    ''' remain written.
    ''' </summary>
    <WebMethod(Description:="Sincroniza la existencia de PROFIT con el POS")>
    Public Function ProfitSincronizarExistencias2K8(ByVal Datos As DataSet) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection()
        Dim cmd As New SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = NORVALOR_BACKOFICE_Connection
                cmd.Connection.Open()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_art").ToString.Trim
                        cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_alma").ToString.Trim
                        ' stock_act is passed as the raw DataRow value rather than trimmed text,
                        ' and reaches the procedure as a decimal parameter.
                        cmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("stock_act")
                        cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                        ' Text and type are reassigned on every pass, though their values do not
                        ' change between rows.
                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistencia"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        Return ex.Message
                    End Try
                Next
            End If
        End If

        ' Reached only when every row succeeded or there was nothing to send.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function
#End Region

#Region "ALMACEN PROFIT"
    ''' <summary>
    ''' Reads warehouses through NORVALOR_GET_ALMACENES. ProfitSincronizarAlmacen2K8 expects co_sub
    ''' and des_sub in the first table it receives.
    ''' </summary>
    <WebMethod(Description:="Obtiene los almacenes de PROFIT")>
    Public Function ProfitGetAlmacenes2K8() As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_ALMACENES"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Rebuilds the POS warehouse table from Datos inside a transaction: it deletes all rows, then
    ''' calls NORVALOR_POS_InsertOrUpdateAlmacen per row, with co_sub as code and des_sub as name.
    ''' There is no Catch, so an error propagates to the caller after Finally closes the connection,
    ''' which drops the uncommitted delete and inserts.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de PROFIT con el POS")>
    Public Function ProfitSincronizarAlmacen2K8(ByVal Datos As DataSet) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection()
        Dim cmd As New SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = NORVALOR_BACKOFICE_Connection
                cmd.Connection.Open()
                ' The transaction is held only in cmd.Transaction, and Commit after the loop is
                ' reached through that property.
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try

                cmd.CommandText = "DELETE NORVALOR_SAP_ALMACEN"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_sub").ToString.Trim
                    cmd.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("des_sub").ToString.Trim
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next
                cmd.Transaction.Commit()
                Finally
                    ' Also runs on success, after the commit. The outer block below then calls
                    ' Close again, which does nothing on a closed connection, and disposes it.
                    cmd.Connection.Close()
                End Try
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function
#End Region

#Region "IMPUESTOS"
    ''' <summary>
    ''' Reads tax definitions through NORVALOR_GET_IMPUESTOS. ProfitSincronizarImpuestos2K8 expects
    ''' tipo, descripcio and porc_vent in the first table it receives.
    ''' </summary>
    <WebMethod(Description:="Obtiene los impuestos de PROFIT")>
    Public Function ProfitGetImpuestos2K8() As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_IMPUESTOS"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Follows the same delete-then-upsert pattern and error flow as ProfitSincronizarAlmacen2K8,
    ''' writing tax code, name and percentage through NORVALOR_POS_InsertOrUpdateImpuesto.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los impuestos de PROFIT con el POS")>
    Public Function ProfitSincronizarImpuestos2K8(ByVal Datos As DataSet) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection()
        Dim cmd As New SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = NORVALOR_BACKOFICE_Connection
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try

                cmd.CommandText = "DELETE NORVALOR_SAP_IMPUESTOS"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' tipo is passed as the raw column value, untrimmed, unlike the name below,
                    ' which is converted to text and trimmed.
                    cmd.Parameters.Add("@CodigoImpuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("tipo")
                    cmd.Parameters.Add("@NombreImpuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("descripcio").ToString.Trim
                    cmd.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("porc_vent")
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateImpuesto"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                Next
                cmd.Transaction.Commit()
                Finally
                    cmd.Connection.Close()
                End Try
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function
#End Region

#Region "MONEDAS PROFIT"
    ''' <summary>
    ''' Reads currencies through NORVALOR_GET_MONEDAS. ProfitSincronizarMonedas2K8 expects co_mone
    ''' and mone_des in the first table it receives.
    ''' </summary>
    <WebMethod(Description:="Obtiene las moneads de PROFIT")>
    Public Function ProfitGetMonedas2K8() As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_MONEDAS"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Deletes and reloads the POS currency table under one transaction. A row failure is caught
    ''' inside the loop: the connection closes without Commit, so the delete and earlier inserts are
    ''' discarded, and the message is returned as text. An error from the delete itself happens
    ''' outside any Try and reaches the caller as an exception.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las monedas de PROFIT con el POS")>
    Public Function ProfitSincronizarMonedas2K8(ByVal Datos As DataSet) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = NORVALOR_BACKOFICE_Connection
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()

                ' The delete runs only after the row-count checks, so an empty DataSet leaves the
                ' existing currencies untouched.
                cmd.CommandText = "DELETE NORVALOR_SAP_MONEDA"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_mone").ToString.Trim
                        cmd.Parameters.Add("@DescripcionMoneda", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("mone_des").ToString.Trim
                        cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateMoneda"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        Return ex.Message
                    End Try
                Next
                ' Commit is reached only after every row has succeeded, since any failure returns
                ' from inside the loop.
                cmd.Transaction.Commit()
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function
#End Region

#Region "VENDEDOR PROFIT"
    ''' <summary>
    ''' Reads salespeople through NORVALOR_GET_VENDEDORES. ProfitSincronizarVendedor2K8 expects
    ''' co_ven, ven_des and condic in the first table it receives.
    ''' </summary>
    <WebMethod(Description:="Obtiene las moneads de PROFIT")>
    Public Function ProfitGetVendedores2K8() As DataSet
        Dim KLKPOS_Connection As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        KLKPOS_Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        cmd.Connection = KLKPOS_Connection

        cmd.CommandText = "NORVALOR_GET_VENDEDORES"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Follows the same flow as ProfitSincronizarMonedas2K8: delete, then a per-row upsert through
    ''' NORVALOR_POS_InsertOrUpdateVendedor. The transaction is committed only if all rows pass;
    ''' otherwise the connection closes uncommitted and the error message is returned.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los vendedores de PROFIT con el POS")>
    Public Function ProfitSincronizarVendedor2K8(ByVal Datos As DataSet) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection
        Dim cmd As New SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = NORVALOR_BACKOFICE_Connection
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()

                cmd.CommandText = "DELETE NORVALOR_SAP_VENDEDOR"
                cmd.ExecuteNonQuery()

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_ven").ToString.Trim
                        cmd.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("ven_des").ToString.Trim
                        ' Active is the negation of condic, so when condic holds a Boolean, a row
                        ' with condic True is sent as inactive and False as active; the result
                        ' goes into an NVarChar parameter.
                        cmd.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = Not Datos.Tables(0).Rows(i)("condic")
                        cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                        cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                        cmd.CommandText = "NORVALOR_POS_InsertOrUpdateVendedor"
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        Return ex.Message
                    End Try
                Next
                cmd.Transaction.Commit()
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        Return "SUCCESSFULL"
    End Function
#End Region

#Region "METODOS ADICIONALES SE NORVALOR"

#Region "NOTAS DE CREDITO"
    ''' <summary>
    ''' Marks one credit note, identified by note number, register and opening codes, with an ERP
    ''' document number by running NORVALOR_UpdateNCEnviadoASAPConsolidadoProfit. The result is
    ''' SUCCESSFULL when at least one row was affected, UNSUCCESSFULL when none was, and the
    ''' exception message on error.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateNCEnviadoASAPConsolidadoProfit(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal NumDocERP As String) As String
        Dim NORVALOR_BACKOFICE_Connection As New SqlConnection()
        Dim cmd As New SqlCommand
        Try
            NORVALOR_BACKOFICE_Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = NORVALOR_BACKOFICE_Connection
            cmd.CommandText = "NORVALOR_UpdateNCEnviadoASAPConsolidadoProfit"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@NumDocERP", SqlDbType.NVarChar).Value = NumDocERP


            cmd.Connection.Open()
            ' ExecuteNonQuery reports the rows affected by the procedure. A procedure that
            ' suppresses row counts returns -1, which this check reports as UNSUCCESSFULL even if
            ' the note was updated.
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Finally runs after the return value is set, so the connection is closed on success,
            ' on zero rows and on error alike.
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
    End Function
#End Region

#End Region

End Class
