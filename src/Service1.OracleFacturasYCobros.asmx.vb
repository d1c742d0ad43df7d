Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Web
Imports Newtonsoft.Json
Imports System.Web.Script.Services
Imports System.Math
Imports System.Data.OracleClient


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "REVISION"


    ''' <summary>
    ''' Runs a single parameterized SELECT on PVHLINEAS_MOVIMIENTO for rows whose NO_TRANSA_MOV
    ''' equals NFactura. It loads every column of those rows into a table named "TABLA" inside a new
    ''' DataSet. If no row matches, the caller gets a DataSet holding one table with zero rows. Any
    ''' database error propagates to the caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetDatosFacturaEspecificaOracle(NFactura As String) As DataSet
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim _DataTable2 As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' :NFactura is an Oracle bind variable. The parameter added below uses the same name
        ' without the colon, so the value is sent separately from the SQL text and is not spliced
        ' into the string.
        Dim Query As String = "select * FROM PVHLINEAS_MOVIMIENTO WHERE NO_TRANSA_MOV=:NFactura"

        Try

            ' The Using block closes and disposes the connection when Return leaves it or when an
            ' exception escapes. The connection string comes from the class member
            ' KLKPOS_ConnectionString_ORACLE.
            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query, objConnection)
            ' If(CObj(x), DBNull.Value) turns a Nothing argument into DBNull, so the bind becomes
            ' SQL NULL. In SQL, NULL = NULL is not true, so a Nothing NFactura returns an empty
            ' table rather than raising an error.
            objCommand.Parameters.AddWithValue("NFactura", If(CObj(NFactura), DBNull.Value))
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            ' ExecuteReader streams the result. DataTable.Load below reads it to the end and
            ' builds the columns from the reader's schema, so the table's shape follows whatever
            ' columns the Oracle table currently has.
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader

            _DataTable.Load(ordr)
            ' Clients find the table by this name in the serialized DataSet. Renaming it changes
            ' the contract for callers.
            _DataTable.TableName = "TABLA"
            _DataSet.Tables.Add(_DataTable)

            Return _DataSet
            End Using

        Catch ex As Exception

            ' A bare Throw rethrows the same exception with its stack trace intact. ASMX then
            ' reports it to the client as a SOAP fault.
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Takes a branch code and two eight-digit year-month-day strings and runs two queries over
    ''' that window. One query reads cash movements from PVMOVIMIENTO_CAJA, filtered by CENTROD and
    ''' FECHA. The other reads payment forms from PVFORMA_PAGO, filtered by transaction-number
    ''' pattern and TSTAMP. Both go into one DataSet: TABLA2 holds the cash movements and TABLA
    ''' holds the payment forms, added in that order.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetDatosCobrosOracle(CodSucursal As String, Desde As String, Hasta As String) As DataSet
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim _DataTable2 As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' Both bounds are strict. to_date yields midnight, so FECHA must be after midnight of
        ' Desde and before midnight of Hasta. A movement stamped exactly at midnight of Desde is
        ' excluded, and so is everything on the Hasta day. Oracle format models ignore case, so
        ' 'yyyyMMdd' reads MM as the month.
        Dim Query As String = "SELECT NO_TRANSA_CAJA, FECHA, TOTAL_P, CENTROF FROM PVMOVIMIENTO_CAJA WHERE CENTROD=:CodSucursal AND FECHA > to_date(:Desde, 'yyyyMMdd') AND FECHA < to_date(:Hasta, 'yyyyMMdd')"
        ' Rows are matched by the end of NO_TRANSA_CAJA: any prefix, then CodSucursal, then the
        ' literal 16. For example, CodSucursal "05" builds the pattern '%0516', so a transaction
        ' number ending in 0516 matches. Results are ordered by NO_FISICO_DOC.
        Dim Query2 As String = "select NO_TRANSA_CAJA, FORMA_PAGO, MONTO, NO_FISICO_DOC, BANCO FROM PVFORMA_PAGO WHERE NO_TRANSA_CAJA LIKE '%' || :CodSucursal || '16' AND TSTAMP > to_date(:Desde, 'yyyyMMdd') AND TSTAMP < to_date(:Hasta, 'yyyyMMdd') ORDER BY NO_FISICO_DOC"
        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            ' The names cross over here: objCommand runs Query2 (payment forms) and objCommand2
            ' runs Query (cash movements). Each command has its own Parameters collection, so each
            ' needs its own three binds even though the values are identical.
            Dim objCommand As New OracleClient.OracleCommand(Query2, objConnection)
            Dim objCommand2 As New OracleClient.OracleCommand(Query, objConnection)
            objCommand.Parameters.AddWithValue("CodSucursal", If(CObj(CodSucursal), DBNull.Value))
            objCommand.Parameters.AddWithValue("Desde", If(CObj(Desde), DBNull.Value))
            objCommand.Parameters.AddWithValue("Hasta", If(CObj(Hasta), DBNull.Value))
            objCommand2.Parameters.AddWithValue("CodSucursal", If(CObj(CodSucursal), DBNull.Value))
            objCommand2.Parameters.AddWithValue("Desde", If(CObj(Desde), DBNull.Value))
            objCommand2.Parameters.AddWithValue("Hasta", If(CObj(Hasta), DBNull.Value))
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            Dim da2 As New OracleClient.OracleDataAdapter(objCommand2)
            ' Both commands are executed before either reader is loaded, so two readers are open
            ' on the same connection at the same time.
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader
            Dim ordr2 As OracleClient.OracleDataReader = objCommand2.ExecuteReader


            _DataTable.Load(ordr)
            _DataTable2.Load(ordr2)
            ' _DataTable was loaded from the payment-form reader and becomes TABLA. _DataTable2
            ' was loaded from the cash-movement reader and becomes TABLA2.
            _DataTable.TableName = "TABLA"
            _DataTable2.TableName = "TABLA2"

            ' TABLA2 is added first, so Tables(0) is the cash-movement table and Tables(1) the
            ' payment-form table. Any caller that reads by index depends on this order.
            _DataSet.Tables.Add(_DataTable2)
            _DataSet.Tables.Add(_DataTable)

            Return _DataSet
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' For one branch and an inclusive date window, returns the document headers from
    ''' PVHENCABEZADO_MOVIMIENTOS in TABLA. It also returns a single row of totals over the same
    ''' rows in TABLA2. TABLA2 is added to the DataSet first, so it is at index 0.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetDatosFacturasOracle(CodSucursal As String, Desde As String, Hasta As String) As DataSet
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim _DataTable2 As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' The gross, discount and tax columns count only TIPO_DOC 'FA' rows, because other rows
        ' add 0. TOTAL adds 'FA' totals and subtracts the total of every other type. For example,
        ' one FA of 100 and one other document of 30 give TOTAL 70, while TOTAL_BRUTO counts only
        ' the FA. With no GROUP BY the query always returns exactly one row. When nothing matches,
        ' that row's sums are DBNull.
        Dim Query As String = "select SUM(CASE WHEN TIPO_DOC = 'FA' THEN TOTAL_BRUTO ELSE 0 END) TOTAL_BRUTO, SUM(CASE WHEN TIPO_DOC = 'FA' THEN TOTAL_DESCUENTO ELSE 0 END) TOTAL_DESCUENTO, SUM(CASE WHEN TIPO_DOC = 'FA' THEN TOTAL_IMP ELSE 0 END) TOTAL_IMP,SUM(CASE WHEN TIPO_DOC = 'FA' THEN TOTAL ELSE TOTAL * (-1) END) TOTAL FROM PVHENCABEZADO_MOVIMIENTOS WHERE CENTROD=:CodSucursal AND FECHA >= to_date(:Desde, 'yyyyMMdd') AND FECHA <= to_date(:Hasta, 'yyyyMMdd')"
        ' Returns the same filtered rows in detail, ordered by NO_FISICO. TIPO_DOC is included so
        ' the caller can tell FA rows from the rows the total subtracts. Because the upper bound
        ' is <= to_date(Hasta), which is midnight, a FECHA carrying a later time on the Hasta day
        ' falls outside both queries.
        Dim Query2 As String = "select TIPO_DOC, NO_FISICO, CENTROF, NOMBRE_CLIENTE, NO_TRANSA_MOV, TOTAL_BRUTO, TOTAL_DESCUENTO, TOTAL_IMP, TOTAL, FECHA FROM PVHENCABEZADO_MOVIMIENTOS WHERE CENTROD=:CodSucursal AND FECHA >= to_date(:Desde, 'yyyyMMdd') AND FECHA <= to_date(:Hasta, 'yyyyMMdd') ORDER BY NO_FISICO"
        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            ' objCommand runs the detail query (becoming TABLA) and objCommand2 runs the aggregate
            ' (becoming TABLA2). This is the same crossed naming as in GetDatosCobrosOracle.
            Dim objCommand As New OracleClient.OracleCommand(Query2, objConnection)
            Dim objCommand2 As New OracleClient.OracleCommand(Query, objConnection)
            objCommand.Parameters.AddWithValue("CodSucursal", If(CObj(CodSucursal), DBNull.Value))
            objCommand.Parameters.AddWithValue("Desde", If(CObj(Desde), DBNull.Value))
            objCommand.Parameters.AddWithValue("Hasta", If(CObj(Hasta), DBNull.Value))
            objCommand2.Parameters.AddWithValue("CodSucursal", If(CObj(CodSucursal), DBNull.Value))
            objCommand2.Parameters.AddWithValue("Desde", If(CObj(Desde), DBNull.Value))
            objCommand2.Parameters.AddWithValue("Hasta", If(CObj(Hasta), DBNull.Value))
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            Dim da2 As New OracleClient.OracleDataAdapter(objCommand2)
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader
            Dim ordr2 As OracleClient.OracleDataReader = objCommand2.ExecuteReader


            _DataTable.Load(ordr)
            _DataTable2.Load(ordr2)
            _DataTable.TableName = "TABLA"
            _DataTable2.TableName = "TABLA2"

            _DataSet.Tables.Add(_DataTable2)
            _DataSet.Tables.Add(_DataTable)

            Return _DataSet
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Builds per-day totals of FA documents for one branch across every date in
    ''' PVHENCABEZADO_MOVIMIENTOS, with no date filter. It returns one row per distinct FECHA,
    ''' holding the summed amounts and a document count in CONTEO. The DataSet contains only the
    ''' table named TABLA2.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetDatosFacturasDiarioOracle(CodSucursal As String) As DataSet
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim _DataTable2 As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' GROUP BY FECHA groups on the full date value, including any time part. Rows with the
        ' same day but different times form separate groups. For example, three FA rows sharing
        ' one FECHA value with totals 10, 20 and 30 give TOTAL 60 and CONTEO 3.
        Dim Query2 As String = "select FECHA, SUM(TOTAL_BRUTO) TOTAL_BRUTO, SUM(TOTAL_DESCUENTO) TOTAL_DESCUENTO, SUM(TOTAL_IMP) TOTAL_IMP,SUM(TOTAL) TOTAL, COUNT(*) CONTEO FROM PVHENCABEZADO_MOVIMIENTOS WHERE CENTROD=:CodSucursal AND TIPO_DOC='FA' GROUP BY FECHA ORDER BY FECHA"

        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query2, objConnection)
            objCommand.Parameters.AddWithValue("CodSucursal", If(CObj(CodSucursal), DBNull.Value))
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader


            _DataTable2.Load(ordr)
            _DataTable.TableName = "TABLA"
            _DataTable2.TableName = "TABLA2"

            ' Only TABLA2 is added, so Tables(0) is the daily summary. A branch with no FA rows
            ' still returns one table with zero rows.
            _DataSet.Tables.Add(_DataTable2)

            Return _DataSet
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Returns every column of the bitacora_norvalor rows for one date and one CentroD value, in a
    ''' table named TABLA.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetBitacoraNORVALOR(Fecha As String, CentroD As String) As DataSet
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' The comparison is equality against to_date, which is midnight. Only stored
        ' fecha_norvalor values without a time part match. Unquoted identifiers are
        ' case-insensitive in Oracle, so CentroD here refers to the CENTROD column.
        Dim Query As String = "select * FROM bitacora_norvalor where fecha_norvalor = TO_DATE(:Fecha, 'yyyymmdd') AND CentroD = :CentroD"

        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query, objConnection)
            objCommand.Parameters.AddWithValue("Fecha", If(CObj(Fecha), DBNull.Value))
            objCommand.Parameters.AddWithValue("CentroD", If(CObj(CentroD), DBNull.Value))
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader

            _DataTable.Load(ordr)
            _DataTable.TableName = "TABLA"
            _DataSet.Tables.Add(_DataTable)

            Return _DataSet
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Returns all rows of ARINCODALT as pairs of alternate code and item number, in a table named
    ''' TABLA. There is no WHERE clause, so the result grows with the whole table.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetOracleBarras(CodAlmacen As String) As DataSet
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' The aliases make the DataTable columns BcdCode and ItemCode. Callers read those names,
        ' not the Oracle column names.
        Dim Query As String = "select COD_ALTERNO as BcdCode, NO_ARTI as ItemCode from ARINCODALT "

        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query, objConnection)
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader

            _DataTable.Load(ordr)
            _DataTable.TableName = "TABLA"
            _DataSet.Tables.Add(_DataTable)

            Return _DataSet
            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Inserts one customer row into PVCLIENTES from 61 arguments, bound by position to :p0 through
    ''' :p60. It never throws to the caller. It returns "SUCCESSFULL" when the statement runs
    ''' without an exception. Otherwise it sets errores to 1 and returns the exception text, so
    ''' callers must compare the returned string.
    ''' </summary>
    <WebMethod(Description:="Inserta clientes en ERP NAF")>
    Public Function INSERT_CLIENTES_ORACLE(NO_CIA As String, ID_IDENTIFICACION As String, COD_CLIENTE As String, FH_CREA As String, CENTROD_CREA As String, NO_TARJETA As String, TIPO_PERSONA As String, PREFIJO_NOMBRE As String, APELLIDO1 As String, APELLIDO2 As String, NOMBRE_PILA As String, NOMBRE As String, SEXO As String, COD_PROFESION As String, COD_PUESTO As String, ESCOLARIDAD As String, IND_ASOCIACION As String, F_NACIMIENTO As String, F_AFILIACION As String, ESTADO_CIVIL As String, FECHA_MATRIMONIO As String, IND_NACIONAL As String, PAIS_NACIONALIDAD As String, PAIS As String, PROVINCIA As String, CANTON As String, DISTRITO As String, BARRIO As String, DIRECCION As String, EMAIL1 As String, EMAIL2 As String, TELEFONO As String, FAX As String, APARTADO_POSTAL As String, F_IMPRESION_CARNET As String, REIMPRESION_CARNET As Integer, PROVINCIA_OFICINA As String, CANTON_OFICINA As String, DISTRITO_OFICINA As String, DIRECCION_OFICINA As String, TELEFONO_OFICINA As String, FAX_OFICINA As String, APARTADO_POSTAL_OFICINA As String, TSTAMP As String, IND_COD_CLIENTE As String, NOMBRE_TRABAJO As String, CONTACTO As String, IND_EMPLEADO As String, NO_VENDEDOR As String, TIPO_CLIENTE As String, TELEFONO_MOVIL As String, LUGAR_NACIMIENTO As String, TIPO_SANGRE As String, ALERGIAS As String, ENVIO_TIENDA As String, FECHA_ENVIO_TIENDA As String, FECHA_ENVIO_PROV As String, FECHA_RECIBO_PROV As String, OBSERVACIONES As String, ENTREGADO_CLIENTE As String, FECHA_ENTREGA_CLIENTE As String) As String
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' The column list, the VALUES placeholders and the Valores array below must stay in the
        ' same order. Placeholder pN takes element N of the array. Adding or removing a column
        ' means editing all three at the same position.
        Dim Query As String = "INSERT INTO PVCLIENTES (NO_CIA,
                                           ID_IDENTIFICACION,
                                           COD_CLIENTE,
                                           FH_CREA,
                                           CENTROD_CREA,
                                           NO_TARJETA,
                                           TIPO_PERSONA,
                                           PREFIJO_NOMBRE,
                                           APELLIDO1,
                                           APELLIDO2,
                                           NOMBRE_PILA,
                                           NOMBRE,
                                           SEXO,
                                           COD_PROFESION,
                                           COD_PUESTO,
                                           ESCOLARIDAD,
                                           IND_ASOCIACION,
                                           F_NACIMIENTO,
                                           F_AFILIACION,
                                           ESTADO_CIVIL,
                                           FECHA_MATRIMONIO,
                                           IND_NACIONAL,
                                           PAIS_NACIONALIDAD,
                                           PAIS,
                                           PROVINCIA,
                                           CANTON,
                                           DISTRITO,
                                           BARRIO,
                                           DIRECCION,
                                           EMAIL1,
                                           EMAIL2,
                                           TELEFONO,
                                           FAX,
                                           APARTADO_POSTAL,
                                           F_IMPRESION_CARNET,
                                           REIMPRESION_CARNET,
                                           PROVINCIA_OFICINA,
                                           CANTON_OFICINA,
                                           DISTRITO_OFICINA,
                                           DIRECCION_OFICINA,
                                           TELEFONO_OFICINA,
                                           FAX_OFICINA,
                                           APARTADO_POSTAL_OFICINA,
                                           TSTAMP,
                                           IND_COD_CLIENTE,
                                           NOMBRE_TRABAJO,
                                           CONTACTO,
                                           IND_EMPLEADO,
                                           NO_VENDEDOR,
                                           TIPO_CLIENTE,
                                           TELEFONO_MOVIL,
                                           LUGAR_NACIMIENTO,
                                           TIPO_SANGRE,
                                           ALERGIAS,
                                           ENVIO_TIENDA,
                                           FECHA_ENVIO_TIENDA,
                                           FECHA_ENVIO_PROV,
                                           FECHA_RECIBO_PROV,
                                           OBSERVACIONES,
                                           ENTREGADO_CLIENTE,
                                           FECHA_ENTREGA_CLIENTE)
                                          VALUES
                                          (:p0,:p1,:p2,:p3,:p4,:p5,:p6,:p7,:p8,:p9,:p10,:p11,:p12,:p13,:p14,:p15,:p16,:p17,:p18,:p19,:p20,:p21,:p22,:p23,:p24,:p25,:p26,:p27,:p28,:p29,:p30,:p31,:p32,:p33,:p34,:p35,:p36,:p37,:p38,:p39,:p40,:p41,:p42,:p43,:p44,:p45,:p46,:p47,:p48,:p49,:p50,:p51,:p52,:p53,:p54,:p55,:p56,:p57,:p58,:p59,:p60)"

        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query, objConnection)
            ' REIMPRESION_CARNET is the only non-String argument and is converted to text here. An
            ' Integer cannot be Nothing, so this value always binds a number; for example, 0 binds
            ' "0" rather than NULL.
            Dim Valores() As Object = {NO_CIA, ID_IDENTIFICACION, COD_CLIENTE, FH_CREA, CENTROD_CREA, NO_TARJETA, TIPO_PERSONA, PREFIJO_NOMBRE, APELLIDO1, APELLIDO2, NOMBRE_PILA, NOMBRE, SEXO, COD_PROFESION, COD_PUESTO, ESCOLARIDAD, IND_ASOCIACION, F_NACIMIENTO, F_AFILIACION, ESTADO_CIVIL, FECHA_MATRIMONIO, IND_NACIONAL, PAIS_NACIONALIDAD, PAIS, PROVINCIA, CANTON, DISTRITO, BARRIO, DIRECCION, EMAIL1, EMAIL2, TELEFONO, FAX, APARTADO_POSTAL, F_IMPRESION_CARNET, CStr(REIMPRESION_CARNET), PROVINCIA_OFICINA, CANTON_OFICINA, DISTRITO_OFICINA, DIRECCION_OFICINA, TELEFONO_OFICINA, FAX_OFICINA, APARTADO_POSTAL_OFICINA, TSTAMP, IND_COD_CLIENTE, NOMBRE_TRABAJO, CONTACTO, IND_EMPLEADO, NO_VENDEDOR, TIPO_CLIENTE, TELEFONO_MOVIL, LUGAR_NACIMIENTO, TIPO_SANGRE, ALERGIAS, ENVIO_TIENDA, FECHA_ENVIO_TIENDA, FECHA_ENVIO_PROV, FECHA_RECIBO_PROV, OBSERVACIONES, ENTREGADO_CLIENTE, FECHA_ENTREGA_CLIENTE}
            For i As Integer = 0 To Valores.Length - 1
                ' "p" & i produces the names p0 through p60, matching the placeholders. For
                ' example, i = 35 binds REIMPRESION_CARNET to :p35. A Nothing element becomes
                ' DBNull and is stored as NULL.
                objCommand.Parameters.AddWithValue("p" & i, If(Valores(i), DBNull.Value))
            Next
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            ' ExecuteReader executes the INSERT. The returned reader is never read. The connection
            ' is closed before Return, and the Using block disposes it again.
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader
            objConnection.Close()

            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' errores is a class member, and in this file it is only ever set to 1. ex.ToString
            ' returns the type, message and stack trace to the caller as the method's result.
            errores = 1
            Return ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' Calls the SQL Server stored procedure NORVALOR_COBRO_LogIntegrador to record a log text
    ''' against a cobro. It returns "SUCCESSFULL" when ExecuteNonQuery reports more than zero
    ''' affected rows and "UNSUCCESSFULL" otherwise. Exceptions are turned into the returned error
    ''' description instead of being thrown.
    ''' </summary>
    <WebMethod(Description:="Actualiza LogErrorIntegrador en cobros")>
    Public Function UpdateLogErrorIntegradorCobro(NCobro As String, LogErrorIntegrador As String) As String
        Try
            Using objConnection As New SqlClient.SqlConnection
            Dim objCommand As New SqlClient.SqlCommand
            Dim objAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As New Data.DataSet

            ' The connection string must be assigned before Open below, because a new
            ' SqlConnection has none.
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.CommandText = "NORVALOR_COBRO_LogIntegrador"
            ' NVarChar is given without a size, so the length is taken from the value. If NCobro
            ' is Nothing, the parameter's Value is null and ADO.NET does not send it. The call
            ' then fails unless the procedure declares a default.
            objCommand.Parameters.Add("@NCobro", SqlDbType.NVarChar).Value = NCobro
            objCommand.Parameters.Add("@LogErrorIntegrador", SqlDbType.NVarChar).Value = LogErrorIntegrador
            ' CommandType only has to be set before ExecuteNonQuery. With StoredProcedure,
            ' CommandText is treated as a procedure name.
            objCommand.CommandType = CommandType.StoredProcedure

            ' ExecuteNonQuery returns -1 when the procedure suppresses row counts. In that case
            ' this branch reports UNSUCCESSFULL even if the update happened.
            If objCommand.ExecuteNonQuery > 0 Then
                ' The connection is closed and disposed explicitly in both branches. The enclosing
                ' Using disposes it again, which has no further effect on an already closed
                ' connection.
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()

                Return "SUCCESSFULL"

            Else
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()

                Return "UNSUCCESSFULL"

            End If
            End Using

        Catch
            ' Err.Description holds the message of the exception caught here. Callers can tell a
            ' failure from the two status strings only by the text.
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as UpdateLogErrorIntegradorCobro, but calls
    ''' NORVALOR_FACTURA_LogIntegrador. The invoice is identified by three keys: invoice number,
    ''' cash register code and opening code. The same status strings and error handling apply.
    ''' </summary>
    <WebMethod(Description:="Actualiza LogErrorIntegrador en factura")>
    Public Function UpdateLogErrorIntegrador(NumFactura As String, CodCaja As String, CodApertura As String, LogErrorIntegrador As String) As String
        Try
            Using objConnection As New SqlClient.SqlConnection
            Dim objCommand As New SqlClient.SqlCommand
            Dim objAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As New Data.DataSet

            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.CommandText = "NORVALOR_FACTURA_LogIntegrador"
            ' The parameter names must match the procedure's declared parameter names exactly,
            ' because stored-procedure parameters are bound by name.
            objCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            objCommand.Parameters.Add("@LogErrorIntegrador", SqlDbType.NVarChar).Value = LogErrorIntegrador
            objCommand.CommandType = CommandType.StoredProcedure

            If objCommand.ExecuteNonQuery > 0 Then
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()

                Return "SUCCESSFULL"

            Else
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()

                Return "UNSUCCESSFULL"

            End If
            End Using

        Catch
            Return Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Returns True when ARCCRU has at least one row for the given company, centre and register
    ''' code, and False when it has none. A Nothing argument binds NULL, which matches no row, so
    ''' the result is False. Unlike the insert methods, a database error sets errores to 1 and then
    ''' rethrows.
    ''' </summary>
    <WebMethod(Description:="Valida que los datos de la factura a enviar a NAF sean validos")>
    Public Function PVHEsValido(Compania As String, Centro As String, CodCajaERP As String) As Boolean
        Dim _DataSet As New DataSet
        Dim Json As String
        Dim _DataTable As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' All three conditions must match at once. A correct code under the wrong company or
        ' centre still yields False.
        Dim Query As String = "select * FROM ARCCRU WHERE NO_CIA = :Compania AND CENTRO = :Centro AND CODIGO = :CodCajaERP"

        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query, objConnection)
            objCommand.Parameters.AddWithValue("Compania", If(CObj(Compania), DBNull.Value))
            objCommand.Parameters.AddWithValue("Centro", If(CObj(Centro), DBNull.Value))
            objCommand.Parameters.AddWithValue("CodCajaERP", If(CObj(CodCajaERP), DBNull.Value))
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader

            _DataTable.Load(ordr)
            _DataTable.TableName = "TABLA"
            _DataSet.Tables.Add(_DataTable)

            Json = JsonConvert.SerializeObject(_DataSet)
            da.Dispose()
            objConnection.Close()

            ' Tables(0) is the TABLA just added. Any row count above zero counts as valid, so
            ' duplicate ARCCRU rows still give True.
            If _DataSet.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
            End Using
        Catch ex As Exception
            errores = 1
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row into ARINMA from 42 string arguments, bound by position to :p0 through :p41.
    ''' It returns "SUCCESSFULL" or, after setting errores to 1, the exception text. Callers
    ''' therefore detect failure by the returned string, not by an exception.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla ARINMA del ERP NAF")>
    Public Function INSERT_ARINMA_ORACLE(NO_CIA As String, BODEGA As String, NO_ARTI As String, CLASE As String, CATEGORIA As String, UBICACION As String, SAL_ANT_UN As String, COMP_UN As String, OTRS_UN As String, VENT_UN As String, CONS_UN As String, SAL_PEND_UN As String, ENT_PEND_UN As String, PEDIDOS_PEND As String, MANIFIESTOPEND As String, SAL_ANT_MO As String, COMP_MON As String, OTRS_MON As String, VENT_MON As String, CONS_MON As String, COSTO_UNI As String, TOM_FISIC As String, PROCESO_TOMA As String, PROCESO_SOLI As String, NO_SOLIC As String, ULT_COSTO As String, EXIST_PREP As String, COSTO_PREP As String, AFECTA_COSTO As String, FEC_U_VEN As String, NO_CONTEO As String, COSTO_UNI_DOL As String, TIPO_CAMBIO As String, FEC_U_ENT As String, FEC_U_TOM As String, TSTAMP As String, MINIMO As String, MAXIMO As String, REORDEN As String, TIEMPO_REP As String, NO_CONTEO_DOS As String, TOMA_FISICA_DOS As String) As String
        Dim _DataSet As New DataSet
        Dim _DataTable As New DataTable
        Dim Data As String
        Dim __DataSet As New DataSet
        ' The column order here, the :pN placeholders and the Valores array must match one to one.
        ' For example, TSTAMP is the 36th column and binds to :p35 from Valores(35).
        Dim Query As String = "INSERT INTO ARINMA (NO_CIA,
                                                    BODEGA,
                                                    NO_ARTI,
                                                    CLASE,
                                                    CATEGORIA,
                                                    UBICACION,
                                                    SAL_ANT_UN,
                                                    COMP_UN,
                                                    OTRS_UN,
                                                    VENT_UN,
                                                    CONS_UN,
                                                    SAL_PEND_UN,
                                                    ENT_PEND_UN,
                                                    PEDIDOS_PEND,
                                                    MANIFIESTOPEND,
                                                    SAL_ANT_MO,
                                                    COMP_MON,
                                                    OTRS_MON,
                                                    VENT_MON,
                                                    CONS_MON,
                                                    COSTO_UNI,
                                                    TOM_FISIC,
                                                    PROCESO_TOMA,
                                                    PROCESO_SOLI,
                                                    NO_SOLIC,
                                                    ULT_COSTO,
                                                    EXIST_PREP,
                                                    COSTO_PREP,
                                                    AFECTA_COSTO,
                                                    FEC_U_VEN,
                                                    NO_CONTEO,
                                                    COSTO_UNI_DOL,
                                                    TIPO_CAMBIO,
                                                    FEC_U_ENT,
                                                    FEC_U_TOM,
                                                    TSTAMP,
                                                    MINIMO,
                                                    MAXIMO,
                                                    REORDEN,
                                                    TIEMPO_REP,
                                                    NO_CONTEO_DOS,
                                                    TOMA_FISICA_DOS )
                                          VALUES
                                          (:p0,:p1,:p2,:p3,:p4,:p5,:p6,:p7,:p8,:p9,:p10,:p11,:p12,:p13,:p14,:p15,:p16,:p17,:p18,:p19,:p20,:p21,:p22,:p23,:p24,:p25,:p26,:p27,:p28,:p29,:p30,:p31,:p32,:p33,:p34,:p35,:p36,:p37,:p38,:p39,:p40,:p41)"

        Try

            Using objConnection As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            objConnection.Open()
            Dim objCommand As New OracleClient.OracleCommand(Query, objConnection)
            ' Every value is bound as text or NULL, including quantities, costs and dates. Any
            ' conversion to a column's type happens in Oracle, and a value that cannot be
            ' converted makes the insert fail, which comes back as the returned exception text.
            Dim Valores() As Object = {NO_CIA, BODEGA, NO_ARTI, CLASE, CATEGORIA, UBICACION, SAL_ANT_UN, COMP_UN, OTRS_UN, VENT_UN, CONS_UN, SAL_PEND_UN, ENT_PEND_UN, PEDIDOS_PEND, MANIFIESTOPEND, SAL_ANT_MO, COMP_MON, OTRS_MON, VENT_MON, CONS_MON, COSTO_UNI, TOM_FISIC, PROCESO_TOMA, PROCESO_SOLI, NO_SOLIC, ULT_COSTO, EXIST_PREP, COSTO_PREP, AFECTA_COSTO, FEC_U_VEN, NO_CONTEO, COSTO_UNI_DOL, TIPO_CAMBIO, FEC_U_ENT, FEC_U_TOM, TSTAMP, MINIMO, MAXIMO, REORDEN, TIEMPO_REP, NO_CONTEO_DOS, TOMA_FISICA_DOS}
            For i As Integer = 0 To Valores.Length - 1
                ' The names p0 to p41 are generated from the array index. A Nothing argument
                ' becomes DBNull, so that column is inserted as NULL.
                objCommand.Parameters.AddWithValue("p" & i, If(Valores(i), DBNull.Value))
            Next
            Dim da As New OracleClient.OracleDataAdapter(objCommand)
            ' ExecuteReader runs the INSERT and its reader is not read. Closing the connection
            ' here happens before Return, and the Using block disposes it afterwards.
            Dim ordr As OracleClient.OracleDataReader = objCommand.ExecuteReader
            objConnection.Close()

            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' This is the same failure contract as INSERT_CLIENTES_ORACLE: the flag is set and the
            ' full exception text, including the stack trace, is returned instead of thrown.
            errores = 1
            Return ex.ToString
        End Try
    End Function

#End Region

End Class
