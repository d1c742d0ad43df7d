Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.OracleClient
Imports System.Math
Imports System.Web.Script.Services
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Security.Cryptography
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs the parameterless currency procedure and returns its result sets, one DataTable per
    ''' set, in the order the procedure emits them. Fill opens the connection itself when it finds
    ''' it closed and closes it again afterwards, so the Close and Dispose that follow only release
    ''' the object. A database error is not caught here and reaches the web-service caller as a SOAP
    ''' fault rather than as a string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las monedas de SAP B1")>
    Public Function GetMonedasTiendaAll() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Every method shown here reads this same connection string member, so pointing it
        ' elsewhere redirects all of them at once.
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_MONEDA_SelectAll_tipoMoneda"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Looks up balance rows by code. Codigo goes to the search procedure as a typed NVarChar
    ''' parameter, so it travels as data and never becomes part of SQL text. Whatever result sets
    ''' the procedure returns come back unchanged; the method adds no filtering or validation of its
    ''' own.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetBuscarSaldoDisponible(ByVal Codigo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_SALDODISPONIBLE_BuscarSaldo"
        cm.CommandType = CommandType.StoredProcedure
        ' No size is given, so SqlClient sizes the parameter from the length of the string it
        ' receives.
        cm.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Forwards ten values to the subtracting insert-or-update procedure and turns the outcome into
    ''' a string: SUCCESSFULL when ExecuteNonQuery reports at least one affected row, UNSUCCESSFULL
    ''' when it reports zero or a negative count, and the exception message on any failure. Callers
    ''' therefore have to compare the exact text, because an error never surfaces as a SOAP fault.
    ''' The method does no arithmetic on MontoApertura or SaldoDisponible; it only passes them on.
    ''' </summary>
    <WebMethod(Description:="Actualiza un Registro en la tabla de saldo")>
    Public Function CreateUpdateSaldoDisponibleResta(ByVal CodigoTipoCaja As String, ByVal TipoCaja As String, ByVal CodigoMoneda As String, ByVal TipoMoneda As String, ByVal MontoApertura As Decimal, ByVal SaldoDisponible As Decimal, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String, ByVal EnviadoASAP As Boolean) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_SALDODISPONIBLE_Resta_InsertOrUpdate"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            cm.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
            cm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda
            cm.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            cm.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = MontoApertura
            cm.Parameters.Add("@SaldoDisponible", SqlDbType.Decimal).Value = SaldoDisponible
            ' Both date parameters take the server's current day, so the FechaCreacion and
            ' FechaModificacion arguments of this method never reach the procedure, unlike the
            ' Suma and plain variants below, which forward the caller's dates.
            cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
            cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
            cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP

            ' The connection is opened explicitly because ExecuteNonQuery, unlike a data adapter's
            ' Fill, needs an already open connection.
            cm.Connection.Open()

            ' ExecuteNonQuery returns the row count the procedure reports; if the procedure turns
            ' row counting off the result is -1, which falls into the UNSUCCESSFULL branch even
            ' when data was written.
            If (cm.ExecuteNonQuery > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Any exception from opening or executing lands here. The connection is disposed in
            ' place of the branch cleanup above, and the message text becomes the return value,
            ' sharing the same string channel as the two status words.
            cn.Dispose()
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Same shape as the subtracting method: the same ten parameters, the same three possible
    ''' results and the same cleanup. It differs in two points only: it runs the adding procedure,
    ''' and it sends the caller's FechaCreacion and FechaModificacion instead of today's date.
    ''' </summary>
    <WebMethod(Description:="Actualiza un Registro en la tabla de saldo (Suma)")>
    Public Function CreateUpdateSaldoDisponibleSuma(ByVal CodigoTipoCaja As String, ByVal TipoCaja As String, ByVal CodigoMoneda As String, ByVal TipoMoneda As String, ByVal MontoApertura As Decimal, ByVal SaldoDisponible As Decimal, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String, ByVal EnviadoASAP As Boolean) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_SALDODISPONIBLE_Suma_InsertOrUpdate"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            cm.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
            cm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda
            cm.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            cm.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = MontoApertura
            cm.Parameters.Add("@SaldoDisponible", SqlDbType.Decimal).Value = SaldoDisponible
            ' SqlDbType.Date carries only the calendar day. A caller's value of the 5th at 18:30
            ' therefore arrives as the 5th with no time, and two calls on the same day send
            ' identical dates.
            cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
            cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
            cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP

            cm.Connection.Open()

            If (cm.ExecuteNonQuery > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            cn.Dispose()
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' This is the third variant of the balance write, running the plain insert-or-update procedure
    ''' with the caller's dates as given. Its attribute text speaks of the Caja Operativa master,
    ''' but the command sent is the balance procedure; that master is written by
    ''' CreateUpdateCajaOperativa further down. Results follow the same SUCCESSFULL, UNSUCCESSFULL
    ''' or exception-message pattern.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Caja Operativa")>
    Public Function CreateUpdateSaldoDisponible(ByVal CodigoTipoCaja As String, ByVal TipoCaja As String, ByVal CodigoMoneda As String, ByVal TipoMoneda As String, ByVal MontoApertura As Decimal, ByVal SaldoDisponible As Decimal, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String, ByVal EnviadoASAP As Boolean) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_SALDODISPONIBLE_InsertOrUpdate"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            cm.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
            cm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda
            cm.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            cm.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = MontoApertura
            cm.Parameters.Add("@SaldoDisponible", SqlDbType.Decimal).Value = SaldoDisponible
            cm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
            cm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
            cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cm.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = EnviadoASAP

            cm.Connection.Open()

            If (cm.ExecuteNonQuery > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            cn.Dispose()
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Records one vault movement through the audit insert procedure. The connection is opened
    ''' before the parameters and command text are set, which works because only ExecuteNonQuery
    ''' needs them in place. Date, time and both stamps come from the server clock, never from the
    ''' caller. The method answers "0" whenever the procedure runs without an exception, and the
    ''' exception message otherwise, so callers test for the literal "0" rather than for
    ''' SUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Se realiza movimiento de la boveda")>
    Public Function CreateUpdate_AuditoriaBoveda(ByVal CodUsuario As String, ByVal NomUsuario As String, ByVal NumDoc As String, ByVal TipoDoc As String, ByVal CodigoTipoCaja As String, ByVal TipoCaja As String, ByVal CodigoMoneda As String, ByVal TipoMoneda As String, ByVal Monto As Decimal, ByVal SaldoAnterior As Decimal, ByVal Saldo As Decimal, ByVal TasaUSD As Decimal, ByVal TasaEUR As Decimal, ByVal TasaCOP As Decimal, ByVal Accion As String) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        Try

            cm.Connection = cn
            cm.Connection.Open()
            cm.Parameters.Add("@CodUsuario", SqlDbType.NVarChar).Value = CodUsuario
            cm.Parameters.Add("@NomUsuario", SqlDbType.NVarChar).Value = NomUsuario
            ' Fecha and Hora are read from the clock by two separate calls. A call made right at
            ' midnight can therefore pair the earlier day's date with a time just after midnight.
            cm.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
            cm.Parameters.Add("@Hora", SqlDbType.Time).Value = DateTime.Now.TimeOfDay
            cm.Parameters.Add("@NumDoc", SqlDbType.NVarChar).Value = NumDoc
            cm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
            cm.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            cm.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
            cm.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = CodigoMoneda
            cm.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            ' Monto, SaldoAnterior and Saldo are sent as given, and nothing here checks that Saldo
            ' equals SaldoAnterior plus or minus Monto. For example, 100, 500 and 400 are stored
            ' exactly as passed, so that agreement depends on the caller.
            cm.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto
            cm.Parameters.Add("@SaldoAnterior", SqlDbType.Decimal).Value = SaldoAnterior
            cm.Parameters.Add("@Saldo", SqlDbType.Decimal).Value = Saldo
            ' The three exchange rates are stored beside the movement unchanged; zero is accepted
            ' like any other value.
            cm.Parameters.Add("@TasaUSD", SqlDbType.Decimal).Value = TasaUSD
            cm.Parameters.Add("@TasaEUR", SqlDbType.Decimal).Value = TasaEUR
            cm.Parameters.Add("@TasaCOP", SqlDbType.Decimal).Value = TasaCOP
            cm.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DateTime.Now
            cm.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Now
            cm.Parameters.Add("@Accion", SqlDbType.NVarChar).Value = Accion

            'Aqui indicamos que vamos a usar un prcedimiento almacenado
            cm.CommandType = CommandType.StoredProcedure

            '-- Aqui determinamos el  nombre del prcedimiento almacenado que vamos a usar
            cm.CommandText = "NORVALOR_AUDITORIA_BOVEDA_INSERT_REGISTRO"

            ' The affected-row count is discarded, which is why success is signalled by the fixed
            ' "0" whatever the procedure reports.
            cm.ExecuteNonQuery()

            cm.Parameters.Clear()
            cm.Connection.Close()
            cm.Connection.Dispose()

            Return "0"

        Catch ex As Exception
            cn.Dispose()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns the branch data exactly as the parameterless procedure emits it. Like the other read
    ''' methods, it lets Fill manage the connection and does not trap database errors.
    ''' </summary>
    <WebMethod(Description:="Devuelve datos de la sucursal")>
    Public Function GetDatosSucursal() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_Sucursal"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' This is an unfiltered read of the Caja Operativa master. GetCajaOperativaSelectAll1 makes
    ''' the same kind of no-argument call to a separate procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Caja Operativa")>
    Public Function GetCajaOperativaAll() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_CAJAOPERATIVA_SelectAll"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Reads all egress opening records through a procedure without the NORVALOR prefix. The
    ''' single-record reads below split between a prefixed and an unprefixed procedure, so check
    ''' which one a caller relies on before changing either.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Apertura Caja Operativa")>
    Public Function GetAperturaCajaOperativaEgresoAll() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_APERTURACAJA_Egreso_SelectAll"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Caja Operativa, Recibe como Parametro Id. de la Caja Operativa")>
    Public Function GetCajaOperativaSelect(ByVal Caja As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_CAJAOPERATIVA_SelectRow"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@Id_CajaOperativa", SqlDbType.NVarChar).Value = Caja

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Takes no argument, although the attribute text mentions a code; the procedure alone decides
    ''' which rows come back.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Apertura de Caja Operativa, Recibe como Parametro el Codigo de la Apertura Caja Operativa")>
    Public Function GetCajaOperativaSelectPrincipalyAbiertas() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_CAJAOPERATIVA_SelectPRINCIPALYABIERTAS"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Returns the line rows for one opening number. The parameter is added before CommandType is
    ''' set; the order does not matter because both are read only when Fill runs the command.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla AperturaLine para hija")>
    Public Function GetCajaOperativaLineCompactaHija(ByVal NApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_APERTURACAJALINE_EGRESO_SelectRow_Compacta_Hija"
        cm.Parameters.Add("@NApertura", SqlDbType.NVarChar).Value = NApertura
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Reads a single opening record by Codigo through the prefixed egress procedure.
    ''' GetAperturaCajaOperativaSelect below passes the same kind of code to the unprefixed one.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Apertura de Caja Operativa, Recibe como Parametro el Codigo de la Apertura Caja Operativa")>
    Public Function GetAperturaCajaOperativaEgresoSelect(ByVal Codigo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_APERTURACAJA_Egreso_SelectRow"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' This is another full read of the Caja Operativa master, differing from GetCajaOperativaAll
    ''' only in the procedure it calls.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra caja operativa")>
    Public Function GetCajaOperativaSelectAll1() As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_CAJAOPERATIVA_SelectAll1"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Caja Operativa")>
    Public Function CreateUpdateCajaOperativa(ByVal Id_CajaOperativa As String, ByVal Descripcion As String, ByVal Fecha_Creacion As Date, ByVal Fecha_Modificacion As Date, ByVal Usuario As String, ByVal CuentaContable As String, ByVal ContraPartida As String, ByVal NombreCuenta As String, ByVal NombreCuenta1 As String, ByVal Tipocaja As Byte) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_CAJAOPERATIVA_InsertOrUpdateCajaOperativa"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@Id_CajaOperativa", SqlDbType.NVarChar).Value = Id_CajaOperativa
            cm.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            cm.Parameters.Add("@Fecha_Creacion", SqlDbType.DateTime).Value = Fecha_Creacion
            cm.Parameters.Add("@Fecha_Modificacion", SqlDbType.DateTime).Value = Fecha_Modificacion
            cm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cm.Parameters.Add("@CuentaContable", SqlDbType.NVarChar).Value = CuentaContable
            cm.Parameters.Add("@ContraPartida", SqlDbType.NVarChar).Value = ContraPartida
            cm.Parameters.Add("@NCuenta", SqlDbType.NVarChar).Value = NombreCuenta
            cm.Parameters.Add("@NCuenta1", SqlDbType.NVarChar).Value = NombreCuenta1
            ' Tipocaja arrives as a Byte but is bound as a Bit, so only two states can be stored.
            ' Zero becomes false and any other value becomes true.
            cm.Parameters.Add("@TipoCaja", SqlDbType.Bit).Value = Tipocaja
            cm.Connection.Open()

            If (cm.ExecuteNonQuery > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            cn.Dispose()
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Produces the next egress opening number as a string rather than a DataSet. The first column
    ''' of the first row is read, so an empty result set makes Rows(0) throw, and that reaches the
    ''' caller as a SOAP fault. A database null starts numbering at AP-00000001. Any other value is
    ''' converted to a string and handed to IncDecFunc with the mode SUMA, and IncDecFunc's result
    ''' is returned.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de Apertura Caja-Egresos")>
    Public Function GetNextAperturaCajaNumberEgresos() As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "SPGetNextAperturaCajaNumberEgresos"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        ' No Close follows here, because Fill closes the connection it opened itself.
        da.Fill(ds)

        If IsDBNull(ds.Tables(0).Rows(0)(0)) = True Then
            Return "AP-00000001"
        Else
            Return IncDecFunc(CStr(ds.Tables(0).Rows(0)(0)), "SUMA")
        End If

    End Function
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Apertura de Caja Operativa, Recibe como Parametro el Codigo de la Apertura Caja Operativa")>
    Public Function GetAperturaCajaOperativaSelect(ByVal Codigo As String) As DataSet

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_APERTURACAJA_Egreso_SelectRow"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Sets the previous balance of one opening by passing the code and amount unchanged to the
    ''' update procedure. If the procedure reports no affected row the answer is UNSUCCESSFULL, and
    ''' a database error returns the exception message, so only SUCCESSFULL confirms that a row was
    ''' touched.
    ''' </summary>
    <WebMethod(Description:="Actualiza el saldo anterior de la caja operativa - egresos")>
    Public Function UpdateCajaSaldoAnterior(ByVal codigo As String, ByVal Monto As Decimal) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_APERTURACAJA_UpdateSALDOANTERIOR"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@codigo", SqlDbType.NVarChar).Value = codigo
            cm.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto

            cm.Connection.Open()

            If (cm.ExecuteNonQuery > 0) Then
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cm.Parameters.Clear()
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            cn.Dispose()
            Return ex.Message

        End Try
    End Function
End Class
