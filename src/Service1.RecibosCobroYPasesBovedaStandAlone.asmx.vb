Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Web
Imports System.Drawing.Imaging
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "RECIBO DE COBRO STAND ALONE"
    ''' <summary>
    ''' Returns the receipt headers that the stand-alone procedure selects, as a DataSet. Nothing
    ''' here renames its tables, so they keep the default names Table, Table1 and so on. The method
    ''' takes no parameters, so the stored procedure alone decides which receipts are pending for
    ''' the central server.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las Recibo de Cobro por integrar al servidor central")>
    Public Function GetReciboCobroHDRStandAlone() As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        ' Each method in these files builds its own connection from
        ' NORVALOR_BACKOFICE_ConnectionString, so no connection or transaction is shared between
        ' web calls.
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBROHDR_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        ' The connection is never opened here: SqlDataAdapter.Fill opens a closed connection for
        ' the fill and closes it again, so the Close below only precedes Dispose. If Fill throws,
        ' the caller gets a SOAP fault and the lines below are skipped.
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Loads one receipt by the key of receipt number, register code and opening code. The result
    ''' has the two-table shape that CreateUpdateReciboCobroTransStandAlone reads: Tables(0) is the
    ''' header and Tables(1) holds the lines.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de ReciboCobro")>
    Public Function GetTablasReciboCobroByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBRO_SelectRowStandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd

        da.Fill(ds)

        ' Renaming by position needs the procedure to return at least two result sets, header
        ' first and then lines. With fewer sets, Tables(1) throws IndexOutOfRangeException and the
        ' caller gets a fault instead of a DataSet. The fixed names let clients address the tables
        ' as HDR and LINE after serialization.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Reports whether a receipt exists for the given number, register and opening. It judges only
    ''' by the row count of the first result set; no column value is inspected.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetReciboCobroExisteStandAlone(ByVal NumDoc As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBROHDR_Existe_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NumDoc
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' False comes from two cases: the procedure produced no result set at all, or its first
        ' set is empty. Any row gives True, so two matching rows also return True.
        If Not ds.Tables.Count = 0 Then
            If Not ds.Tables(0).Rows.Count = 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Marks a receipt as sent, using the same three-part key (number, register, opening) as the
    ''' lookups above.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del Recibo de Cobro")>
    Public Function UpdateReciboCobroEnviadoStandAlone(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdateReciboCobroEnviadoStandAlone"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NumDoc
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Connection.Open()

            ' ExecuteNonQuery returns the number of affected rows, so success means at least one
            ' row changed. Zero rows gives "UNSUCCESSFULL", and so does -1, which ExecuteNonQuery
            ' returns when the procedure runs with SET NOCOUNT ON.
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Errors come back as exception text in the return value, not as a SOAP fault. Callers
            ' must therefore treat any string other than "SUCCESSFULL" and "UNSUCCESSFULL" as an
            ' error message.
            Return ex.Message
        Finally
            ' This runs after either Return above as well as after an exception, so the connection
            ' opened in the Try block is always closed.
            conn.Close()
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Copies a receipt DataSet into the database inside one SqlTransaction. It inserts one header
    ''' from the first row of Tables(0), then one line per row of Tables(1). Either everything
    ''' commits, or the first error rolls everything back and the caller receives an exception
    ''' naming the stage. Example: a header plus three lines runs four inserts; if the third line
    ''' fails, none of the four remain and the message ends in " RECIBOCOBROLINE".
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")>
    Public Function CreateUpdateReciboCobroTransStandAlone(ByVal Recibo As DataSet) As String

        ' Tabla records which table is being written so the error message can name it. It stays
        ' Nothing until the header stage begins, so a failure before that point adds an empty
        ' suffix.
        Dim Tabla As String
        Dim conn As New SqlConnection
        Dim tran As SqlTransaction = Nothing

        Try

            Dim cmd As New SqlCommand

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Tabla = "RECIBOCOBROHDR"
            cmd.Connection = conn
            cmd.Connection.Open()
            ' The transaction is started after Open and attached to cmd before any
            ' ExecuteNonQuery. SqlClient refuses to run a command on a connection with a pending
            ' transaction unless the command's Transaction property is set.
            tran = conn.BeginTransaction()
            cmd.Transaction = tran

            ' Parameters are declared once by name and SQL type, then filled from same-named
            ' columns. The header row must therefore contain every column read below; a missing
            ' column makes Item throw, which rolls the transaction back.
            cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmd.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmd.Parameters.Add("@Hora", SqlDbType.Time)

            ' Only row 0 of the header table is read and any further header rows are ignored. An
            ' empty header table throws here, before anything has been inserted.
            cmd.Parameters("@NroRecibo").Value = Recibo.Tables(0).Rows(0).Item("NroRecibo")
            cmd.Parameters("@CodCliente").Value = Recibo.Tables(0).Rows(0).Item("CodCliente")
            cmd.Parameters("@NomCliente").Value = Recibo.Tables(0).Rows(0).Item("NomCliente")
            cmd.Parameters("@TotalDeuda").Value = Recibo.Tables(0).Rows(0).Item("TotalDeuda")
            cmd.Parameters("@TotalAbonado").Value = Recibo.Tables(0).Rows(0).Item("TotalAbonado")
            cmd.Parameters("@MontoSinAplicar").Value = Recibo.Tables(0).Rows(0).Item("MontoSinAplicar")
            cmd.Parameters("@TotalDeudaUSD").Value = Recibo.Tables(0).Rows(0).Item("TotalDeudaUSD")
            cmd.Parameters("@TotalAbonadoUSD").Value = Recibo.Tables(0).Rows(0).Item("TotalAbonadoUSD")
            cmd.Parameters("@MontoSinAplicarUSD").Value = Recibo.Tables(0).Rows(0).Item("MontoSinAplicarUSD")
            cmd.Parameters("@Fecha").Value = Recibo.Tables(0).Rows(0).Item("Fecha")
            cmd.Parameters("@CodCaja").Value = Recibo.Tables(0).Rows(0).Item("CodCaja")
            cmd.Parameters("@NomCaja").Value = Recibo.Tables(0).Rows(0).Item("NomCaja")
            cmd.Parameters("@EnviadoASAP").Value = Recibo.Tables(0).Rows(0).Item("EnviadoASAP")
            cmd.Parameters("@CodApertura").Value = Recibo.Tables(0).Rows(0).Item("CodApertura")
            cmd.Parameters("@NomVendedorPOS").Value = Recibo.Tables(0).Rows(0).Item("NomVendedorPOS")
            cmd.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cmd.Parameters("@Anulado").Value = Recibo.Tables(0).Rows(0).Item("Anulado")
            cmd.Parameters("@TasaUsd").Value = Recibo.Tables(0).Rows(0).Item("TasaUsd")
            cmd.Parameters("@TasaEUR").Value = Recibo.Tables(0).Rows(0).Item("TasaEUR")
            cmd.Parameters("@TasaCOP").Value = Recibo.Tables(0).Rows(0).Item("TasaCOP")
            cmd.Parameters("@FechaCreacion").Value = Recibo.Tables(0).Rows(0).Item("FechaCreacion")
            cmd.Parameters("@FechaModificacion").Value = Recibo.Tables(0).Rows(0).Item("FechaModificacion")
            cmd.Parameters("@Hora").Value = Recibo.Tables(0).Rows(0).Item("Hora")

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROHDR_STANDALONE"
            cmd.ExecuteNonQuery()
            ' The line procedure takes a different parameter set, so the header parameters are
            ' cleared; otherwise they would still be sent with every line insert.
            cmd.Parameters.Clear()

            cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            cmd.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmd.Parameters.Add("@CodCajaFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodAperturaFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmd.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmd.Parameters.Add("@Hora", SqlDbType.Time)
            cmd.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            Dim x As Integer

            Tabla = "RECIBOCOBROLINE"
            cmd.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROLINE_STANDALONE"

            ' The same command and parameter objects are reused for each line; only their values
            ' are overwritten, so each ExecuteNonQuery sends the current row. With zero lines the
            ' body never runs and only the header is committed. Rows are read whatever their
            ' RowState, so rows marked Deleted must not be present: reading Item on them throws
            ' and aborts the whole transaction.
            For x = 0 To Recibo.Tables(1).Rows.Count - 1

                cmd.Parameters("@NroRecibo").Value = Recibo.Tables(1).Rows(x).Item("NroRecibo")
                cmd.Parameters("@NFactura").Value = Recibo.Tables(1).Rows(x).Item("NFactura")
                cmd.Parameters("@NroCobro").Value = Recibo.Tables(1).Rows(x).Item("NroCobro")
                cmd.Parameters("@RefFactCredito").Value = Recibo.Tables(1).Rows(x).Item("RefFactCredito")
                cmd.Parameters("@TotalDeuda").Value = Recibo.Tables(1).Rows(x).Item("TotalDeuda")
                cmd.Parameters("@TotalAbonado").Value = Recibo.Tables(1).Rows(x).Item("TotalAbonado")
                cmd.Parameters("@MontoSinAplicar").Value = Recibo.Tables(1).Rows(x).Item("MontoSinAplicar")
                cmd.Parameters("@TotalDeudaUSD").Value = Recibo.Tables(1).Rows(x).Item("TotalDeudaUSD")
                cmd.Parameters("@TotalAbonadoUSD").Value = Recibo.Tables(1).Rows(x).Item("TotalAbonadoUSD")
                cmd.Parameters("@MontoSinAplicarUSD").Value = Recibo.Tables(1).Rows(x).Item("MontoSinAplicarUSD")
                cmd.Parameters("@Fecha").Value = Recibo.Tables(1).Rows(x).Item("Fecha")
                cmd.Parameters("@CodCaja").Value = Recibo.Tables(1).Rows(x).Item("CodCaja")
                cmd.Parameters("@NomCaja").Value = Recibo.Tables(1).Rows(x).Item("NomCaja")
                cmd.Parameters("@CodApertura").Value = Recibo.Tables(1).Rows(x).Item("CodApertura")
                cmd.Parameters("@FechaFactura").Value = Recibo.Tables(1).Rows(x).Item("FechaFactura")
                cmd.Parameters("@CodCajaFactura").Value = Recibo.Tables(1).Rows(x).Item("CodCajaFactura")
                cmd.Parameters("@CodAperturaFactura").Value = Recibo.Tables(1).Rows(x).Item("CodAperturaFactura")
                cmd.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(1).Rows(x).Item("CodigoVendedorPOS")
                cmd.Parameters("@Anulado").Value = Recibo.Tables(1).Rows(x).Item("Anulado")
                cmd.Parameters("@TasaUsd").Value = Recibo.Tables(1).Rows(x).Item("TasaUsd")
                cmd.Parameters("@TasaEUR").Value = Recibo.Tables(1).Rows(x).Item("TasaEUR")
                cmd.Parameters("@TasaCOP").Value = Recibo.Tables(1).Rows(x).Item("TasaCOP")
                cmd.Parameters("@FechaCreacion").Value = Recibo.Tables(1).Rows(x).Item("FechaCreacion")
                cmd.Parameters("@FechaModificacion").Value = Recibo.Tables(1).Rows(x).Item("FechaModificacion")
                cmd.Parameters("@Hora").Value = Recibo.Tables(1).Rows(x).Item("Hora")
                cmd.Parameters("@NumFactFiscal").Value = Recibo.Tables(1).Rows(x).Item("NumFactFiscal")

                cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.Clear()
            ' Commit runs only after every line insert has succeeded. The Return that follows
            ' still passes through Finally, which closes the connection.
            tran.Commit()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Err.Description holds the same text as ex.Message here. tran.Connection becomes
            ' Nothing once the transaction has been committed or rolled back, and the check skips
            ' Rollback in that case. Throwing a new Exception gives the caller a SOAP fault with
            ' the message and the table name, but the original exception type and stack trace are
            ' lost.
            Dim msgError As String = Err.Description & " " & Tabla
            If tran IsNot Nothing AndAlso tran.Connection IsNot Nothing Then tran.Rollback()
            Throw New Exception(msgError)

        Finally
            conn.Close()
            conn.Dispose()
        End Try

    End Function
#End Region

#Region "PASE A BOVEDA STAND ALONE"
    ''' <summary>
    ''' Uses the same pattern as the receipt header listing, for vault transfers. There are no
    ''' parameters, so the procedure alone decides which headers are returned.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las Pase a Boveda por integrar al servidor central")>
    Public Function GetPaseBovedaHDRStandAlone() As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_BOVEDAHDR_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Boveda")>
    Public Function GetTablasPaseBovedaByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_BOVEDA_SelectRowStandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd

        da.Fill(ds)

        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Checks whether a vault transfer exists. It returns True as soon as the first result set
    ''' holds any row, and False when there is no result set or the set is empty.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetPaseBovedaExisteStandAlone(ByVal NumDoc As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_BOVEDAHDR_Existe_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NumDoc
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If Not ds.Tables.Count = 0 Then
            If Not ds.Tables(0).Rows.Count = 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Sets the sent status of a vault transfer. It returns "SUCCESSFULL" only when at least one
    ''' row was affected and "UNSUCCESSFULL" otherwise. On any error it returns the exception
    ''' message as a plain string, so callers must compare against the exact success text.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del Pase a Boveda")>
    Public Function UpdatePaseBovedaEnviadoStandAlone(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdatePaseBovedaEnviadoStandAlone"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NumDoc
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Connection.Open()

            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Close()
            conn.Dispose()
        End Try


    End Function

#End Region

End Class
