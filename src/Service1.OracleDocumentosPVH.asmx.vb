Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web.UI
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Writes one row into ARINMN from 38 string arguments and reports the outcome as text: the
    ''' exact string SUCCESSFULL when the insert runs, or the full exception text when anything
    ''' fails. ASMX exposes each parameter name as a SOAP element, so renaming a parameter changes
    ''' the contract callers rely on.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla ARNMN del ERP NAF")>
    Public Function INSERT_ARINMN_ORACLE(ByVal NO_CIA As String,
                                             ByVal CENTRO As String,
                                             ByVal TIPO_DOC As String,
                                             ByVal ANO As String,
                                             ByVal RUTA As String,
                                             ByVal NO_DOCU As String,
                                             ByVal NO_LINEA As String,
                                             ByVal BODEGA As String,
                                             ByVal CLASE As String,
                                             ByVal CATEGORIA As String,
                                             ByVal NO_ARTI As String,
                                             ByVal COSTO_UNI As String,
                                             ByVal FECHA As String,
                                             ByVal UNIDADES As String,
                                             ByVal MONTO As String,
                                             ByVal COSTO As String,
                                             ByVal COSTO_ANT As String,
                                             ByVal VENDEDOR As String,
                                             ByVal VENTA As String,
                                             ByVal DESCUENTO As String,
                                             ByVal IND_OFERTA As String,
                                             ByVal TIPO_REFE As String,
                                             ByVal NO_REFE As String,
                                             ByVal CONDUCE As String,
                                             ByVal OBSERV1 As String,
                                             ByVal NO_PROVE As String,
                                             ByVal TIME_STAMP As String,
                                             ByVal MES As String,
                                             ByVal PERIODO_PROCE As String,
                                             ByVal SEMANA As String,
                                             ByVal CENTRO_COSTO As String,
                                             ByVal CANTIDAD_RECIBIDA As String,
                                             ByVal BODEGA2 As String,
                                             ByVal RAZON As String,
                                             ByVal TSTAMP As String,
                                             ByVal PEDIDO_ORIGINAL As String,
                                             ByVal usuario As String,
                                             ByVal TERMINAL As String
                                          ) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        ' The statement uses Oracle bind names :p0 to :p37. The column list, the placeholder list
        ' and the Valores array must stay the same length and in the same order, so a new column
        ' needs a placeholder and an array entry at the same position. Caller data never enters
        ' the SQL text; it only arrives through the bound values.
        sqlstr = "INSERT INTO ARINMN (NO_CIA,
                                                    CENTRO,
                                                    TIPO_DOC,
                                                    ANO,
                                                    RUTA,
                                                    NO_DOCU,
                                                    NO_LINEA,
                                                    BODEGA,
                                                    CLASE,
                                                    CATEGORIA,
                                                    NO_ARTI,
                                                    COSTO_UNI,
                                                    FECHA,
                                                    UNIDADES,
                                                    MONTO,
                                                    COSTO,
                                                    COSTO_ANT,
                                                    VENDEDOR,
                                                    VENTA,
                                                    DESCUENTO,
                                                    IND_OFERTA,
                                                    TIPO_REFE,
                                                    NO_REFE,
                                                    CONDUCE,
                                                    OBSERV1,
                                                    NO_PROVE,
                                                    TIME_STAMP,
                                                    MES,
                                                    PERIODO_PROCE,
                                                    SEMANA,
                                                    CENTRO_COSTO,
                                                    CANTIDAD_RECIBIDA,
                                                    BODEGA2,
                                                    RAZON,
                                                    TSTAMP,
                                                    PEDIDO_ORIGINAL,
                                                    USUARIO,
                                                    TERMINAL )
                                          VALUES
                                          (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9,
                                          :p10, :p11, :p12, :p13, :p14, :p15, :p16, :p17, :p18, :p19,
                                          :p20, :p21, :p22, :p23, :p24, :p25, :p26, :p27, :p28, :p29,
                                          :p30, :p31, :p32, :p33, :p34, :p35, :p36, :p37)"

        ' The array index equals the bind number. For example, Valores(12) is FECHA, bound as p12,
        ' and it lands in the thirteenth listed column, FECHA. Every value stays a string, so the
        ' database converts text into each column's type, and a date or number text it cannot read
        ' makes the insert fail into the Catch below.
        Dim Valores() As String = {NO_CIA,
                                   CENTRO,
                                   TIPO_DOC,
                                   ANO,
                                   RUTA,
                                   NO_DOCU,
                                   NO_LINEA,
                                   BODEGA,
                                   CLASE,
                                   CATEGORIA,
                                   NO_ARTI,
                                   COSTO_UNI,
                                   FECHA,
                                   UNIDADES,
                                   MONTO,
                                   COSTO,
                                   COSTO_ANT,
                                   VENDEDOR,
                                   VENTA,
                                   DESCUENTO,
                                   IND_OFERTA,
                                   TIPO_REFE,
                                   NO_REFE,
                                   CONDUCE,
                                   OBSERV1,
                                   NO_PROVE,
                                   TIME_STAMP,
                                   MES,
                                   PERIODO_PROCE,
                                   SEMANA,
                                   CENTRO_COSTO,
                                   CANTIDAD_RECIBIDA,
                                   BODEGA2,
                                   RAZON,
                                   TSTAMP,
                                   PEDIDO_ORIGINAL,
                                   usuario,
                                   TERMINAL}

        Try
            ' The Using block disposes the connection on every exit, including the Return inside
            ' it and an exception thrown by Open or by the insert. The connection string is read
            ' anew on each call.
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            For i As Integer = 0 To Valores.Length - 1
                ' The two-operand If yields the string itself unless it is Nothing, in which case
                ' DBNull.Value is bound and the column gets SQL NULL. An argument left as Nothing
                ' therefore becomes NULL instead of failing the bind. The names p0, p1 and so on
                ' are written without the colon used in the SQL text.
                cmd.Parameters.AddWithValue("p" & i, If(CObj(Valores(i)), DBNull.Value))
            Next
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' ExecuteReader is what runs the INSERT here. No transaction is opened on the
            ' connection, so the row stands on its own as the statement completes and cannot be
            ' undone together with rows written by other calls.
            dr = cmd.ExecuteReader
            conn.Close()
            ' Callers must compare against this exact spelling to detect success, because failures
            ' also come back as ordinary strings.
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' Failures set the errores field to 1 and return the exception's ToString, which
            ' carries its type, message and stack trace. No method in this class sets errores back
            ' to 0.
            errores = 1
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Writes one row into ARINMEH from 29 string arguments, using the same pattern as
    ''' INSERT_ARINMN_ORACLE: bind every value by position, run the insert on a fresh connection,
    ''' and answer SUCCESSFULL or the exception text.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla ARINMEH del ERP NAF")>
    Public Function INSERT_ARINMEH_ORACLE(ByVal NO_CIA As String,
                                             ByVal CENTRO As String,
                                             ByVal TIPO_DOC As String,
                                             ByVal PERIODO As String,
                                             ByVal RUTA As String,
                                             ByVal NO_DOCU As String,
                                             ByVal FECHA As String,
                                             ByVal NO_FISICO As String,
                                             ByVal SERIE_FISICO As String,
                                             ByVal CONDUCE As String,
                                             ByVal NO_PROVE As String,
                                             ByVal TIPO_REFE As String,
                                             ByVal NO_REFE As String,
                                             ByVal SERIE_REFE As String,
                                             ByVal NO_DOCU_REFE As String,
                                             ByVal IMP_VENTAS As String,
                                             ByVal DESCUENTO As String,
                                             ByVal MOV_TOT As String,
                                             ByVal TOT_ART_IV As String,
                                             ByVal OBSERV1 As String,
                                             ByVal TIPO_CAMBIO As String,
                                             ByVal MES As String,
                                             ByVal SEMANA As String,
                                             ByVal IND_SEM As String,
                                             ByVal FECHA_APLICACION As String,
                                             ByVal TSTAMP As String,
                                             ByVal NO_TRASLADO As String,
                                             ByVal usuario As String,
                                             ByVal TERMINAL As String
                                          ) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        ' Twenty-nine columns pair with :p0 to :p28; for example, the last placeholder :p28
        ' receives TERMINAL, the twenty-ninth array entry. A mismatch between the lists shows up
        ' only at run time, as an Oracle error text returned to the caller.
        sqlstr = "INSERT INTO ARINMEH (NO_CIA,
                                                    CENTRO,
                                                    TIPO_DOC,
                                                    PERIODO,
                                                    RUTA,
                                                    NO_DOCU,
                                                    FECHA,
                                                    NO_FISICO,
                                                    SERIE_FISICO,
                                                    CONDUCE,
                                                    NO_PROVE,
                                                    TIPO_REFE,
                                                    NO_REFE,
                                                    SERIE_REFE,
                                                    NO_DOCU_REFE,
                                                    IMP_VENTAS,
                                                    DESCUENTO,
                                                    MOV_TOT,
                                                    TOT_ART_IV,
                                                    OBSERV1,
                                                    TIPO_CAMBIO,
                                                    MES,
                                                    SEMANA,
                                                    IND_SEM,
                                                    FECHA_APLICACION,
                                                    TSTAMP,
                                                    NO_TRASLADO,
                                                    USUARIO,
                                                    TERMINAL )
                                          VALUES
                                          (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9,
                                          :p10, :p11, :p12, :p13, :p14, :p15, :p16, :p17, :p18, :p19,
                                          :p20, :p21, :p22, :p23, :p24, :p25, :p26, :p27, :p28)"

        ' Order here is the contract with the column list. Swapping two entries, such as MES and
        ' SEMANA at indexes 21 and 22, could still execute but would store each value in the
        ' other's column.
        Dim Valores() As String = {NO_CIA,
                                   CENTRO,
                                   TIPO_DOC,
                                   PERIODO,
                                   RUTA,
                                   NO_DOCU,
                                   FECHA,
                                   NO_FISICO,
                                   SERIE_FISICO,
                                   CONDUCE,
                                   NO_PROVE,
                                   TIPO_REFE,
                                   NO_REFE,
                                   SERIE_REFE,
                                   NO_DOCU_REFE,
                                   IMP_VENTAS,
                                   DESCUENTO,
                                   MOV_TOT,
                                   TOT_ART_IV,
                                   OBSERV1,
                                   TIPO_CAMBIO,
                                   MES,
                                   SEMANA,
                                   IND_SEM,
                                   FECHA_APLICACION,
                                   TSTAMP,
                                   NO_TRASLADO,
                                   usuario,
                                   TERMINAL}

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            For i As Integer = 0 To Valores.Length - 1
                ' Nothing becomes DBNull.Value, so absent arguments are stored as NULL. Every
                ' other value, including amounts such as IMP_VENTAS or TIPO_CAMBIO, is sent as
                ' text for the database to convert.
                cmd.Parameters.AddWithValue("p" & i, If(CObj(Valores(i)), DBNull.Value))
            Next
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' The statement takes effect on its own because no transaction is attached, so rows
            ' written through separate calls to this service are not undone together if a later
            ' call fails.
            dr = cmd.ExecuteReader
            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' The error path mirrors the other inserts: set errores and hand the exception text
            ' back as the result instead of raising a SOAP fault.
            errores = 1
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Removes a cash transaction by its NO_TRANSA_CAJA key from two tables, first PVFORMA_PAGO and
    ''' then PVMOVIMIENTO_CAJA, the tables that INSERT_PVFORMA_PAGO_ORACLE and
    ''' INSERT_PVMOVIMIENTOS_CAJA_ORACLE write. It answers SUCCESSFULL even when no rows match, so
    ''' it can be called for cleanup without first checking what exists.
    ''' </summary>
    <WebMethod(Description:="Borra registro de NAF en caso de error")>
    Public Function BorrarDocumentoPHVMovimientosCaja(ByVal NO_TRANSA_CAJA As String) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()

            ' Payment rows go first, then the movement row that shares their NO_TRANSA_CAJA. Keep
            ' this order so the rows holding that key in PVFORMA_PAGO are gone before the row in
            ' PVMOVIMIENTO_CAJA is removed.
            sqlstr = "DELETE FROM PVFORMA_PAGO WHERE NO_TRANSA_CAJA = :NO_TRANSA_CAJA"

            Dim cmd As New OracleCommand(sqlstr, conn)
            ' A Nothing key is bound as NULL, and because a comparison with NULL is never true in
            ' SQL, the DELETE then matches no rows and the method still reports success.
            cmd.Parameters.AddWithValue("NO_TRANSA_CAJA", If(CObj(NO_TRANSA_CAJA), DBNull.Value))
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' This delete applies on its own because no transaction spans the two statements. If
            ' the second one fails, the payment rows stay deleted, the movement row remains, and
            ' the caller receives the exception text.
            dr = cmd.ExecuteReader


            sqlstr = "DELETE FROM PVMOVIMIENTO_CAJA WHERE NO_TRANSA_CAJA = :NO_TRANSA_CAJA"

            ' The second command gets its own bind for the same key, because parameters belong to
            ' each command object, not to the connection.
            Dim cmd2 As New OracleCommand(sqlstr, conn)
            cmd2.Parameters.AddWithValue("NO_TRANSA_CAJA", If(CObj(NO_TRANSA_CAJA), DBNull.Value))
            Dim da2 As New OracleDataAdapter(cmd2)
            Dim dr2 As OracleDataReader
            dr2 = cmd2.ExecuteReader

            conn.Close()
            ' Success means both statements ran without error, not that any row was found or
            ' removed.
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' Any failure, from opening the connection to either delete, lands here: errores is
            ' set to 1 and the exception text is returned.
            errores = 1
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Removes a movement document by NO_TRANSA_MOV: first its lines in PVHLINEAS_MOVIMIENTO, which
    ''' INSERT_PVHLINEAS_ORACLE fills, then its header in PVHENCABEZADO_MOVIMIENTOS, the table
    ''' DocumentoPVHEncabezadoExiste queries.
    ''' </summary>
    <WebMethod(Description:="Borra registro de NAF en caso de error")>
    Public Function BorrarDocumentoPVHEncabezado(ByVal NO_TRANSA_MOV As String) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()

            ' Lines are deleted before the header, so no line row sharing this NO_TRANSA_MOV is
            ' left behind once the header is gone.
            sqlstr = "DELETE FROM PVHLINEAS_MOVIMIENTO WHERE NO_TRANSA_MOV = :NO_TRANSA_MOV"

            Dim cmd As New OracleCommand(sqlstr, conn)
            ' The same null rule as the other binds applies: Nothing becomes NULL, matches
            ' nothing, and both deletes run as no-ops that still end in SUCCESSFULL.
            cmd.Parameters.AddWithValue("NO_TRANSA_MOV", If(CObj(NO_TRANSA_MOV), DBNull.Value))
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' Each delete takes effect as it runs because no transaction is attached, so a failure
            ' on the header delete leaves the lines already removed.
            dr = cmd.ExecuteReader


            sqlstr = "DELETE FROM PVHENCABEZADO_MOVIMIENTOS WHERE NO_TRANSA_MOV = :NO_TRANSA_MOV"

            Dim cmd2 As New OracleCommand(sqlstr, conn)
            cmd2.Parameters.AddWithValue("NO_TRANSA_MOV", If(CObj(NO_TRANSA_MOV), DBNull.Value))
            Dim da2 As New OracleDataAdapter(cmd2)
            Dim dr2 As OracleDataReader
            dr2 = cmd2.ExecuteReader

            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' The exception text, not a fault, is the failure signal, and errores is raised to 1.
            errores = 1
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Sets ERRORINTEGRACIONAF on every header row matching NO_TRANSA_MOV. A key that matches
    ''' nothing updates zero rows and still returns SUCCESSFULL, because no affected-row count is
    ''' examined.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo ERRORINTEGRACIONAF")>
    Public Function ActualizarCampoErrorIntegracionDocumentoPVHEncabezado(ByVal NO_TRANSA_MOV As String, ByVal ESTATUS As Boolean) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()

            sqlstr = "UPDATE PVHENCABEZADO_MOVIMIENTOS set ERRORINTEGRACIONAF=:ESTATUS WHERE NO_TRANSA_MOV = :NO_TRANSA_MOV"

            Dim cmd As New OracleCommand(sqlstr, conn)
            ' CStr on a Boolean yields the text True or False, so the column receives one of those
            ' two words rather than a number, and readers of ERRORINTEGRACIONAF must expect that
            ' text. This bind is never NULL, because a Boolean argument cannot be Nothing.
            cmd.Parameters.AddWithValue("ESTATUS", CStr(ESTATUS))
            cmd.Parameters.AddWithValue("NO_TRANSA_MOV", If(CObj(NO_TRANSA_MOV), DBNull.Value))
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' ExecuteReader runs the UPDATE, and the change stands on its own with no transaction
            ' around it.
            dr = cmd.ExecuteReader

            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' A failure returns the exception text and sets errores to 1, like the other writers
            ' here.
            errores = 1
            Return ex.ToString
        End Try

    End Function


    ''' <summary>
    ''' Answers whether PVHENCABEZADO_MOVIMIENTOS holds a row with the given NO_TRANSA_MOV. Unlike
    ''' the string-returning methods, it has no way to report failure in its result, so errors are
    ''' rethrown and reach a SOAP client as a fault.
    ''' </summary>
    <WebMethod(Description:="Valida si existe un registro con el NO_TRANSA_MOV especificado")>
    Public Function DocumentoPVHEncabezadoExiste(ByVal NO_TRANSA_MOV As String) As Boolean
        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String
        Dim DATASET_COMPANIA As New DataSet

        ' Only the key column is selected, because the answer depends on whether any row comes
        ' back, not on its content.
        sqlstr = "select NO_TRANSA_MOV FROM PVHENCABEZADO_MOVIMIENTOS WHERE NO_TRANSA_MOV = :NO_TRANSA_MOV"

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            ' A Nothing key binds as NULL, which matches no row, so the method returns False
            ' rather than failing.
            cmd.Parameters.AddWithValue("NO_TRANSA_MOV", If(CObj(NO_TRANSA_MOV), DBNull.Value))
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            dr = cmd.ExecuteReader
            ' DataTable.Load reads every returned row from the reader, so several rows with the
            ' same key would all be loaded; the test below only needs the count to be above zero.
            DTJSON.Load(dr)
            DTJSON.TableName = "TABLA"
            DSJSON.Tables.Add(DTJSON)
            jsonstring = JsonConvert.SerializeObject(DSJSON)
            da.Dispose()
            conn.Close()
            ' DSJSON.Tables(0) is the DTJSON table added just above, so the result is True for one
            ' or more matching rows and False for none.
            Return (DSJSON.Tables(0).Rows.Count > 0)
            End Using
        Catch ex As Exception
            errores = 1
            ' Throw with no argument rethrows the same exception with its original stack trace
            ' after errores is set to 1, and ASMX turns it into a SOAP fault for the client.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Writes one payment summary row into PVRESUMEN_FORMA_PAGO from ten string arguments and
    ''' answers SUCCESSFULL or the exception text.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla PVRESUMEN_FORMA_PAGO del ERP NAF ")>
    Public Function INSERT_PVRESUMEN_FORMA_PAGO_ORACLE(ByVal NO_CIA As String,
                                             ByVal CENTROD As String,
                                             ByVal CENTROF As String,
                                             ByVal FECHA As String,
                                             ByVal CAJERO As String,
                                             ByVal FORMA_PAGO As String,
                                             ByVal TOTAL_P As String,
                                             ByVal TOTAL_D As String,
                                             ByVal IND_INGRESO_EGRESO As String,
                                             ByVal TSTAMP As String
                                          ) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        ' Ten columns map to :p0 through :p9. For instance, TOTAL_P is the seventh column and the
        ' seventh array entry, so it binds as p6.
        sqlstr = "INSERT INTO PVRESUMEN_FORMA_PAGO (NO_CIA,
                                                                CENTROD,
                                                                CENTROF,
                                                                FECHA,
                                                                CAJERO,
                                                                FORMA_PAGO,
                                                                TOTAL_P,
                                                                TOTAL_D,
                                                                IND_INGRESO_EGRESO,
                                                                TSTAMP )
                                          VALUES
                                          (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9)"

        ' Keep this order in step with the column list, because the loop below derives each bind
        ' name from the array index alone.
        Dim Valores() As String = {NO_CIA,
                                   CENTROD,
                                   CENTROF,
                                   FECHA,
                                   CAJERO,
                                   FORMA_PAGO,
                                   TOTAL_P,
                                   TOTAL_D,
                                   IND_INGRESO_EGRESO,
                                   TSTAMP}

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            For i As Integer = 0 To Valores.Length - 1
                ' Absent values become NULL. Amounts such as TOTAL_P and TOTAL_D travel as text,
                ' so their number format must be one the database session accepts.
                cmd.Parameters.AddWithValue("p" & i, If(CObj(Valores(i)), DBNull.Value))
            Next
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' The row takes effect on its own, and no row count or key is read back.
            dr = cmd.ExecuteReader
            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' As elsewhere, errores is set to 1 and the exception text is returned to the caller.
            errores = 1
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Writes one cash movement into PVMOVIMIENTO_CAJA, the table that
    ''' BorrarDocumentoPHVMovimientosCaja clears by NO_TRANSA_CAJA together with the matching
    ''' PVFORMA_PAGO rows. Its 29 arguments are bound by position, and the call answers SUCCESSFULL
    ''' or the exception text.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla PVMOVIMIENTOS_CAJA del ERP NAF ")>
    Public Function INSERT_PVMOVIMIENTOS_CAJA_ORACLE(ByVal NO_CIA As String,
                                             ByVal NO_TRANSA_CAJA As String,
                                             ByVal INGRESO_EGRESO As String,
                                             ByVal TIPO_MOV_ORIGEN As String,
                                             ByVal FECHA As String,
                                             ByVal TIPO_CAMBIO As String,
                                             ByVal TIPO_CAMBIO_PV_C As String,
                                             ByVal TIPO_CAMBIO_PV_V As String,
                                             ByVal TOTAL_P As String,
                                             ByVal TOTAL_D As String,
                                             ByVal TSTAMP As String,
                                             ByVal DIFERENCIA_P As String,
                                             ByVal DIFERENCIA_D As String,
                                             ByVal IND_CONFIRMADO As String,
                                             ByVal VUELTO_EF_P As String,
                                             ByVal VUELTO_EF_D As String,
                                             ByVal VUELTO_NC_P As String,
                                             ByVal VUELTO_NC_D As String,
                                             ByVal VUELTO_NO_ENTREGADO_P As String,
                                             ByVal VUELTO_NO_ENTREGADO_D As String,
                                             ByVal VENTA_D As String,
                                             ByVal COMPRA_D As String,
                                             ByVal NO_CIERRE_CAJA As String,
                                             ByVal CENTROD As String,
                                             ByVal CENTROF As String,
                                             ByVal CAJERO As String,
                                             ByVal IND_ANULADO As String,
                                             ByVal NO_TRANSA_NC_D As String,
                                             ByVal NO_TRANSA_NC_P As String
                                          ) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        ' The target table name is PVMOVIMIENTO_CAJA, without the S that appears in the method
        ' name, and its 29 columns pair with :p0 to :p28.
        sqlstr = "INSERT INTO PVMOVIMIENTO_CAJA (NO_CIA,
                                                        NO_TRANSA_CAJA,
                                                        INGRESO_EGRESO,
                                                        TIPO_MOV_ORIGEN,
                                                        FECHA,
                                                        TIPO_CAMBIO,
                                                        TIPO_CAMBIO_PV_C,
                                                        TIPO_CAMBIO_PV_V,
                                                        TOTAL_P,
                                                        TOTAL_D,
                                                        TSTAMP,
                                                        DIFERENCIA_P,
                                                        DIFERENCIA_D,
                                                        IND_CONFIRMADO,
                                                        VUELTO_EF_P,
                                                        VUELTO_EF_D,
                                                        VUELTO_NC_P,
                                                        VUELTO_NC_D,
                                                        VUELTO_NO_ENTREGADO_P,
                                                        VUELTO_NO_ENTREGADO_D,
                                                        VENTA_D,
                                                        COMPRA_D,
                                                        NO_CIERRE_CAJA,
                                                        CENTROD,
                                                        CENTROF,
                                                        CAJERO,
                                                        IND_ANULADO,
                                                        NO_TRANSA_NC_D,
                                                        NO_TRANSA_NC_P)
                                                VALUES
                                          (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9,
                                          :p10, :p11, :p12, :p13, :p14, :p15, :p16, :p17, :p18, :p19,
                                          :p20, :p21, :p22, :p23, :p24, :p25, :p26, :p27, :p28)"

        ' NO_TRANSA_CAJA sits at index 1 and binds as p1. It is the key
        ' BorrarDocumentoPHVMovimientosCaja matches to remove this row.
        Dim Valores() As String = {NO_CIA,
                                   NO_TRANSA_CAJA,
                                   INGRESO_EGRESO,
                                   TIPO_MOV_ORIGEN,
                                   FECHA,
                                   TIPO_CAMBIO,
                                   TIPO_CAMBIO_PV_C,
                                   TIPO_CAMBIO_PV_V,
                                   TOTAL_P,
                                   TOTAL_D,
                                   TSTAMP,
                                   DIFERENCIA_P,
                                   DIFERENCIA_D,
                                   IND_CONFIRMADO,
                                   VUELTO_EF_P,
                                   VUELTO_EF_D,
                                   VUELTO_NC_P,
                                   VUELTO_NC_D,
                                   VUELTO_NO_ENTREGADO_P,
                                   VUELTO_NO_ENTREGADO_D,
                                   VENTA_D,
                                   COMPRA_D,
                                   NO_CIERRE_CAJA,
                                   CENTROD,
                                   CENTROF,
                                   CAJERO,
                                   IND_ANULADO,
                                   NO_TRANSA_NC_D,
                                   NO_TRANSA_NC_P}

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            For i As Integer = 0 To Valores.Length - 1
                ' Nothing becomes NULL. Paired amounts such as TOTAL_P and TOTAL_D are separate
                ' binds and are not checked against each other here.
                cmd.Parameters.AddWithValue("p" & i, If(CObj(Valores(i)), DBNull.Value))
            Next
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' The insert stands independently of any PVFORMA_PAGO rows written by other calls. If
            ' a later step fails, this row stays in place until it is removed through
            ' BorrarDocumentoPHVMovimientosCaja.
            dr = cmd.ExecuteReader
            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' errores goes to 1 and the exception text becomes the result.
            errores = 1
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Writes one payment line into PVFORMA_PAGO, tied by NO_TRANSA_CAJA to a cash movement and
    ''' numbered by NO_LINEA, and answers SUCCESSFULL or the exception text.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla PVFORMA_PAGO del ERP NAF ")>
    Public Function INSERT_PVFORMA_PAGO_ORACLE(ByVal NO_CIA As String,
                                             ByVal NO_TRANSA_CAJA As String,
                                             ByVal FORMA_PAGO As String,
                                             ByVal MONEDA As String,
                                             ByVal MONTO As String,
                                             ByVal BANCO As String,
                                             ByVal CUENTA As String,
                                             ByVal NO_FISICO_DOC As String,
                                             ByVal FECHA_FISICO_DOC As String,
                                             ByVal NO_TRANSA_CREDITO As String,
                                             ByVal TSTAMP As String,
                                             ByVal NO_LINEA As String,
                                             ByVal MONTO_DOL As String,
                                             ByVal IGTF As String,
                                             ByVal MONTO_TOTAL As String
                                          ) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        ' Fifteen columns pair with :p0 to :p14, and MONTO_TOTAL, the last column, takes the last
        ' array entry as p14.
        sqlstr = "INSERT INTO PVFORMA_PAGO (NO_CIA,
                                                        NO_TRANSA_CAJA,
                                                        FORMA_PAGO,
                                                        MONEDA,
                                                        MONTO,
                                                        BANCO,
                                                        CUENTA,
                                                        NO_FISICO_DOC,
                                                        FECHA_FISICO_DOC,
                                                        NO_TRANSA_CREDITO,
                                                        TSTAMP,
                                                        NO_LINEA,
                                                        MONTO_DOL,
                                                        IGTF,
                                                        MONTO_TOTAL )
                                          VALUES
                                          (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9,
                                          :p10, :p11, :p12, :p13, :p14)"

        Dim Valores() As String = {NO_CIA,
                                   NO_TRANSA_CAJA,
                                   FORMA_PAGO,
                                   MONEDA,
                                   MONTO,
                                   BANCO,
                                   CUENTA,
                                   NO_FISICO_DOC,
                                   FECHA_FISICO_DOC,
                                   NO_TRANSA_CREDITO,
                                   TSTAMP,
                                   NO_LINEA,
                                   MONTO_DOL,
                                   IGTF,
                                   MONTO_TOTAL}

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            For i As Integer = 0 To Valores.Length - 1
                ' Nothing becomes NULL. MONTO, MONTO_DOL, IGTF and MONTO_TOTAL are stored exactly
                ' as sent, and this method computes no total from them.
                cmd.Parameters.AddWithValue("p" & i, If(CObj(Valores(i)), DBNull.Value))
            Next
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' Each call writes its own row. Calling it twice with the same NO_TRANSA_CAJA and
            ' NO_LINEA inserts two rows unless a table constraint rejects the second, in which
            ' case that error text is returned.
            dr = cmd.ExecuteReader
            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' Failure sets errores to 1 and returns the exception text.
            errores = 1
            Return ex.ToString
        End Try

    End Function


    ''' <summary>
    ''' Writes one document line into PVHLINEAS_MOVIMIENTO, the table BorrarDocumentoPVHEncabezado
    ''' clears by NO_TRANSA_MOV. Its 31 arguments are bound by position, and the result is
    ''' SUCCESSFULL or the exception text.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla PVHLINEAS_ORACLE del ERP NAF ")>
    Public Function INSERT_PVHLINEAS_ORACLE(ByVal NO_CIA As String,
                                             ByVal NO_TRANSA_MOV As String,
                                             ByVal LINEA As String,
                                             ByVal NO_ARTI As String,
                                             ByVal SERIE As String,
                                             ByVal CANTIDAD As String,
                                             ByVal PRECIO As String,
                                             ByVal MONTO_BRUTO As String,
                                             ByVal DESCUENTO As String,
                                             ByVal IND_GRAVADO As String,
                                             ByVal MONTO_IMP As String,
                                             ByVal TOTAL_NETO As String,
                                             ByVal MONTO_IMP_ESPECIAL As String,
                                             ByVal NO_LISTA_REGALO As String,
                                             ByVal NO_TRANSA_BOL As String,
                                             ByVal COD_OFERTA As String,
                                             ByVal COD_DESCUENTO_E As String,
                                             ByVal PORC_DESCUENTO_E As String,
                                             ByVal COD_ALTERNO As String,
                                             ByVal COSTO_TOTAL As String,
                                             ByVal TSTAMP As String,
                                             ByVal BODEGA As String,
                                             ByVal UN_DEVUELTAS As String,
                                             ByVal IND_PROCE_PRECIOSBAJOS As String,
                                             ByVal TIPO_PRECIO As String,
                                             ByVal PRECIO_SEGMENTO As String,
                                             ByVal PORC_IMPUESTO As String,
                                             ByVal PRECIO_DOL As String,
                                             ByVal MONTO_BRUTO_DOL As String,
                                             ByVal DESCUENTO_DOL As String,
                                             ByVal TOTAL_NETO_DOL As String
                                          ) As String

        Dim resp As String
        Dim DSJSON As New DataSet
        Dim DTJSON As New DataTable
        Dim jsonstring As String
        Dim sqlstr As String

        ' The 31 columns run to :p30, which takes TOTAL_NETO_DOL. A new column must be added to
        ' the column list, the placeholders and the array at one matching position.
        sqlstr = "INSERT INTO PVHLINEAS_MOVIMIENTO (NO_CIA,
                                                        NO_TRANSA_MOV,
                                                        LINEA,
                                                        NO_ARTI,
                                                        SERIE,
                                                        CANTIDAD,
                                                        PRECIO,
                                                        MONTO_BRUTO,
                                                        DESCUENTO,
                                                        IND_GRAVADO,
                                                        MONTO_IMP,
                                                        TOTAL_NETO,
                                                        MONTO_IMP_ESPECIAL,
                                                        NO_LISTA_REGALO,
                                                        NO_TRANSA_BOL,
                                                        COD_OFERTA,
                                                        COD_DESCUENTO_E,
                                                        PORC_DESCUENTO_E,
                                                        COD_ALTERNO,
                                                        COSTO_TOTAL,
                                                        TSTAMP,
                                                        BODEGA,
                                                        UN_DEVUELTAS,
                                                        IND_PROCE_PRECIOSBAJOS,
                                                        TIPO_PRECIO,
                                                        PRECIO_SEGMENTO,
                                                        PORC_IMPUESTO,
                                                        PRECIO_DOL,
                                                        MONTO_BRUTO_DOL,
                                                        DESCUENTO_DOL,
                                                        TOTAL_NETO_DOL )
                                          VALUES
                                          (:p0, :p1, :p2, :p3, :p4, :p5, :p6, :p7, :p8, :p9,
                                          :p10, :p11, :p12, :p13, :p14, :p15, :p16, :p17, :p18, :p19,
                                          :p20, :p21, :p22, :p23, :p24, :p25, :p26, :p27, :p28, :p29,
                                          :p30)"

        ' Values are bound as given, so TOTAL_NETO is not recomputed from MONTO_BRUTO, DESCUENTO
        ' and MONTO_IMP here, and the caller must keep them consistent.
        Dim Valores() As String = {NO_CIA,
                                   NO_TRANSA_MOV,
                                   LINEA,
                                   NO_ARTI,
                                   SERIE,
                                   CANTIDAD,
                                   PRECIO,
                                   MONTO_BRUTO,
                                   DESCUENTO,
                                   IND_GRAVADO,
                                   MONTO_IMP,
                                   TOTAL_NETO,
                                   MONTO_IMP_ESPECIAL,
                                   NO_LISTA_REGALO,
                                   NO_TRANSA_BOL,
                                   COD_OFERTA,
                                   COD_DESCUENTO_E,
                                   PORC_DESCUENTO_E,
                                   COD_ALTERNO,
                                   COSTO_TOTAL,
                                   TSTAMP,
                                   BODEGA,
                                   UN_DEVUELTAS,
                                   IND_PROCE_PRECIOSBAJOS,
                                   TIPO_PRECIO,
                                   PRECIO_SEGMENTO,
                                   PORC_IMPUESTO,
                                   PRECIO_DOL,
                                   MONTO_BRUTO_DOL,
                                   DESCUENTO_DOL,
                                   TOTAL_NETO_DOL}

        Try
            Using conn As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conn.Open()
            Dim cmd As New OracleCommand(sqlstr, conn)
            For i As Integer = 0 To Valores.Length - 1
                ' Nothing becomes NULL. Numeric text such as CANTIDAD, PRECIO or PORC_IMPUESTO is
                ' converted by the database, and the insert fails if that text cannot be read.
                cmd.Parameters.AddWithValue("p" & i, If(CObj(Valores(i)), DBNull.Value))
            Next
            Dim da As New OracleDataAdapter(cmd)
            Dim dr As OracleDataReader
            ' The line takes effect on its own, independent of any header row for the same
            ' NO_TRANSA_MOV.
            dr = cmd.ExecuteReader
            conn.Close()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' As with every writer in this class, failure sets errores to 1 and returns the
            ' exception text instead of throwing.
            errores = 1
            Return ex.ToString
        End Try

    End Function

End Class
