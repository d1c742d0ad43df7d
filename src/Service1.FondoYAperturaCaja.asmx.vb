Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.OracleClient
Imports System.EnterpriseServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "WebMethods: FONDO DE CAJA"
    ''' <summary>
    ''' Runs a stored procedure filtered by register, opening code and POS seller and returns its
    ''' result sets. Fill opens and closes the connection itself, and exceptions propagate.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con saldo del fondo de caja")>
    Public Function GetFondoDeCaja(ByVal CodCaja As String, ByVal CodApertuara As String, ByVal CodVendedorPOS As String) As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Uses the back-office connection string without the module qualifier used in the invoice
        ' methods.
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_FONDOCAJA_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        ' This parameter name must match the stored procedure's parameter spelling exactly, or SQL
        ' Server rejects the call.
        cmd.Parameters.Add("@CodApertuara", SqlDbType.NVarChar).Value = CodApertuara
        cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = CodVendedorPOS

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Computes the next cash-fund number for a register. It reads the register's series, asks a
    ''' stored procedure for the latest number, and either restarts at series + "-000001" or hands
    ''' the value to IncDecFunc with "SUMA". With series "A1", a NULL or purely numeric latest value
    ''' gives "A1-000001". Any other value is passed to IncDecFunc unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de apertura de caja")>
    Public Function GetNextNumberFDC(ByVal CodCaja As String) As String

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim Valor As String
        Dim dsSerieCaja As New DataSet

        ' Table 0 must contain at least one row with CodSeriePOS; otherwise Rows(0) throws before
        ' any query runs.
        dsSerieCaja = GetCajaSelectCorrelativos(CodCaja)

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_FONDOCAJAHDR_GetNextNumberFDC_ByCaja"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodSerieCaja", SqlDbType.NVarChar).Value = dsSerieCaja.Tables(0).Rows(0).Item("CodSeriePOS")

        da.SelectCommand = cmd
        da.Fill(ds)

        ' A NULL means the procedure found no previous number for this series, so numbering starts
        ' at 000001.
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) = True Then
            Valor = dsSerieCaja.Tables(0).Rows(0).Item("CodSeriePOS") & "-" & "000001"
        Else

            ' A purely numeric value has no series prefix, so numbering restarts under the
            ' series-prefixed format instead of being incremented.
            If IsNumeric(ds.Tables(0).Rows(0).Item(0)) = True Then
                Valor = dsSerieCaja.Tables(0).Rows(0).Item("CodSeriePOS") & "-" & "000001"
            Else
                Valor = IncDecFunc(ds.Tables(0).Rows(0).Item(0), "SUMA")
            End If

        End If

        Return Valor

    End Function

    ''' <summary>
    ''' Inserts one cash-fund header and its lines inside a single transaction, so both are stored
    ''' together or not at all. Table 0 row 0 is the header and table 1 holds the lines. On any
    ''' failure it throws a new exception whose message is the error text followed by the table
    ''' being written. Disposing the connection with the transaction still pending rolls it back.
    ''' </summary>
    <WebMethod(Description:="Envia factura en espera al POS")>
    Public Function CreateUpdateFondoDeCaja(ByVal DatosFDC As DataSet) As String

        Dim TablaFondoCajaError As String

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        Try


            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            ' Tracks which insert is running, so the thrown message names the header or line
            ' table.
            TablaFondoCajaError = "FONDOCAJAHDR"
            cmd.Connection = cn
            cmd.Connection.Open()
            ' The transaction must be assigned to the command; a command on a connection with a
            ' pending local transaction fails unless its Transaction is set.
            cmd.Transaction = cn.BeginTransaction()

            ' Parameters are declared once with their SQL types and filled afterwards, so the line
            ' insert below can reuse the same pattern.
            cmd.Parameters.Add("@NroFDC", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@MontoApertura", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoAperturaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@SaldoFDC", SqlDbType.Decimal)
            cmd.Parameters.Add("@SaldoFDCUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoSerieCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaHora", SqlDbType.DateTime)

            cmd.Parameters("@NroFDC").Value = DatosFDC.Tables(0).Rows(0).Item("NroFDC")
            cmd.Parameters("@CodApertura").Value = DatosFDC.Tables(0).Rows(0).Item("CodApertura")
            cmd.Parameters("@CodCaja").Value = DatosFDC.Tables(0).Rows(0).Item("CodCaja")
            cmd.Parameters("@NomCaja").Value = DatosFDC.Tables(0).Rows(0).Item("NomCaja")
            ' The stored date is the server's current date, not a value from the DataSet;
            ' FechaHora is likewise the server clock.
            cmd.Parameters("@Fecha").Value = Date.Today
            cmd.Parameters("@MontoApertura").Value = DatosFDC.Tables(0).Rows(0).Item("MontoApertura")
            cmd.Parameters("@MontoAperturaUSD").Value = DatosFDC.Tables(0).Rows(0).Item("MontoAperturaUSD")
            cmd.Parameters("@SaldoFDC").Value = DatosFDC.Tables(0).Rows(0).Item("SaldoFDC")
            cmd.Parameters("@SaldoFDCUSD").Value = DatosFDC.Tables(0).Rows(0).Item("SaldoFDCUSD")
            cmd.Parameters("@SaldoFDC").Value = DatosFDC.Tables(0).Rows(0).Item("SaldoFDC")
            cmd.Parameters("@CodVendedorPOS").Value = DatosFDC.Tables(0).Rows(0).Item("CodVendedorPOS")
            cmd.Parameters("@NomVendedorPOS").Value = DatosFDC.Tables(0).Rows(0).Item("NomVendedorPOS")
            cmd.Parameters("@CodigoSerieCaja").Value = DatosFDC.Tables(0).Rows(0).Item("CodigoSerieCaja")
            cmd.Parameters("@FechaHora").Value = Date.Now

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_FONDOCAJAHDR"
            cmd.ExecuteNonQuery()
            ' Clearing is required because the line insert reuses names like @NroFDC, and adding
            ' them again without clearing would fail on duplicates.
            cmd.Parameters.Clear()

            cmd.Parameters.Add("@NroFDC", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Numlinea", SqlDbType.Int)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoBs", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEur", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)

            TablaFondoCajaError = "FONDOCAJALINE"
            ' CommandType is still StoredProcedure from the header insert.
            cmd.CommandText = "NORVALOR_INSERTAR_FONDOCAJALINE"

            ' With no line rows, only the header is committed.
            If DatosFDC.Tables(1).Rows.Count > 0 Then

                For i As Integer = 0 To DatosFDC.Tables(1).Rows.Count - 1

                    ' Rows marked Deleted are skipped, because reading Item on a deleted row
                    ' throws.
                    If DatosFDC.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then

                        cmd.Parameters("@NroFDC").Value = DatosFDC.Tables(1).Rows(i).Item("NroFDC")
                        cmd.Parameters("@Numlinea").Value = DatosFDC.Tables(1).Rows(i).Item("Numlinea")
                        cmd.Parameters("@CodApertura").Value = DatosFDC.Tables(1).Rows(i).Item("CodApertura")
                        cmd.Parameters("@CodCaja").Value = DatosFDC.Tables(1).Rows(i).Item("CodCaja")
                        cmd.Parameters("@NomCaja").Value = DatosFDC.Tables(1).Rows(i).Item("NomCaja")
                        ' Each line also gets the server's current date rather than a value from
                        ' the row.
                        cmd.Parameters("@Fecha").Value = Date.Today
                        cmd.Parameters("@TipoMoneda").Value = DatosFDC.Tables(1).Rows(i).Item("TipoMoneda")
                        cmd.Parameters("@Monto").Value = DatosFDC.Tables(1).Rows(i).Item("Monto")
                        cmd.Parameters("@MontoBs").Value = DatosFDC.Tables(1).Rows(i).Item("MontoBs")
                        cmd.Parameters("@MontoUSD").Value = DatosFDC.Tables(1).Rows(i).Item("MontoUSD")
                        cmd.Parameters("@CodVendedorPOS").Value = DatosFDC.Tables(1).Rows(i).Item("CodVendedorPOS")
                        cmd.Parameters("@NomVendedorPOS").Value = DatosFDC.Tables(1).Rows(i).Item("NomVendedorPOS")
                        cmd.Parameters("@TasaUsd").Value = DatosFDC.Tables(1).Rows(i).Item("TasaUsd")
                        cmd.Parameters("@TasaEur").Value = DatosFDC.Tables(1).Rows(i).Item("TasaEur")
                        cmd.Parameters("@TasaCOP").Value = DatosFDC.Tables(1).Rows(i).Item("TasaCOP")

                        ' The same command and parameter objects are reused per line; only their
                        ' values change between executions.
                        cmd.ExecuteNonQuery()

                    End If

                Next

            End If

            ' Commit happens only after the header and every line insert succeeded.
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception

            ' Err.Description holds the caught exception's message; the original exception is not
            ' attached as an inner exception.
            Throw New Exception(Err.Description & " " & TablaFondoCajaError)

        Finally
            ' Dispose runs on success and on failure; on failure it ends the uncommitted
            ' transaction.
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs a stored procedure totalling the cash funds for an opening and seller and returns its
    ''' result sets. Fill manages the connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de apertura de caja")>
    Public Function GetTotalFondoCajaByCodApertura(ByVal CodApertura As String, CodVendedorPOS As String) As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_FONDOCAJA_GetTotalFondosByCodApertura"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = CodVendedorPOS

        da.SelectCommand = cmd
        da.Fill(ds)

        Return ds

    End Function
#End Region

#Region "WebMethods: APERTURA DE CAJA"
    ''' <summary>
    ''' Gets the latest opening number from a stored procedure: NULL yields "000001", and any other
    ''' value goes to IncDecFunc with "SUMA". Unlike GetNextAperturaCajaNumberNew, there is no
    ''' numeric check and no series prefix.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de apertura de caja (Obsoleta)")>
    Public Function GetNextAperturaCajaNumber() As String

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim Valor As String

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_POSGetNextAperturaCajaNumber"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) = True Then
            Valor = "000001"
        Else
            Valor = IncDecFunc(ds.Tables(0).Rows(0).Item(0), "SUMA")
        End If

        Return Valor

    End Function

    ''' <summary>
    ''' Computes the next opening number for one register. The prefix is the branch code followed by
    ''' the register's series. With branch "S" and series "C2", a NULL or numeric latest value gives
    ''' "SC2-000001"; any other value goes to IncDecFunc with "SUMA".
    ''' </summary>
    <WebMethod(Description:="Devuelve string con Proximo Numero del maestro de apertura de caja")>
    Public Function GetNextAperturaCajaNumberNew(ByVal CodCaja As String) As String

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim Valor As String
        Dim dsParam As New DataSet
        ' The returned DataSet must contain a table named "Sucursal" with at least one row;
        ' otherwise building the prefix throws.
        dsParam = GetParametrizacionSelectAll()
        Dim dsSerieCaja As New DataSet
        ' This lookup must return a row with CodSeriePOS, both for the query parameter and for the
        ' prefix.
        dsSerieCaja = GetCajaSelectCorrelativos(CodCaja)

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_POSGetNextAperturaCajaNumberNew"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodSerieCaja", SqlDbType.NVarChar).Value = dsSerieCaja.Tables(0).Rows(0).Item("CodSeriePOS")

        da.SelectCommand = cmd
        da.Fill(ds)

        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) = True Then
            Valor = dsParam.Tables("Sucursal").Rows(0).Item("CodigoSucursal") & dsSerieCaja.Tables(0).Rows(0).Item("CodSeriePOS") & "-" & "000001"
        Else

            ' A numeric value carries no prefix, so numbering restarts under the branch-and-series
            ' format.
            If IsNumeric(ds.Tables(0).Rows(0).Item(0)) = True Then
                Valor = dsParam.Tables("Sucursal").Rows(0).Item("CodigoSucursal") & dsSerieCaja.Tables(0).Rows(0).Item("CodSeriePOS") & "-" & "000001"
            Else
                Valor = IncDecFunc(ds.Tables(0).Rows(0).Item(0), "SUMA")
            End If

        End If

        Return Valor

    End Function

    ''' <summary>
    ''' Returns False when the stored procedure's first value is greater than zero and True
    ''' otherwise, so a count of 1 means the number is already taken.
    ''' </summary>
    <WebMethod(Description:="Verifica si el Proximo Numero del maestro de apertura de caja esta disponible")>
    Public Function VerificaNextAperturaCajaNumberDisponible(ByVal CodApertura As String) As Boolean

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_POSVerificaNextAperturaCajaNumber"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd
        da.Fill(ds)

        If ds.Tables(0).Rows(0).Item(0) > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Sends one opening record to an insert-or-update stored procedure. It returns "SUCCESSFULL"
    ''' when at least one row was affected, "UNSUCCESSFULL" otherwise, and the exception message on
    ''' failure. Dates are taken from the server clock: FechaApertura, FechaCreacion and
    ''' FechaModificacion get today's date at midnight, and FechaHoraArqueo gets the current date
    ''' and time.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una apertura de caja")>
    Public Function CreateUpdateAperturaCaja(ByVal CodApertura As String, ByVal CodCaja As String, ByVal NomCaja As String, _
                                ByVal FechaApertura As String, ByVal MontoApertura As Decimal, ByVal Arqueo As Boolean, _
                                ByVal CodigoVendedorSAP As String, ByVal NombreVendedorSAP As String, _
                                ByVal CodigoVendedorPOS As String, ByVal NombreVendedorPOS As String, _
                                ByVal Comentario As String, ByVal FechaCreacion As DateTime, _
                                ByVal FechaModificacion As DateTime, ByVal Usuario As String, _
                                ByVal FechaHoraArqueo As DateTime, ByVal Orden As Integer) As String

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateAperturaCaja"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar).Value = NomCaja
            cmd.Parameters.Add("@FechaApertura", SqlDbType.Date).Value = Date.Today
            cmd.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = MontoApertura
            cmd.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
            cmd.Parameters.Add("@Arqueo", SqlDbType.Bit).Value = Arqueo
            cmd.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar).Value = CodigoVendedorSAP
            cmd.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar).Value = NombreVendedorSAP
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            cmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar).Value = NombreVendedorPOS
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Comentario
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = Date.Today
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Date.Today
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cmd.Parameters.Add("@FechaHoraArqueo", SqlDbType.DateTime).Value = DateTime.Now

            ' An explicit Open is needed for ExecuteNonQuery; Finally disposes the connection on
            ' every path.
            cmd.Connection.Open()

            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            End If

            Return "UNSUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Runs a stored procedure for one register and opening date and returns its result sets. Fill
    ''' opens and closes the connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con apertura por caja")>
    Public Function GetAperturaCajaporCaja(ByVal CodCaja As String, ByVal FechaApertura As Date) As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.Parameters.Add("CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("FechaApertura", SqlDbType.Date).Value = FechaApertura
        cmd.CommandText = "NORVALOR_APERTURACAJA_porCaja"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Runs a parameterless stored procedure and returns all of its result sets.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetAperturaCajaAll() As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_APERTURACAJA_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns the first column of the first row as a Double. If the procedure returns no rows,
    ''' Rows(0) throws; if it returns NULL, the conversion to Double throws. The Cobrada flag is
    ''' sent as a bit parameter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetTotalFacturadoImpresora(ByVal CodCaja As String, ByVal CodApertura As String, ByVal Cobrada As Boolean) As Double

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_TotalFacturadoImpresora"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@Cobrada", SqlDbType.Bit).Value = Cobrada

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds.Tables(0).Rows(0).Item(0)

    End Function

    ''' <summary>
    ''' Same as GetTotalFacturadoImpresora but without the Cobrada filter, calling a separate
    ''' procedure. The same no-row and NULL rules apply.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetTotalFacturadoImpresora1(ByVal CodCaja As String, ByVal CodApertura As String) As Double

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_TotalFacturadoImpresora1"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds.Tables(0).Rows(0).Item(0)

    End Function

    ''' <summary>
    ''' Passes opening, seller, collection type, report type and currency to a stored procedure and
    ''' returns its result sets. Fill opens and closes the connection itself, and exceptions
    ''' propagate to the caller.
    ''' </summary>
    <WebMethod(Description:="Obtiene los montos para el arqueo por vendedor")>
    Public Function GetArqueoCaja_Movimientos(ByVal CodApertura As String, ByVal CodigoVendedorPOS As String, ByVal TipoCobro As String, ByVal TipoReporte As String, ByVal TipoMoneda As String) As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_Get_ARQUEOCAJA_Movimientos"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        cmd.Parameters.Add("@TipoCobro", SqlDbType.NVarChar).Value = TipoCobro
        cmd.Parameters.Add("@TipoReporte", SqlDbType.NVarChar).Value = TipoReporte
        cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        Return ds

    End Function

#End Region


End Class
