Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Passes the four values as NVarChar parameters to the insert-or-update stored procedure on
    ''' the back-office connection. The procedure decides whether a row is inserted or updated. The
    ''' method returns the literal "SUCCESSFULL" when the call completes without an exception, and
    ''' otherwise the exception's message text. Callers therefore detect failure by comparing
    ''' against that exact literal; no fault is raised to them.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una caja")>
    Public Function CreateUpdateCajaConsolidado(ByVal CodCaja As String, ByVal NomCaja As String, ByVal IDScursal As String, ByVal Sucursal As String) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            ' Every method in this class opens its own connection from the same class-level
            ' connection string, so no connection or command is shared between calls.
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateCajasConsolidado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            ' SqlClient binds stored procedure parameters by name, so these names must match the
            ' procedure's declared parameters exactly, while the order of the Add calls does not
            ' matter. The argument IDScursal is sent under the name @IDSucursal.
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            SqlCmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar).Value = NomCaja
            SqlCmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDScursal
            SqlCmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

            ' The command's connection is the same object as Sql_Con. If Open or ExecuteNonQuery
            ' throws, the Finally block below still disposes it.
            SqlCmd.Connection.Open()
            SqlCmd.ExecuteNonQuery()
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Pushes one invoice's state to the update procedure: the invoice number, the box code, the
    ''' two bit flags, DocEntry, the cash-customer code, the text passed in E, and today's date. It
    ''' reports "SUCCESSFULL" or the exception message, and does not check how many rows changed.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateFacturasStatus(ByVal NumFactura As String, ByVal CodCaja As String, ByVal Cobrada As Boolean, EnviadoASAP As Boolean, ByVal E As String, ByVal DocEntry As Integer, ByVal CodClienteContado As String) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_FACTURAHDR_ErrorEnviadoCobrado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            SqlCmd.Parameters.Add("@Cobrada", SqlDbType.Bit).Value = Cobrada
            SqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP
            SqlCmd.Parameters.Add("@DocEntry", SqlDbType.Int).Value = DocEntry
            SqlCmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar).Value = CodClienteContado
            ' The single-letter argument E is what the procedure receives as @Error.
            SqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar).Value = E
            ' Today already has a zero time part, so the stored modification date is midnight of
            ' the server's local date. For example, a call at 15:42 stores that day at 00:00:00.
            SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Today.Date

            SqlCmd.Connection.Open()
            SqlCmd.ExecuteNonQuery()
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a replenishment code and its date to the status procedure. As with the other update
    ''' methods, success means only that no exception occurred, not that a row matched Codigo.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la reposicion de inventario")>
    Public Function UpdateEstatusReposicion(ByVal Codigo As String, ByVal FechaReposicion As Date) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UpdateStatusReposicion"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            SqlCmd.Parameters.Add("@FechaReposicion", SqlDbType.Date).Value = FechaReposicion

            SqlCmd.Connection.Open()
            SqlCmd.ExecuteNonQuery()
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Batch form of UpdateFacturasStatus. It reads only the first table of the DataSet and calls
    ''' the same procedure once per row over a single open connection. Column names must be exactly
    ''' NumFactura, CodCaja, Cobrada, EnviadoASAP, DocEntry, CodClienteContado and Error. A missing
    ''' column, a missing table, or a Nothing DataSet throws, and the method returns that message.
    ''' There is no transaction. If row 3 of 5 fails, rows 1 and 2 stay updated and rows 4 and 5 are
    ''' never sent.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura recibiendo un dataset")>
    Public Function UpdateFacturasStatus_DataSet(ByVal Facturas As DataSet) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_FACTURAHDR_ErrorEnviadoCobrado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            ' The parameters are declared once with their types only. The loop then just
            ' overwrites each Value and re-executes the same command, which avoids rebuilding the
            ' parameter collection for every row.
            SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@Cobrada", SqlDbType.Bit)
            SqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SqlCmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            SqlCmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)

            ' The connection is opened once before the loop and stays open for all rows.
            SqlCmd.Connection.Open()

            ' With Count = 0 the range is 0 To -1, so the body never runs and the method still
            ' returns "SUCCESSFULL". With 3 rows the procedure runs 3 times, in row order.
            For i As Integer = 0 To Facturas.Tables(0).Rows.Count - 1 Step 1
                ' Cell values are assigned as objects without conversion. A DBNull cell reaches
                ' the procedure as SQL NULL.
                SqlCmd.Parameters("@NumFactura").Value = Facturas.Tables(0).Rows(i)("NumFactura")
                SqlCmd.Parameters("@CodCaja").Value = Facturas.Tables(0).Rows(i)("CodCaja")
                SqlCmd.Parameters("@Cobrada").Value = Facturas.Tables(0).Rows(i)("Cobrada")
                SqlCmd.Parameters("@EnviadoASAP").Value = Facturas.Tables(0).Rows(i)("EnviadoASAP")
                SqlCmd.Parameters("@DocEntry").Value = Facturas.Tables(0).Rows(i)("DocEntry")
                SqlCmd.Parameters("@CodClienteContado").Value = Facturas.Tables(0).Rows(i)("CodClienteContado")
                SqlCmd.Parameters("@Error").Value = Facturas.Tables(0).Rows(i)("Error")
                ' Today is re-read on each row, so rows share the same date unless the loop runs
                ' across midnight.
                SqlCmd.Parameters("@FechaModificacion").Value = Today.Date

                SqlCmd.ExecuteNonQuery()
            Next

            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Batch update of DocEntry and the cash-customer code on credit notes. It uses only the first
    ''' table, runs one procedure call per row on one open connection, and has no transaction. An
    ''' empty table returns "SUCCESSFULL" without touching the database.
    ''' </summary>
    <WebMethod(Description:="Actualiza el docentry y codclientecontado de las notas de credito recibiendo un dataset")>
    Public Function UpdateNotaCreditoDocEntryCodClienteContado_DataSet(ByVal Facturas As DataSet) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_NCREDITOHDR_DocEntryCodClienteContado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@FacturaAfectada", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            SqlCmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)

            SqlCmd.Connection.Open()

            For i As Integer = 0 To Facturas.Tables(0).Rows.Count - 1 Step 1
                ' The invoice each note affects is read from a column named NumFactura but sent as
                ' @FacturaAfectada. Rows must therefore carry that column name, not
                ' FacturaAfectada.
                SqlCmd.Parameters("@FacturaAfectada").Value = Facturas.Tables(0).Rows(i)("NumFactura")
                SqlCmd.Parameters("@CodCaja").Value = Facturas.Tables(0).Rows(i)("CodCaja")
                SqlCmd.Parameters("@DocEntry").Value = Facturas.Tables(0).Rows(i)("DocEntry")
                SqlCmd.Parameters("@CodClienteContado").Value = Facturas.Tables(0).Rows(i)("CodClienteContado")

                SqlCmd.ExecuteNonQuery()
            Next

            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Single-record form of the batch method above, calling the same procedure. The signature
    ''' lists DocEntry first, but binding is by parameter name, so argument order here has no effect
    ''' on what the procedure receives.
    ''' </summary>
    <WebMethod(Description:="Actualiza el docentry y codclientecontado de las notas de credito recibiendo los datos necesarios")>
    Public Function UpdateNotaCreditoDocEntryCodClienteContado(ByVal DocEntry As Integer, ByVal CodClienteContado As String, ByVal CodCaja As String, ByVal FacturaAfectada As String) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_NCREDITOHDR_DocEntryCodClienteContado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            ' These four names must stay identical to those in the batch method, because both
            ' methods target the same procedure.
            SqlCmd.Parameters.Add("@FacturaAfectada", SqlDbType.NVarChar).Value = FacturaAfectada
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            SqlCmd.Parameters.Add("@DocEntry", SqlDbType.Int).Value = DocEntry
            SqlCmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar).Value = CodClienteContado

            SqlCmd.Connection.Open()

            SqlCmd.ExecuteNonQuery()

            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateNCreditoStatus(ByVal NumNota As String, ByVal CodCaja As String, EnviadoASAP As Boolean, ByVal E As String) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_NCREDITOHDR_ErrorEnviadoCobrado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            ' @NumNota identifies the note together with @CodCaja in what is sent. Any matching
            ' logic lives in the procedure.
            SqlCmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            SqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP
            SqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar).Value = E
            SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Today.Date

            SqlCmd.Connection.Open()

            SqlCmd.ExecuteNonQuery()
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Batch form of UpdateNCreditoStatus. It reads columns NumNota, CodCaja, EnviadoASAP and Error
    ''' from the first table and executes once per row on a shared open connection. A failure
    ''' part-way leaves earlier rows applied and returns the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la nota recibiendo un dataset")>
    Public Function UpdateNCreditoStatus_DataSet(ByVal NCredito As DataSet) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_NCREDITOHDR_ErrorEnviadoCobrado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)

            SqlCmd.Connection.Open()

            ' Zero rows skip the loop entirely, and the method reports "SUCCESSFULL".
            For i As Integer = 0 To NCredito.Tables(0).Rows.Count - 1 Step 1
                SqlCmd.Parameters("@NumNota").Value = NCredito.Tables(0).Rows(i)("NumNota")
                SqlCmd.Parameters("@CodCaja").Value = NCredito.Tables(0).Rows(i)("CodCaja")
                SqlCmd.Parameters("@EnviadoASAP").Value = NCredito.Tables(0).Rows(i)("EnviadoASAP")
                SqlCmd.Parameters("@Error").Value = NCredito.Tables(0).Rows(i)("Error")
                ' Every row gets the modification date from the server clock. Any date column the
                ' caller puts in the DataSet is ignored.
                SqlCmd.Parameters("@FechaModificacion").Value = Today.Date

                SqlCmd.ExecuteNonQuery()
            Next

            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateCobrosStatus(ByVal NroCobro As String, ByVal CodCaja As String, EnviadoASAP As Boolean, ByVal E As String) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_COBROSHDR_ErrorEnviado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NroCobro
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            SqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP
            SqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar).Value = E
            SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Today.Date

            SqlCmd.Connection.Open()

            SqlCmd.ExecuteNonQuery()
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Batch form of UpdateCobrosStatus. It requires columns NroCobro, CodCaja, EnviadoASAP and
    ''' Error in the first table and runs one procedure call per row without a transaction.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la nota recibiendo un dataset")>
    Public Function UpdateCobrosStatus_DataSet(ByVal Cobros As DataSet) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UPDATE_COBROSHDR_ErrorEnviado"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SqlCmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)

            SqlCmd.Connection.Open()

            ' Rows are sent in table order, so on a failure the rows before the failing one are
            ' already committed individually.
            For i As Integer = 0 To Cobros.Tables(0).Rows.Count - 1 Step 1
                SqlCmd.Parameters("@NroCobro").Value = Cobros.Tables(0).Rows(i)("NroCobro")
                SqlCmd.Parameters("@CodCaja").Value = Cobros.Tables(0).Rows(i)("CodCaja")
                SqlCmd.Parameters("@EnviadoASAP").Value = Cobros.Tables(0).Rows(i)("EnviadoASAP")
                SqlCmd.Parameters("@Error").Value = Cobros.Tables(0).Rows(i)("Error")
                SqlCmd.Parameters("@FechaModificacion").Value = Today.Date

                SqlCmd.ExecuteNonQuery()
            Next

            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Unlike the status methods, this one checks the affected row count. ExecuteNonQuery returns
    ''' the number of rows the procedure changed, so 0 yields "UNSUCCESSFULL". If the procedure sets
    ''' NOCOUNT ON, SqlClient returns -1 and this also reports "UNSUCCESSFULL" even when data
    ''' changed.
    ''' </summary>
    <WebMethod(Description:="Actualiza NumDocConsPOS")>
    Public Function UpdateNumDocConsPOS(ByVal NumDocConsPOS As Integer) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand

        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_PARAMETRIZACIONES_UpdateNumDocConsPOS"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@NumDocConsPOS", SqlDbType.Int).Value = NumDocConsPOS
            ' No explicit Close follows. Disposing in Finally closes the connection, and Finally
            ' runs even when the Return inside the Try is taken.
            SqlCmd.Connection.Open()

            ' For example, one updated row gives 1 > 0 and returns "SUCCESSFULL". An exception
            ' skips both returns and sends back the message instead.
            If SqlCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            End If

            Return "UNSUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same contract as UpdateNumDocConsPOS for the payment counter: "SUCCESSFULL" when at least
    ''' one row changed, "UNSUCCESSFULL" when none did, or the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza NumCobroConsPOS")>
    Public Function UpdateNumCobroConsPOS(ByVal NumCobroConsPOS As Integer) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand

        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_PARAMETRIZACIONES_UpdateNumCobroConsPOS"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@NumCobroConsPOS", SqlDbType.Int).Value = NumCobroConsPOS
            SqlCmd.Connection.Open()

            If SqlCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            End If

            Return "UNSUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends only the new exchange rate. Any price recalculation happens inside the procedure, and
    ''' this method reports whether at least one row was affected.
    ''' </summary>
    <WebMethod(Description:="Actualiza el precio USD cuando se cambia la tasa de cambio desde el backofice")>
    Public Function UpdatePrecioUsdBackofice(ByVal TasaCambio As Decimal) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand

        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_PARAMETRIZACIONES_UpdatePrecioDolar"
            SqlCmd.CommandType = CommandType.StoredProcedure

            ' The rate travels as a SQL decimal. What it is applied to is decided entirely by the
            ' procedure.
            SqlCmd.Parameters.Add("@TasaCambio", SqlDbType.Decimal).Value = TasaCambio
            SqlCmd.Connection.Open()

            If SqlCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            End If

            Return "UNSUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one article's code, its USD price and the exchange rate to the per-article procedure.
    ''' It returns "SUCCESSFULL" only if that call affected at least one row, so an unknown
    ''' CodArticulo typically comes back as "UNSUCCESSFULL" rather than as an error.
    ''' </summary>
    <WebMethod(Description:="Actualiza el precio USD y recalcula el PrecioBS segun la plantilla de excel")>
    Public Function UpdatePrecioUsdBackoficePlantilla(ByVal CodArticulo As String, ByVal PrecioUsd As Decimal, ByVal TasaCambio As Decimal) As String
        Dim Sql_Con As New SqlConnection
        Dim SqlCmd As New SqlCommand

        Try
            Sql_Con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCmd.Connection = Sql_Con

            SqlCmd.CommandText = "NORVALOR_UpdatePrecioDolarPlantilla"
            SqlCmd.CommandType = CommandType.StoredProcedure

            SqlCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            SqlCmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUsd
            SqlCmd.Parameters.Add("@TasaCambio", SqlDbType.Decimal).Value = TasaCambio
            SqlCmd.Connection.Open()

            If SqlCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            End If

            Return "UNSUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            Sql_Con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the next on-hold invoice label for a box, seller and opening: "E" followed by the
    ''' first cell of the procedure's result plus one. If the procedure returns 41, the result is
    ''' "E42". There is no Try block, so a connection or procedure error propagates out of the web
    ''' method to the caller as a fault instead of being returned as text.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos de la Serie SAP ")>
    Public Function GetNextNumFacturaenEspera(ByVal CodCaja As String, ByVal CodigoVendedorPOS As String, ByVal CodApertura As String) As String
        Dim SqlCnn As New SqlConnection
        Dim SqlCmnd As New SqlCommand
        Dim SqlDtAdapt As New SqlDataAdapter
        Dim DtSt As New DataSet

        SqlCnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        SqlCmnd.Connection = SqlCnn

        SqlCmnd.CommandText = "NORVALOR_GetNextNumFacturaenEspera"
        SqlCmnd.CommandType = CommandType.StoredProcedure

        SqlCmnd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmnd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        SqlCmnd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        SqlDtAdapt.SelectCommand = SqlCmnd
        ' Fill opens the closed connection itself and closes it afterwards, which is why there is
        ' no explicit Open here.
        SqlDtAdapt.Fill(DtSt)

        ' Three fallbacks all give "E1": no result set, a result set with no rows, or a first cell
        ' that is not numeric. A NULL first cell arrives as DBNull, which IsNumeric rejects, so it
        ' also yields "E1".
        If DtSt.Tables.Count > 0 Then
            If DtSt.Tables(0).Rows.Count > 0 Then
                If IsNumeric(DtSt.Tables(0).Rows(0)(0)) Then
                    ' CDec keeps the decimal scale of the value, so a cell holding 41 gives "E42",
                    ' but a cell read as 41.0 gives 42.0 and the label "E42.0". The decimal
                    ' separator follows the server culture when the number is concatenated.
                    Return "E" & (CDec(DtSt.Tables(0).Rows(0)(0)) + 1)
                Else
                    Return "E" & 1
                End If
            Else
                Return "E" & 1
            End If
        Else
            Return "E" & 1
        End If
    End Function

End Class
