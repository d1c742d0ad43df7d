' Exposes SOAP web methods over the database named by NORVALOR_BACKOFICE_ConnectionString for two
' kinds of document: cash receipts and reimbursements. For each kind there is a method that lists
' pending headers, one that loads a single document as a header table renamed "HDR" and a line
' table renamed "LINE", and one that flags a document as sent.
' CreateUpdateReciboCobroTransConsolidado takes a receipt DataSet of that same two-table shape and
' writes the header and then each line through stored procedures, stamping every row with the
' branch id and name it is given. Every method uses a fresh connection and stored procedures, with
' no state kept between calls.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.Configuration
Imports WSPOS.WSCentral

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs the pending-receipt procedure with no parameters and returns every result set it
    ''' produces as its own DataTable, keeping the adapter's default names (Table, Table1 and so
    ''' on).
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las Recibo de Cobro por integrar al servidor central")>
    Public Function GetReciboCobroHDRConsolidado() As DataSet

        Dim cnx As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim temp As New SqlCommand
        Dim objAdaptadorSQL As New SqlDataAdapter
        Dim dts As New DataSet

        ' Every method in this class reads this same connection string, so reads, inserts and
        ' status updates all go to one database.
        cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmdSQL.Connection = cnx
        cmdSQL.CommandText = "sp_NORVALOR_RECIBOCOBROHDR_Consolidado"
        cmdSQL.CommandType = CommandType.StoredProcedure

        objAdaptadorSQL.SelectCommand = cmdSQL
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed here; the Close and Dispose below release the connection object.
        objAdaptadorSQL.Fill(dts)

        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()

        Return dts

    End Function

    ''' <summary>
    ''' Loads one receipt identified by the combination of receipt number, cash register code and
    ''' opening code; all three are needed because the procedure filters on each of them.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de ReciboCobro")>
    Public Function GetTablasReciboCobroByCodigoConsolidado(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet


        Dim Banco As String
        Dim cnx As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim temp As New SqlCommand
        Dim objAdaptadorSQL As New SqlDataAdapter
        Dim dts As New DataSet

        cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmdSQL.Connection = cnx


        cmdSQL.CommandText = "sp_NORVALOR_RECIBOCOBRO_SelectRowConsolidado"
        cmdSQL.CommandType = CommandType.StoredProcedure
        cmdSQL.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NDocumento
        cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        objAdaptadorSQL.SelectCommand = cmdSQL
        ' There is no Try block, so a procedure or connection error reaches the caller as a SOAP
        ' fault rather than as a status string.
        objAdaptadorSQL.Fill(dts)


        ' The procedure must return at least two result sets, header first and lines second; with
        ' fewer, Tables(1) throws. The names help callers, but
        ' CreateUpdateReciboCobroTransConsolidado reads the tables by position, so the order is
        ' what matters there.
        dts.Tables(0).TableName = "HDR"
        dts.Tables(1).TableName = "LINE"


        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()


        Return dts

    End Function

    ''' <summary>
    ''' Reports the outcome as a string instead of throwing. It returns "SUCCESSFULL" when the
    ''' procedure reports at least one affected row, "UNSUCCESSFULL" for zero, and the exception
    ''' text on any error. If the procedure sets NOCOUNT ON, ExecuteNonQuery returns -1 and the
    ''' result is "UNSUCCESSFULL" even after an update.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del Recibo de Cobro")>
    Public Function UpdateReciboCobroEnviadoConsolidado(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim cnx As New SqlConnection
        Dim cmdSQL As New SqlCommand

        Try

            cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdSQL.Connection = cnx

            cmdSQL.CommandText = "NORVALOR_UpdateReciboCobroEnviadoConsolidado"
            cmdSQL.CommandType = CommandType.StoredProcedure

            cmdSQL.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NumDoc
            cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            ' ExecuteNonQuery does not open the connection the way Fill does, so it must be opened
            ' explicitly here.
            cmdSQL.Connection.Open()
            If cmdSQL.ExecuteNonQuery > 0 Then

                Return "SUCCESSFULL"
            Else

                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message
        Finally
            ' Finally runs after the Return statements above as well, so the connection is
            ' released on success, on zero rows and on error.
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A single open connection and a single command are reused: first one header insert, then one
    ''' insert per line. Each ExecuteNonQuery stands alone with no shared transaction, so if a line
    ''' fails, the header and earlier lines already written stay in the database.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")>
    Public Function CreateUpdateReciboCobroTransConsolidado(ByVal Recibo As DataSet, ByVal IDSucursal As String, ByVal Sucursal As String) As String

        Dim NodoID As String
        Dim cn As SqlConnection
        Dim cmdSQL As SqlCommand

        Try
            cn = New SqlConnection
            cmdSQL = New SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            ' NodoID records which stage is running so the rethrown error can name it:
            ' "RECIBOCOBROHDR" until the line parameters are built, "RECIBOCOBROLINE" after that.
            NodoID = "RECIBOCOBROHDR"

            cmdSQL.Connection = cn
            cmdSQL.Connection.Open()

            ' Parameters are declared with their SQL types first and filled afterwards; their
            ' names have to match the header procedure's parameter names.
            cmdSQL.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@Fecha", SqlDbType.Date)
            cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmdSQL.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmdSQL.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmdSQL.Parameters.Add("@Hora", SqlDbType.Time)
            cmdSQL.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

            ' Only Rows(0) of the first table is read, so extra header rows are ignored and an
            ' empty header table throws an error that is reported with "RECIBOCOBROHDR". A DBNull
            ' column value is passed on as SQL NULL.
            cmdSQL.Parameters("@NroRecibo").Value = Recibo.Tables(0).Rows(0)("NroRecibo")
            cmdSQL.Parameters("@CodCliente").Value = Recibo.Tables(0).Rows(0)("CodCliente")
            cmdSQL.Parameters("@NomCliente").Value = Recibo.Tables(0).Rows(0)("NomCliente")
            cmdSQL.Parameters("@TotalDeuda").Value = Recibo.Tables(0).Rows(0)("TotalDeuda")
            cmdSQL.Parameters("@TotalAbonado").Value = Recibo.Tables(0).Rows(0)("TotalAbonado")
            cmdSQL.Parameters("@MontoSinAplicar").Value = Recibo.Tables(0).Rows(0)("MontoSinAplicar")
            cmdSQL.Parameters("@TotalDeudaUSD").Value = Recibo.Tables(0).Rows(0)("TotalDeudaUSD")
            cmdSQL.Parameters("@TotalAbonadoUSD").Value = Recibo.Tables(0).Rows(0)("TotalAbonadoUSD")
            cmdSQL.Parameters("@MontoSinAplicarUSD").Value = Recibo.Tables(0).Rows(0)("MontoSinAplicarUSD")
            cmdSQL.Parameters("@Fecha").Value = Recibo.Tables(0).Rows(0)("Fecha")
            cmdSQL.Parameters("@CodCaja").Value = Recibo.Tables(0).Rows(0)("CodCaja")
            cmdSQL.Parameters("@NomCaja").Value = Recibo.Tables(0).Rows(0)("NomCaja")
            cmdSQL.Parameters("@EnviadoASAP").Value = Recibo.Tables(0).Rows(0)("EnviadoASAP")
            cmdSQL.Parameters("@CodApertura").Value = Recibo.Tables(0).Rows(0)("CodApertura")
            cmdSQL.Parameters("@NomVendedorPOS").Value = Recibo.Tables(0).Rows(0)("NomVendedorPOS")
            cmdSQL.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(0).Rows(0)("CodigoVendedorPOS")
            cmdSQL.Parameters("@Anulado").Value = Recibo.Tables(0).Rows(0)("Anulado")
            cmdSQL.Parameters("@TasaUsd").Value = Recibo.Tables(0).Rows(0)("TasaUsd")
            cmdSQL.Parameters("@TasaEUR").Value = Recibo.Tables(0).Rows(0)("TasaEUR")
            cmdSQL.Parameters("@TasaCOP").Value = Recibo.Tables(0).Rows(0)("TasaCOP")
            cmdSQL.Parameters("@FechaCreacion").Value = Recibo.Tables(0).Rows(0)("FechaCreacion")
            cmdSQL.Parameters("@FechaModificacion").Value = Recibo.Tables(0).Rows(0)("FechaModificacion")
            cmdSQL.Parameters("@Hora").Value = Recibo.Tables(0).Rows(0)("Hora")
            ' The branch id and name come from the caller, not from the DataSet, so every header
            ' and line row carries the branch that submitted it.
            cmdSQL.Parameters("@IDSucursal").Value = IDSucursal
            cmdSQL.Parameters("@Sucursal").Value = Sucursal

            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROHDR_CONSOLIDADO"
            cmdSQL.ExecuteNonQuery()
            ' Clearing is required because the line procedure takes a different parameter list;
            ' without it, header-only parameters such as @NomCliente would also be sent to the
            ' line procedure.
            cmdSQL.Parameters.Clear()

            'LINEAS DE RECIBO DE COBRO

            cmdSQL.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            ' The line parameter set adds the invoice references (invoice number, collection
            ' number, credit reference, invoice date, register and opening of the invoice, fiscal
            ' number) and leaves out the client, seller name and EnviadoASAP.
            cmdSQL.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@Fecha", SqlDbType.Date)
            cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmdSQL.Parameters.Add("@CodCajaFactura", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@CodAperturaFactura", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmdSQL.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmdSQL.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmdSQL.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmdSQL.Parameters.Add("@Hora", SqlDbType.Time)
            cmdSQL.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            cmdSQL.Parameters.Add("@Sucursal", SqlDbType.NVarChar)


            NodoID = "RECIBOCOBROLINE"
            ' Only the procedure name changes here; CommandType is still StoredProcedure from the
            ' header step.
            cmdSQL.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROLINE_CONSOLIDADO"

            ' Walks the second table by position. With zero rows, only the header is inserted; if
            ' the DataSet has no second table, the error is reported with "RECIBOCOBROLINE".
            For i = 0 To Recibo.Tables(1).Rows.Count - 1 Step 1
                cmdSQL.Parameters("@NroRecibo").Value = Recibo.Tables(1).Rows(i)("NroRecibo")
                cmdSQL.Parameters("@NFactura").Value = Recibo.Tables(1).Rows(i)("NFactura")
                cmdSQL.Parameters("@NroCobro").Value = Recibo.Tables(1).Rows(i)("NroCobro")
                cmdSQL.Parameters("@RefFactCredito").Value = Recibo.Tables(1).Rows(i)("RefFactCredito")
                cmdSQL.Parameters("@TotalDeuda").Value = Recibo.Tables(1).Rows(i)("TotalDeuda")
                cmdSQL.Parameters("@TotalAbonado").Value = Recibo.Tables(1).Rows(i)("TotalAbonado")
                cmdSQL.Parameters("@MontoSinAplicar").Value = Recibo.Tables(1).Rows(i)("MontoSinAplicar")
                cmdSQL.Parameters("@TotalDeudaUSD").Value = Recibo.Tables(1).Rows(i)("TotalDeudaUSD")
                cmdSQL.Parameters("@TotalAbonadoUSD").Value = Recibo.Tables(1).Rows(i)("TotalAbonadoUSD")
                cmdSQL.Parameters("@MontoSinAplicarUSD").Value = Recibo.Tables(1).Rows(i)("MontoSinAplicarUSD")
                cmdSQL.Parameters("@Fecha").Value = Recibo.Tables(1).Rows(i)("Fecha")
                cmdSQL.Parameters("@CodCaja").Value = Recibo.Tables(1).Rows(i)("CodCaja")
                cmdSQL.Parameters("@NomCaja").Value = Recibo.Tables(1).Rows(i)("NomCaja")
                cmdSQL.Parameters("@CodApertura").Value = Recibo.Tables(1).Rows(i)("CodApertura")
                cmdSQL.Parameters("@FechaFactura").Value = Recibo.Tables(1).Rows(i)("FechaFactura")
                cmdSQL.Parameters("@CodCajaFactura").Value = Recibo.Tables(1).Rows(i)("CodCajaFactura")
                cmdSQL.Parameters("@CodAperturaFactura").Value = Recibo.Tables(1).Rows(i)("CodAperturaFactura")
                cmdSQL.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(1).Rows(i)("CodigoVendedorPOS")
                cmdSQL.Parameters("@Anulado").Value = Recibo.Tables(1).Rows(i)("Anulado")
                cmdSQL.Parameters("@TasaUsd").Value = Recibo.Tables(1).Rows(i)("TasaUsd")
                cmdSQL.Parameters("@TasaEUR").Value = Recibo.Tables(1).Rows(i)("TasaEUR")
                cmdSQL.Parameters("@TasaCOP").Value = Recibo.Tables(1).Rows(i)("TasaCOP")
                cmdSQL.Parameters("@FechaCreacion").Value = Recibo.Tables(1).Rows(i)("FechaCreacion")
                cmdSQL.Parameters("@FechaModificacion").Value = Recibo.Tables(1).Rows(i)("FechaModificacion")
                cmdSQL.Parameters("@Hora").Value = Recibo.Tables(1).Rows(i)("Hora")
                cmdSQL.Parameters("@NumFactFiscal").Value = Recibo.Tables(1).Rows(i)("NumFactFiscal")
                cmdSQL.Parameters("@IDSucursal").Value = IDSucursal
                cmdSQL.Parameters("@Sucursal").Value = Sucursal

                ' The same parameter objects are overwritten and executed once per row; for
                ' example, a receipt with 3 lines takes 4 executions in total, 1 for the header
                ' and 3 for the lines.
                cmdSQL.ExecuteNonQuery()
            Next

            cmdSQL.Parameters.Clear()

            ' This string is returned only when every insert has completed. Unlike the Update
            ' methods, failures here are thrown, not returned as text.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Err.Description carries the caught exception's message, and the stage name is
            ' appended to it (for example "... RECIBOCOBROLINE"). The new Exception does not keep
            ' the original exception type or stack trace.
            Throw New Exception(Err.Description & " " & NodoID)
        Finally
            ' The Nothing check matters because cn is assigned inside the Try block and could
            ' still be unset if that assignment itself failed.
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetReciboCobroHDRConsolidado, but the reimbursement procedure decides which
    ''' headers come back.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con los Reintegro por integrar al servidor central")>
    Public Function GetReintegroHDRConsolidado() As DataSet

        Dim cnx As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim temp As New SqlCommand
        Dim objAdaptadorSQL As New SqlDataAdapter
        Dim dts As New DataSet

        cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmdSQL.Connection = cnx
        cmdSQL.CommandText = "sp_NORVALOR_REINTEGROHDR_Consolidado"
        cmdSQL.CommandType = CommandType.StoredProcedure

        objAdaptadorSQL.SelectCommand = cmdSQL
        objAdaptadorSQL.Fill(dts)

        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()

        Return dts

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Reintegro")>
    Public Function GetTablasReintegroByCodigoConsolidado(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet


        Dim Banco As String
        Dim cnx As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim temp As New SqlCommand
        Dim objAdaptadorSQL As New SqlDataAdapter
        Dim dts As New DataSet

        cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmdSQL.Connection = cnx


        cmdSQL.CommandText = "sp_NORVALOR_REINTEGRO_SelectRowConsolidado"
        cmdSQL.CommandType = CommandType.StoredProcedure
        cmdSQL.Parameters.Add("@NroDoc", SqlDbType.NVarChar).Value = NDocumento
        cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        objAdaptadorSQL.SelectCommand = cmdSQL
        objAdaptadorSQL.Fill(dts)


        ' As with receipts, the procedure must return the header set first and the line set
        ' second, or Tables(1) throws.
        dts.Tables(0).TableName = "HDR"
        dts.Tables(1).TableName = "LINE"


        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()


        Return dts

    End Function

    ''' <summary>
    ''' Same return convention as UpdateReciboCobroEnviadoConsolidado: at least one affected row
    ''' gives "SUCCESSFULL", zero gives "UNSUCCESSFULL", and errors come back as their message text.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del Reintegro")>
    Public Function UpdateReintegroEnviadoConsolidado(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim cnx As New SqlConnection
        Dim cmdSQL As New SqlCommand

        Try

            cnx.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdSQL.Connection = cnx

            cmdSQL.CommandText = "NORVALOR_UpdateReintegroEnviadoConsolidado"
            cmdSQL.CommandType = CommandType.StoredProcedure

            ' The document number is passed as @NroReInt here, unlike the @NroDoc name used when
            ' loading the same document.
            cmdSQL.Parameters.Add("@NroReInt", SqlDbType.NVarChar).Value = NumDoc
            cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmdSQL.Connection.Open()
            If cmdSQL.ExecuteNonQuery > 0 Then

                Return "SUCCESSFULL"
            Else

                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message
        Finally
            cnx.Dispose()
        End Try
    End Function

End Class
