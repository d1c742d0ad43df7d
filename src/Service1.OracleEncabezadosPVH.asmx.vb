Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Data.OracleClient
Imports Newtonsoft
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Interfaz integrada con ERP NAF_INTEGRACION"

    ''' <summary>
    ''' Copies point-of-sale invoice headers and invoice lines from SOAP callers into Oracle tables,
    ''' and manages an integration sequence value and a pending-invoice list kept in SQL Server. The
    ''' three insert methods follow the same steps: each opens its own Oracle connection, builds an
    ''' INSERT whose :NAME placeholders match parameter names, binds every argument through
    ''' AgregarParametroOracle, runs the statement and returns either a status token or the full
    ''' exception text, setting the class member errores to 1 on failure. UpdateDocEntryIntegracion
    ''' reads the current sequence through GetDocEntryIntegracion, derives the next value with
    ''' IncDecFunc and writes both values through a stored procedure. No call order is enforced
    ''' between these methods, so a caller that sends a header and its lines makes separate
    ''' requests, each with its own connection.
    ''' </summary>
    <WebMethod(Description:="Inserta en la tabla PVHENCABEZADO_ORACLE del ERP NAF ")>
    Public Function INSERT_PVHENCABEZADO_ORACLE(ByVal NO_CIA As String, ByVal NO_TRANSA_MOV As String, ByVal NO_TRANSA_CAJA As String, ByVal CENTROD As String, ByVal CENTROF As String,
                                       ByVal TIPO_MOVIMIENTO As String, ByVal IND_VENTA_CONTADO As String, ByVal TIPO_DOC As String, ByVal NO_FISICO As String, ByVal SERIE_FISICO As String,
                                       ByVal IND_COD_CLIENTE As String, ByVal COD_CLIENTE As String, ByVal COD_CLIENTE_ASOC As String, ByVal GRUPO As String, ByVal NO_CLIENTE As String,
                                        ByVal MONEDA As String, ByVal IND_PENDIENTE As String, ByVal DATOS_EXONERADO As String, ByVal VENDEDOR As String, ByVal NO_REFE_DEV As String, ByVal NOMBRE_CLIENTE As String, ByVal REIMPRESION As String,
                                       ByVal TOTAL_BRUTO As String, ByVal TOTAL_DESCUENTO As String, ByVal TOTAL_IMP As String, ByVal TOTAL As String, ByVal TOTAL_IMP_ESPECIAL As String, ByVal TIPO_CAMBIO As String, ByVal CAJERO As String, ByVal TOTAL_EXENTO As String, ByVal TOTAL_GRAVADO As String, ByVal COD_DESCUENTO_E As String, ByVal MONTO_DESCUENTO_E As String, ByVal PORC_DESCUENTO_E As String, ByVal IND_APARTADO As String, ByVal ABONO_INICIAL As String, ByVal IND_CONFIRMADO As String, ByVal IND_ANULADO As String, ByVal TIPO_CAMBIO_C As String, ByVal TIPO_CAMBIO_V As String, ByVal IND_CON As String, ByVal TSTAMP As String, ByVal IND_GRAVADO As String, ByVal IND_VENTA_EMPLEADO As String, ByVal IND_VENTA_EXONERADA As String,
                                       ByVal PORC_IV As String, ByVal ID_IDENTIFICACION As String,
                                       ByVal TELEFONO As String, ByVal FECHA As String, ByVal NO_CIERRE_CAJA As String, ByVal IDENTIFICACION_EXONERADO As String, ByVal NO_TRANSA_APDO As String, ByVal RAZON As String,
                                       ByVal TIPO_DOC_DEV As String, ByVal CENTROF_D As String, ByVal DIRECCION As String, ByVal RIF As String, ByVal TIPO_PERSONA As String, ByVal NO_COMPROBANTE As String, ByVal IMPRESORA As String, ByVal SERIAL As String, ByVal TIPO_CLIENTE As String, ByVal COD_IDENTIF As String,
                                       ByVal NO_ORDEN As String, ByVal TOTAL_DESCUENTO_DOL As String, ByVal TOTAL_DOL As String, ByVal TOTAL_BRUTO_DOL As String, ByVal PEND_POR_COBRAR As String) As String

        ' resp is set on both paths before the Return, either to the success token "SUCCESSFULL"
        ' or to the caught exception's full text.
        Dim resp As String
        Dim dsdepositos As New DataSet
        Dim dtdepositos As New DataTable
        Dim DR As String
        Dim sqlstr As String

        ' The statement writes to PVHENCABEZADO_MOVIMIENTOS, whatever the attribute description
        ' says. Each :NAME placeholder needs a parameter of the same name, without the colon,
        ' added further down. Adding a column therefore means editing the column list, the VALUES
        ' list and the binding calls together. This variant does not list IND_TIPO_ANU or
        ' IND_PROCESADO_OC, so those columns get the table default or NULL.
        sqlstr = "INSERT INTO PVHENCABEZADO_MOVIMIENTOS (NO_CIA,
                                                        NO_TRANSA_MOV,
                                                        NO_TRANSA_CAJA,
                                                        CENTROD,
                                                        CENTROF,
                                                        TIPO_MOVIMIENTO,
                                                        IND_VENTA_CONTADO,
                                                        TIPO_DOC,
                                                        NO_FISICO,
                                                        SERIE_FISICO,
                                                        IND_COD_CLIENTE,
                                                        COD_CLIENTE,
                                                        COD_CLIENTE_ASOC,
                                                        GRUPO,
                                                        NO_CLIENTE,
                                                        MONEDA,
                                                        IND_PENDIENTE,
                                                        DATOS_EXONERADO,
                                                        VENDEDOR,
                                                        NO_REFE_DEV,
                                                        NOMBRE_CLIENTE,
                                                        REIMPRESION,
                                                        TOTAL_BRUTO,
                                                        TOTAL_DESCUENTO,
                                                        TOTAL_IMP,
                                                        TOTAL,
                                                        TOTAL_IMP_ESPECIAL,
                                                        TIPO_CAMBIO,
                                                        CAJERO,
                                                        TOTAL_EXENTO,
                                                        TOTAL_GRAVADO,
                                                        COD_DESCUENTO_E,
                                                        MONTO_DESCUENTO_E,
                                                        PORC_DESCUENTO_E,
                                                        IND_APARTADO,
                                                        ABONO_INICIAL,
                                                        IND_CONFIRMADO,
                                                        IND_ANULADO,
                                                        TIPO_CAMBIO_C,
                                                        TIPO_CAMBIO_V,
                                                        IND_CON,
                                                        TSTAMP,
                                                        IND_GRAVADO,
                                                        IND_VENTA_EMPLEADO,
                                                        IND_VENTA_EXONERADA,
                                                        PORC_IV,
                                                        ID_IDENTIFICACION,
                                                        TELEFONO,
                                                        FECHA,
                                                        NO_CIERRE_CAJA,
                                                        IDENTIFICACION_EXONERADO,
                                                        NO_TRANSA_APDO,
                                                        RAZON,
                                                        TIPO_DOC_DEV,
                                                        CENTROF_D,
                                                        DIRECCION,
                                                        RIF,
                                                        TIPO_PERSONA,
                                                        NO_COMPROBANTE,
                                                        IMPRESORA,
                                                        SERIAL,
                                                        TIPO_CLIENTE,
                                                        COD_IDENTIF,
                                                        NO_ORDEN,
                                                        TOTAL_DESCUENTO_DOL,
                                                        TOTAL_DOL,
                                                        TOTAL_BRUTO_DOL,
                                                        PEND_POR_COBRAR )
                                          VALUES
                                          (:NO_CIA, :NO_TRANSA_MOV, :NO_TRANSA_CAJA, :CENTROD, :CENTROF, :TIPO_MOVIMIENTO
                                          ,:IND_VENTA_CONTADO, :TIPO_DOC, :NO_FISICO, :SERIE_FISICO, :IND_COD_CLIENTE, :COD_CLIENTE
                                          ,:COD_CLIENTE_ASOC, :GRUPO, :NO_CLIENTE, :MONEDA, :IND_PENDIENTE
                                          ,:DATOS_EXONERADO, :VENDEDOR, :NO_REFE_DEV, :NOMBRE_CLIENTE, :REIMPRESION, :TOTAL_BRUTO
                                          ,:TOTAL_DESCUENTO, :TOTAL_IMP, :TOTAL, :TOTAL_IMP_ESPECIAL, :TIPO_CAMBIO, :CAJERO, :TOTAL_EXENTO, :TOTAL_GRAVADO
                                          ,:COD_DESCUENTO_E, :MONTO_DESCUENTO_E, :PORC_DESCUENTO_E, :IND_APARTADO
                                          ,:ABONO_INICIAL, :IND_CONFIRMADO, :IND_ANULADO, :TIPO_CAMBIO_C, :TIPO_CAMBIO_V
                                          ,:IND_CON, :TSTAMP, :IND_GRAVADO, :IND_VENTA_EMPLEADO, :IND_VENTA_EXONERADA
                                          ,:PORC_IV, :ID_IDENTIFICACION, :TELEFONO, :FECHA, :NO_CIERRE_CAJA
                                          ,:IDENTIFICACION_EXONERADO, :NO_TRANSA_APDO, :RAZON, :TIPO_DOC_DEV, :CENTROF_D, :DIRECCION, :RIF, :TIPO_PERSONA
                                          ,:NO_COMPROBANTE, :IMPRESORA, :SERIAL, :TIPO_CLIENTE, :COD_IDENTIF
                                          ,:NO_ORDEN, :TOTAL_DESCUENTO_DOL, :TOTAL_DOL, :TOTAL_BRUTO_DOL, :PEND_POR_COBRAR)"

        ' Oconect is declared outside the Try and starts as Nothing so the Finally block can tell
        ' whether a connection object was ever created.
        Dim Oconect As OracleConnection = Nothing
        Try
            ' A bad connection string or an unreachable server throws here or on Open. Control
            ' then goes to the Catch, and no parameters are bound or statement run.
            Oconect = New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            Oconect.Open()
            ' Every caller value is bound as a parameter and never spliced into sqlstr, so the SQL
            ' text stays the same for every call.
            Dim _Cmd As New OracleCommand(sqlstr, Oconect)
            ' The arguments in this method are all strings, so AgregarParametroOracle turns any
            ' Nothing or empty string into a database NULL. Any other text, including "0" or
            ' spaces, is bound as the text itself.
            AgregarParametroOracle(_Cmd, "NO_CIA", NO_CIA)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_MOV", NO_TRANSA_MOV)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_CAJA", NO_TRANSA_CAJA)
            AgregarParametroOracle(_Cmd, "CENTROD", CENTROD)
            AgregarParametroOracle(_Cmd, "CENTROF", CENTROF)
            AgregarParametroOracle(_Cmd, "TIPO_MOVIMIENTO", TIPO_MOVIMIENTO)
            AgregarParametroOracle(_Cmd, "IND_VENTA_CONTADO", IND_VENTA_CONTADO)
            AgregarParametroOracle(_Cmd, "TIPO_DOC", TIPO_DOC)
            AgregarParametroOracle(_Cmd, "NO_FISICO", NO_FISICO)
            AgregarParametroOracle(_Cmd, "SERIE_FISICO", SERIE_FISICO)
            AgregarParametroOracle(_Cmd, "IND_COD_CLIENTE", IND_COD_CLIENTE)
            AgregarParametroOracle(_Cmd, "COD_CLIENTE", COD_CLIENTE)
            AgregarParametroOracle(_Cmd, "COD_CLIENTE_ASOC", COD_CLIENTE_ASOC)
            AgregarParametroOracle(_Cmd, "GRUPO", GRUPO)
            AgregarParametroOracle(_Cmd, "NO_CLIENTE", NO_CLIENTE)
            AgregarParametroOracle(_Cmd, "MONEDA", MONEDA)
            AgregarParametroOracle(_Cmd, "IND_PENDIENTE", IND_PENDIENTE)
            AgregarParametroOracle(_Cmd, "DATOS_EXONERADO", DATOS_EXONERADO)
            AgregarParametroOracle(_Cmd, "VENDEDOR", VENDEDOR)
            AgregarParametroOracle(_Cmd, "NO_REFE_DEV", NO_REFE_DEV)
            AgregarParametroOracle(_Cmd, "NOMBRE_CLIENTE", NOMBRE_CLIENTE)
            AgregarParametroOracle(_Cmd, "REIMPRESION", REIMPRESION)
            ' The amounts here arrive as text. If a target column is numeric, the database does
            ' the conversion, and text it cannot convert makes ExecuteReader throw, so the method
            ' returns the error text.
            AgregarParametroOracle(_Cmd, "TOTAL_BRUTO", TOTAL_BRUTO)
            AgregarParametroOracle(_Cmd, "TOTAL_DESCUENTO", TOTAL_DESCUENTO)
            AgregarParametroOracle(_Cmd, "TOTAL_IMP", TOTAL_IMP)
            ' Worked case: TOTAL = "" binds DBNull, so the column gets NULL. TOTAL = "125.50"
            ' binds the string "125.50", and any numeric interpretation is left to the database.
            AgregarParametroOracle(_Cmd, "TOTAL", TOTAL)
            AgregarParametroOracle(_Cmd, "TOTAL_IMP_ESPECIAL", TOTAL_IMP_ESPECIAL)
            AgregarParametroOracle(_Cmd, "TIPO_CAMBIO", TIPO_CAMBIO)
            AgregarParametroOracle(_Cmd, "CAJERO", CAJERO)
            AgregarParametroOracle(_Cmd, "TOTAL_EXENTO", TOTAL_EXENTO)
            AgregarParametroOracle(_Cmd, "TOTAL_GRAVADO", TOTAL_GRAVADO)
            AgregarParametroOracle(_Cmd, "COD_DESCUENTO_E", COD_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "MONTO_DESCUENTO_E", MONTO_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "PORC_DESCUENTO_E", PORC_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "IND_APARTADO", IND_APARTADO)
            AgregarParametroOracle(_Cmd, "ABONO_INICIAL", ABONO_INICIAL)
            AgregarParametroOracle(_Cmd, "IND_CONFIRMADO", IND_CONFIRMADO)
            AgregarParametroOracle(_Cmd, "IND_ANULADO", IND_ANULADO)
            AgregarParametroOracle(_Cmd, "TIPO_CAMBIO_C", TIPO_CAMBIO_C)
            AgregarParametroOracle(_Cmd, "TIPO_CAMBIO_V", TIPO_CAMBIO_V)
            AgregarParametroOracle(_Cmd, "IND_CON", IND_CON)
            ' TSTAMP, like FECHA below, is passed as plain text in this variant, so its format
            ' must be one the database accepts for the column it lands in.
            AgregarParametroOracle(_Cmd, "TSTAMP", TSTAMP)
            AgregarParametroOracle(_Cmd, "IND_GRAVADO", IND_GRAVADO)
            AgregarParametroOracle(_Cmd, "IND_VENTA_EMPLEADO", IND_VENTA_EMPLEADO)
            AgregarParametroOracle(_Cmd, "IND_VENTA_EXONERADA", IND_VENTA_EXONERADA)
            AgregarParametroOracle(_Cmd, "PORC_IV", PORC_IV)
            AgregarParametroOracle(_Cmd, "ID_IDENTIFICACION", ID_IDENTIFICACION)
            AgregarParametroOracle(_Cmd, "TELEFONO", TELEFONO)
            ' FECHA is text here too. An empty FECHA becomes NULL rather than a default date.
            AgregarParametroOracle(_Cmd, "FECHA", FECHA)
            AgregarParametroOracle(_Cmd, "NO_CIERRE_CAJA", NO_CIERRE_CAJA)
            AgregarParametroOracle(_Cmd, "IDENTIFICACION_EXONERADO", IDENTIFICACION_EXONERADO)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_APDO", NO_TRANSA_APDO)
            AgregarParametroOracle(_Cmd, "RAZON", RAZON)
            AgregarParametroOracle(_Cmd, "TIPO_DOC_DEV", TIPO_DOC_DEV)
            AgregarParametroOracle(_Cmd, "CENTROF_D", CENTROF_D)
            AgregarParametroOracle(_Cmd, "DIRECCION", DIRECCION)
            AgregarParametroOracle(_Cmd, "RIF", RIF)
            AgregarParametroOracle(_Cmd, "TIPO_PERSONA", TIPO_PERSONA)
            AgregarParametroOracle(_Cmd, "NO_COMPROBANTE", NO_COMPROBANTE)
            AgregarParametroOracle(_Cmd, "IMPRESORA", IMPRESORA)
            AgregarParametroOracle(_Cmd, "SERIAL", SERIAL)
            AgregarParametroOracle(_Cmd, "TIPO_CLIENTE", TIPO_CLIENTE)
            AgregarParametroOracle(_Cmd, "COD_IDENTIF", COD_IDENTIF)
            AgregarParametroOracle(_Cmd, "NO_ORDEN", NO_ORDEN)
            AgregarParametroOracle(_Cmd, "TOTAL_DESCUENTO_DOL", TOTAL_DESCUENTO_DOL)
            AgregarParametroOracle(_Cmd, "TOTAL_DOL", TOTAL_DOL)
            AgregarParametroOracle(_Cmd, "TOTAL_BRUTO_DOL", TOTAL_BRUTO_DOL)
            ' PEND_POR_COBRAR is the last placeholder in the VALUES list. Any new column must be
            ' bound before the statement runs.
            AgregarParametroOracle(_Cmd, "PEND_POR_COBRAR", PEND_POR_COBRAR)
            Dim _Adp As New OracleDataAdapter(_Cmd)
            Dim Oread As OracleDataReader
            ' Calling ExecuteReader is what runs the INSERT. A constraint or conversion error
            ' throws here, so the Close and COMMITORACLE calls below are skipped and the Catch
            ' records the failure.
            Oread = _Cmd.ExecuteReader

            ' The connection is closed before COMMITORACLE is called. The Finally block closes it
            ' again, which has no effect on an already closed connection.
            Oconect.Close()
            ' COMMITORACLE is reached only when the insert did not throw. This string-typed header
            ' insert is the only method in this file that calls it.
            COMMITORACLE()
            'Interfaz ERP NAF
            resp = "SUCCESSFULL"

        Catch ex As Exception
            ' errores is a class member that these methods only ever set to 1, never back to 0.
            ' Code reading it sees that some failure happened, not which one.
            errores = 1
            ' The full exception text, stack trace included, is returned as a normal string result
            ' rather than a SOAP fault. Callers can therefore spot success only by comparing the
            ' result with the exact token "SUCCESSFULL".
            resp = ex.ToString
        Finally
            ' This runs after both success and failure. The Nothing check covers the case where
            ' the OracleConnection constructor itself threw.
            If Oconect IsNot Nothing Then Oconect.Close()
        End Try

        ' The result is either "SUCCESSFULL" or the exception text.
        Return resp

    End Function

    ''' <summary>
    ''' This is the typed variant of the header insert. Amounts, counters and dates arrive as
    ''' Decimal, DateTime and Date, so a malformed value is rejected while the SOAP request is read,
    ''' before any database work starts. It also writes IND_TIPO_ANU and IND_PROCESADO_OC, which the
    ''' string variant leaves out. It returns "SUCEFULL" rather than "SUCCESSFULL" and does not call
    ''' COMMITORACLE.
    ''' </summary>
    <WebMethod(Description:="Inserta Datos en Tabla Cabecera Factura ORACLE")>
    Public Function INSERT_PVHENCABEZADO_MOVIMIENTOS(ByVal NO_CIA As String, ByVal NO_TRANSA_MOV As String, ByVal NO_TRANSA_CAJA As String, ByVal CENTROD As String, ByVal CENTROF As String,
                                       ByVal TIPO_MOVIMIENTO As String, ByVal IND_VENTA_CONTADO As String, ByVal TIPO_DOC As String, ByVal NO_FISICO As String, ByVal SERIE_FISICO As String,
                                       ByVal IND_COD_CLIENTE As String, ByVal COD_CLIENTE As String, ByVal COD_CLIENTE_ASOC As String, ByVal GRUPO As String, ByVal NO_CLIENTE As Decimal,
                                       ByVal MONEDA As String, ByVal IND_PENDIENTE As String, ByVal DATOS_EXONERADO As String, ByVal VENDEDOR As String, ByVal NO_REFE_DEV As String, ByVal NOMBRE_CLIENTE As String, ByVal REIMPRESION As Decimal,
                                       ByVal TOTAL_BRUTO As Decimal, ByVal TOTAL_DESCUENTO As Decimal, ByVal TOTAL_IMP As Decimal, ByVal TOTAL As Decimal, ByVal TOTAL_IMP_ESPECIAL As Decimal, ByVal TIPO_CAMBIO As Decimal, ByVal CAJERO As String, ByVal TOTAL_EXENTO As Decimal, ByVal TOTAL_GRAVADO As Decimal, ByVal COD_DESCUENTO_E As String, ByVal MONTO_DESCUENTO_E As Decimal, ByVal PORC_DESCUENTO_E As Decimal, ByVal IND_APARTADO As String, ByVal ABONO_INICIAL As Decimal, ByVal IND_CONFIRMADO As String, ByVal IND_ANULADO As String, ByVal TIPO_CAMBIO_C As Decimal, ByVal TIPO_CAMBIO_V As Decimal, ByVal IND_CON As String, ByVal TSTAMP As DateTime, ByVal IND_GRAVADO As String, ByVal IND_VENTA_EMPLEADO As String, ByVal IND_VENTA_EXONERADA As String,
                                       ByVal PORC_IV As Decimal, ByVal ID_IDENTIFICACION As String,
                                       ByVal TELEFONO As String, ByVal FECHA As Date, ByVal NO_CIERRE_CAJA As Decimal, ByVal IDENTIFICACION_EXONERADO As String, ByVal NO_TRANSA_APDO As String, ByVal RAZON As String,
                                       ByVal IND_TIPO_ANU As String, ByVal TIPO_DOC_DEV As String, ByVal IND_PROCESADO_OC As String, ByVal CENTROF_D As String, ByVal DIRECCION As String, ByVal RIF As String, ByVal TIPO_PERSONA As String, ByVal NO_COMPROBANTE As String, ByVal IMPRESORA As String, ByVal SERIAL As String, ByVal TIPO_CLIENTE As String, ByVal COD_IDENTIF As String,
                                       ByVal NO_ORDEN As String, ByVal TOTAL_DESCUENTO_DOL As Decimal, ByVal TOTAL_DOL As Decimal, ByVal TOTAL_BRUTO_DOL As Decimal, ByVal PEND_POR_COBRAR As String) As String

        ' resp holds either "SUCEFULL" or the exception text. Callers must test for this spelling,
        ' not the one used by INSERT_PVHENCABEZADO_ORACLE.
        Dim resp As String
        Dim dsdepositos As New DataSet
        Dim dtdepositos As New DataTable
        Dim DR As String
        Dim sqlstr As String

        ' This uses the same table and column order as the string variant, plus IND_TIPO_ANU after
        ' RAZON and IND_PROCESADO_OC after TIPO_DOC_DEV. The placeholders and bindings must stay
        ' in step with this list.
        sqlstr = "INSERT INTO PVHENCABEZADO_MOVIMIENTOS (NO_CIA,
                                          NO_TRANSA_MOV,
                                          NO_TRANSA_CAJA,
                                          CENTROD,
                                          CENTROF,
                                          TIPO_MOVIMIENTO,
                                          IND_VENTA_CONTADO,
                                          TIPO_DOC,
                                          NO_FISICO,
                                          SERIE_FISICO,
                                          IND_COD_CLIENTE,
                                          COD_CLIENTE,
                                          COD_CLIENTE_ASOC,
                                          GRUPO,
                                          NO_CLIENTE,
                                          MONEDA,
                                          IND_PENDIENTE,
                                          DATOS_EXONERADO,
                                          VENDEDOR,
                                          NO_REFE_DEV,
                                          NOMBRE_CLIENTE,
                                          REIMPRESION,
                                          TOTAL_BRUTO,
                                          TOTAL_DESCUENTO,
                                          TOTAL_IMP,
                                          TOTAL,
                                          TOTAL_IMP_ESPECIAL,
                                          TIPO_CAMBIO,
                                          CAJERO,
                                          TOTAL_EXENTO,
                                          TOTAL_GRAVADO,
                                          COD_DESCUENTO_E,
                                          MONTO_DESCUENTO_E,
                                          PORC_DESCUENTO_E,
                                          IND_APARTADO,
                                          ABONO_INICIAL,
                                          IND_CONFIRMADO,
                                          IND_ANULADO,
                                          TIPO_CAMBIO_C,
                                          TIPO_CAMBIO_V,
                                          IND_CON,
                                          TSTAMP,
                                          IND_GRAVADO,
                                          IND_VENTA_EMPLEADO,
                                          IND_VENTA_EXONERADA,
                                          PORC_IV,
                                          ID_IDENTIFICACION,
                                          TELEFONO,
                                          FECHA,
                                          NO_CIERRE_CAJA,
                                          IDENTIFICACION_EXONERADO,
                                          NO_TRANSA_APDO,
                                          RAZON,
                                          IND_TIPO_ANU,
                                          TIPO_DOC_DEV,
                                          IND_PROCESADO_OC,
                                          CENTROF_D,
                                          DIRECCION,
                                          RIF,
                                          TIPO_PERSONA,
                                          NO_COMPROBANTE,
                                          IMPRESORA,
                                          SERIAL,
                                          TIPO_CLIENTE,
                                          COD_IDENTIF,
                                          NO_ORDEN,
                                          TOTAL_DESCUENTO_DOL,
                                          TOTAL_DOL,
                                          TOTAL_BRUTO_DOL,
                                          PEND_POR_COBRAR )
        VALUES
                                          (:NO_CIA, :NO_TRANSA_MOV, :NO_TRANSA_CAJA, :CENTROD, :CENTROF, :TIPO_MOVIMIENTO
                                          ,:IND_VENTA_CONTADO, :TIPO_DOC, :NO_FISICO, :SERIE_FISICO, :IND_COD_CLIENTE, :COD_CLIENTE
                                          ,:COD_CLIENTE_ASOC, :GRUPO, :NO_CLIENTE, :MONEDA, :IND_PENDIENTE
                                          ,:DATOS_EXONERADO, :VENDEDOR, :NO_REFE_DEV, :NOMBRE_CLIENTE, :REIMPRESION, :TOTAL_BRUTO
                                          ,:TOTAL_DESCUENTO, :TOTAL_IMP, :TOTAL, :TOTAL_IMP_ESPECIAL, :TIPO_CAMBIO, :CAJERO, :TOTAL_EXENTO, :TOTAL_GRAVADO
                                          ,:COD_DESCUENTO_E, :MONTO_DESCUENTO_E, :PORC_DESCUENTO_E, :IND_APARTADO
                                          ,:ABONO_INICIAL, :IND_CONFIRMADO, :IND_ANULADO, :TIPO_CAMBIO_C, :TIPO_CAMBIO_V
                                          ,:IND_CON, :TSTAMP, :IND_GRAVADO, :IND_VENTA_EMPLEADO, :IND_VENTA_EXONERADA
                                          ,:PORC_IV, :ID_IDENTIFICACION, :TELEFONO, :FECHA, :NO_CIERRE_CAJA
                                          ,:IDENTIFICACION_EXONERADO, :NO_TRANSA_APDO, :RAZON, :IND_TIPO_ANU, :TIPO_DOC_DEV, :IND_PROCESADO_OC, :CENTROF_D, :DIRECCION, :RIF, :TIPO_PERSONA
                                          ,:NO_COMPROBANTE, :IMPRESORA, :SERIAL, :TIPO_CLIENTE, :COD_IDENTIF
                                          ,:NO_ORDEN, :TOTAL_DESCUENTO_DOL, :TOTAL_DOL, :TOTAL_BRUTO_DOL, :PEND_POR_COBRAR)"

        ' Oconect starts as Nothing for the same reason as in the string variant: the Finally
        ' block closes only a connection that was actually created.
        Dim Oconect As OracleConnection = Nothing
        Try
            ' Each call opens a fresh connection, so this header insert and any line inserts for
            ' the same transaction do not share a session.
            Oconect = New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            Oconect.Open()
            Dim _Cmd As New OracleCommand(sqlstr, Oconect)
            ' String arguments that are Nothing or empty become NULL. The Decimal, DateTime and
            ' Date arguments are never empty text, so they are always bound as values.
            AgregarParametroOracle(_Cmd, "NO_CIA", NO_CIA)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_MOV", NO_TRANSA_MOV)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_CAJA", NO_TRANSA_CAJA)
            AgregarParametroOracle(_Cmd, "CENTROD", CENTROD)
            AgregarParametroOracle(_Cmd, "CENTROF", CENTROF)
            AgregarParametroOracle(_Cmd, "TIPO_MOVIMIENTO", TIPO_MOVIMIENTO)
            AgregarParametroOracle(_Cmd, "IND_VENTA_CONTADO", IND_VENTA_CONTADO)
            AgregarParametroOracle(_Cmd, "TIPO_DOC", TIPO_DOC)
            AgregarParametroOracle(_Cmd, "NO_FISICO", NO_FISICO)
            AgregarParametroOracle(_Cmd, "SERIE_FISICO", SERIE_FISICO)
            AgregarParametroOracle(_Cmd, "IND_COD_CLIENTE", IND_COD_CLIENTE)
            AgregarParametroOracle(_Cmd, "COD_CLIENTE", COD_CLIENTE)
            AgregarParametroOracle(_Cmd, "COD_CLIENTE_ASOC", COD_CLIENTE_ASOC)
            AgregarParametroOracle(_Cmd, "GRUPO", GRUPO)
            ' NO_CLIENTE is a Decimal here. CStr(0D) gives "0", not "", so a zero client number is
            ' stored as 0 rather than NULL.
            AgregarParametroOracle(_Cmd, "NO_CLIENTE", NO_CLIENTE)
            AgregarParametroOracle(_Cmd, "MONEDA", MONEDA)
            AgregarParametroOracle(_Cmd, "IND_PENDIENTE", IND_PENDIENTE)
            AgregarParametroOracle(_Cmd, "DATOS_EXONERADO", DATOS_EXONERADO)
            AgregarParametroOracle(_Cmd, "VENDEDOR", VENDEDOR)
            AgregarParametroOracle(_Cmd, "NO_REFE_DEV", NO_REFE_DEV)
            AgregarParametroOracle(_Cmd, "NOMBRE_CLIENTE", NOMBRE_CLIENTE)
            ' REIMPRESION and the totals that follow are Decimals. A caller that wants a NULL in
            ' these columns cannot get one through this method, because every Decimal binds as a
            ' number.
            AgregarParametroOracle(_Cmd, "REIMPRESION", REIMPRESION)
            AgregarParametroOracle(_Cmd, "TOTAL_BRUTO", TOTAL_BRUTO)
            AgregarParametroOracle(_Cmd, "TOTAL_DESCUENTO", TOTAL_DESCUENTO)
            AgregarParametroOracle(_Cmd, "TOTAL_IMP", TOTAL_IMP)
            AgregarParametroOracle(_Cmd, "TOTAL", TOTAL)
            AgregarParametroOracle(_Cmd, "TOTAL_IMP_ESPECIAL", TOTAL_IMP_ESPECIAL)
            AgregarParametroOracle(_Cmd, "TIPO_CAMBIO", TIPO_CAMBIO)
            AgregarParametroOracle(_Cmd, "CAJERO", CAJERO)
            AgregarParametroOracle(_Cmd, "TOTAL_EXENTO", TOTAL_EXENTO)
            AgregarParametroOracle(_Cmd, "TOTAL_GRAVADO", TOTAL_GRAVADO)
            AgregarParametroOracle(_Cmd, "COD_DESCUENTO_E", COD_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "MONTO_DESCUENTO_E", MONTO_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "PORC_DESCUENTO_E", PORC_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "IND_APARTADO", IND_APARTADO)
            AgregarParametroOracle(_Cmd, "ABONO_INICIAL", ABONO_INICIAL)
            AgregarParametroOracle(_Cmd, "IND_CONFIRMADO", IND_CONFIRMADO)
            AgregarParametroOracle(_Cmd, "IND_ANULADO", IND_ANULADO)
            AgregarParametroOracle(_Cmd, "TIPO_CAMBIO_C", TIPO_CAMBIO_C)
            AgregarParametroOracle(_Cmd, "TIPO_CAMBIO_V", TIPO_CAMBIO_V)
            AgregarParametroOracle(_Cmd, "IND_CON", IND_CON)
            ' TSTAMP is a DateTime, whose text form is never empty, so it is always sent as a date
            ' value. The parameter type is inferred from the runtime type rather than from text.
            AgregarParametroOracle(_Cmd, "TSTAMP", TSTAMP)
            AgregarParametroOracle(_Cmd, "IND_GRAVADO", IND_GRAVADO)
            AgregarParametroOracle(_Cmd, "IND_VENTA_EMPLEADO", IND_VENTA_EMPLEADO)
            AgregarParametroOracle(_Cmd, "IND_VENTA_EXONERADA", IND_VENTA_EXONERADA)
            AgregarParametroOracle(_Cmd, "PORC_IV", PORC_IV)
            AgregarParametroOracle(_Cmd, "ID_IDENTIFICACION", ID_IDENTIFICACION)
            AgregarParametroOracle(_Cmd, "TELEFONO", TELEFONO)
            ' FECHA is a Date and behaves the same way: a date value is always bound, never NULL.
            AgregarParametroOracle(_Cmd, "FECHA", FECHA)
            ' NO_CIERRE_CAJA is a Decimal, so a closing number of 0 is written as 0.
            AgregarParametroOracle(_Cmd, "NO_CIERRE_CAJA", NO_CIERRE_CAJA)
            AgregarParametroOracle(_Cmd, "IDENTIFICACION_EXONERADO", IDENTIFICACION_EXONERADO)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_APDO", NO_TRANSA_APDO)
            AgregarParametroOracle(_Cmd, "RAZON", RAZON)
            ' IND_TIPO_ANU is bound only in this variant. An empty string stores NULL.
            AgregarParametroOracle(_Cmd, "IND_TIPO_ANU", IND_TIPO_ANU)
            AgregarParametroOracle(_Cmd, "TIPO_DOC_DEV", TIPO_DOC_DEV)
            ' IND_PROCESADO_OC is likewise bound only here. Its position in the VALUES list sits
            ' between TIPO_DOC_DEV and CENTROF_D.
            AgregarParametroOracle(_Cmd, "IND_PROCESADO_OC", IND_PROCESADO_OC)
            AgregarParametroOracle(_Cmd, "CENTROF_D", CENTROF_D)
            AgregarParametroOracle(_Cmd, "DIRECCION", DIRECCION)
            AgregarParametroOracle(_Cmd, "RIF", RIF)
            AgregarParametroOracle(_Cmd, "TIPO_PERSONA", TIPO_PERSONA)
            AgregarParametroOracle(_Cmd, "NO_COMPROBANTE", NO_COMPROBANTE)
            AgregarParametroOracle(_Cmd, "IMPRESORA", IMPRESORA)
            AgregarParametroOracle(_Cmd, "SERIAL", SERIAL)
            AgregarParametroOracle(_Cmd, "TIPO_CLIENTE", TIPO_CLIENTE)
            AgregarParametroOracle(_Cmd, "COD_IDENTIF", COD_IDENTIF)
            AgregarParametroOracle(_Cmd, "NO_ORDEN", NO_ORDEN)
            AgregarParametroOracle(_Cmd, "TOTAL_DESCUENTO_DOL", TOTAL_DESCUENTO_DOL)
            AgregarParametroOracle(_Cmd, "TOTAL_DOL", TOTAL_DOL)
            AgregarParametroOracle(_Cmd, "TOTAL_BRUTO_DOL", TOTAL_BRUTO_DOL)
            ' The binding list ends with the same column as the VALUES list. An extra or missing
            ' binding would make the statement fail when it runs.
            AgregarParametroOracle(_Cmd, "PEND_POR_COBRAR", PEND_POR_COBRAR)
            Dim _Adp As New OracleDataAdapter(_Cmd)
            Dim Oread As OracleDataReader
            ' The INSERT runs here. Unlike the string variant, no COMMITORACLE call follows, and
            ' the connection is closed only in the Finally block.
            Oread = _Cmd.ExecuteReader


            'Interfaz ERP NAF
            resp = "SUCEFULL"

        Catch ex As Exception
            ' On failure errores is set to 1, the same shared flag used by the other insert
            ' methods.
            errores = 1
            ' The full exception text is returned as the method's normal result.
            resp = ex.ToString
        Finally
            ' This closes the connection on both paths. The Nothing check covers a constructor
            ' failure.
            If Oconect IsNot Nothing Then Oconect.Close()
        End Try

        ' The result is "SUCEFULL" or the exception text.
        Return resp

    End Function

    ''' <summary>
    ''' Writes one row of PVHLINEAS_MOVIMIENTO per call. A caller with several invoice lines calls
    ''' it once per line under the same NO_CIA and NO_TRANSA_MOV, each with its own LINEA. The
    ''' method itself does not look for the matching header row. Every numeric and date argument is
    ''' typed, so only the string arguments can become NULL.
    ''' </summary>
    <WebMethod(Description:="Inserta Datos en Tabla Linea Factura ORACLE")>
    Public Function INSERT_PVHLINEAS_MOVIMIENTO(ByVal NO_CIA As String, ByVal NO_TRANSA_MOV As String, ByVal LINEA As Decimal, ByVal NO_ARTI As String, ByVal SERIE As String, ByVal CANTIDAD As Decimal, ByVal PRECIO As Decimal,
                                       ByVal MONTO_BRUTO As Decimal, ByVal DESCUENTO As Decimal, ByVal IND_GRAVADO As String, ByVal MONTO_IMP As Decimal, ByVal TOTAL_NETO As Decimal, ByVal MONTO_IMP_ESPECIAL As Decimal, ByVal NO_LISTA_REGALO As String, ByVal NO_TRANSA_BOL As String, ByVal COD_OFERTA As String, ByVal COD_DESCUENTO_E As String, ByVal PORC_DESCUENTO_E As Decimal, ByVal COD_ALTERNO As String, ByVal COSTO_TOTAL As Decimal, ByVal TSTAMP As DateTime, ByVal BODEGA As String, ByVal UN_DEVUELTAS As Decimal, ByVal IND_PROCE_PRECIOSBAJOS As String, ByVal TIPO_PRECIO As String, ByVal PRECIO_SEGMENTO As Decimal, ByVal PORC_IMPUESTO As Decimal, ByVal PRECIO_DOL As Decimal, ByVal MONTO_BRUTO_DOL As Decimal, ByVal DESCUENTO_DOL As Decimal, ByVal TOTAL_NETO_DOL As Decimal) As String

        ' resp holds "SUCEFULL" or the exception text, the same token as the typed header insert.
        Dim resp As String
        Dim dsdepositos As New DataSet
        Dim dtdepositos As New DataTable
        Dim DR As String
        Dim sqlstr As String

        ' Each placeholder, from :NO_CIA to :TOTAL_NETO_DOL, must have a binding of the same name
        ' below. The column list, the VALUES list and the bindings change together.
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
                                          TOTAL_NETO_DOL)
        VALUES
                                          (:NO_CIA, :NO_TRANSA_MOV, :LINEA, :NO_ARTI, :SERIE, :CANTIDAD, :PRECIO
                                          ,:MONTO_BRUTO, :DESCUENTO, :IND_GRAVADO, :MONTO_IMP, :TOTAL_NETO, :MONTO_IMP_ESPECIAL
                                          ,:NO_LISTA_REGALO, :NO_TRANSA_BOL, :COD_OFERTA, :COD_DESCUENTO_E, :PORC_DESCUENTO_E, :COD_ALTERNO, :COSTO_TOTAL
                                          ,:TSTAMP, :BODEGA, :UN_DEVUELTAS, :IND_PROCE_PRECIOSBAJOS, :TIPO_PRECIO, :PRECIO_SEGMENTO
                                          ,:PORC_IMPUESTO, :PRECIO_DOL, :MONTO_BRUTO_DOL, :DESCUENTO_DOL, :TOTAL_NETO_DOL)"

        ' Oconect starts as Nothing so the Finally block can skip the close when no connection
        ' object was ever created.
        Dim Oconect As OracleConnection = Nothing
        Try
            ' This opens its own connection, separate from the one used for the header.
            Oconect = New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            Oconect.Open()
            Dim _Cmd As New OracleCommand(sqlstr, Oconect)
            ' Binding goes through the shared helper. Here only string fields such as SERIE,
            ' NO_LISTA_REGALO or COD_OFERTA can turn into NULL when empty.
            AgregarParametroOracle(_Cmd, "NO_CIA", NO_CIA)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_MOV", NO_TRANSA_MOV)
            ' LINEA is a Decimal. Line number 0 is bound as 0, not NULL.
            AgregarParametroOracle(_Cmd, "LINEA", LINEA)
            AgregarParametroOracle(_Cmd, "NO_ARTI", NO_ARTI)
            AgregarParametroOracle(_Cmd, "SERIE", SERIE)
            ' Quantities and amounts are Decimals. For example CANTIDAD = 2 and PRECIO = 10.5 are
            ' bound as numbers 2 and 10.5, and this method does not compare MONTO_BRUTO with their
            ' product.
            AgregarParametroOracle(_Cmd, "CANTIDAD", CANTIDAD)
            AgregarParametroOracle(_Cmd, "PRECIO", PRECIO)
            AgregarParametroOracle(_Cmd, "MONTO_BRUTO", MONTO_BRUTO)
            AgregarParametroOracle(_Cmd, "DESCUENTO", DESCUENTO)
            AgregarParametroOracle(_Cmd, "IND_GRAVADO", IND_GRAVADO)
            AgregarParametroOracle(_Cmd, "MONTO_IMP", MONTO_IMP)
            AgregarParametroOracle(_Cmd, "TOTAL_NETO", TOTAL_NETO)
            AgregarParametroOracle(_Cmd, "MONTO_IMP_ESPECIAL", MONTO_IMP_ESPECIAL)
            AgregarParametroOracle(_Cmd, "NO_LISTA_REGALO", NO_LISTA_REGALO)
            AgregarParametroOracle(_Cmd, "NO_TRANSA_BOL", NO_TRANSA_BOL)
            AgregarParametroOracle(_Cmd, "COD_OFERTA", COD_OFERTA)
            AgregarParametroOracle(_Cmd, "COD_DESCUENTO_E", COD_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "PORC_DESCUENTO_E", PORC_DESCUENTO_E)
            AgregarParametroOracle(_Cmd, "COD_ALTERNO", COD_ALTERNO)
            AgregarParametroOracle(_Cmd, "COSTO_TOTAL", COSTO_TOTAL)
            ' TSTAMP is a DateTime and is always bound as a date value.
            AgregarParametroOracle(_Cmd, "TSTAMP", TSTAMP)
            AgregarParametroOracle(_Cmd, "BODEGA", BODEGA)
            AgregarParametroOracle(_Cmd, "UN_DEVUELTAS", UN_DEVUELTAS)
            AgregarParametroOracle(_Cmd, "IND_PROCE_PRECIOSBAJOS", IND_PROCE_PRECIOSBAJOS)
            AgregarParametroOracle(_Cmd, "TIPO_PRECIO", TIPO_PRECIO)
            AgregarParametroOracle(_Cmd, "PRECIO_SEGMENTO", PRECIO_SEGMENTO)
            AgregarParametroOracle(_Cmd, "PORC_IMPUESTO", PORC_IMPUESTO)
            ' The _DOL amounts are passed through as given. This method does not calculate them
            ' from the local-currency amounts.
            AgregarParametroOracle(_Cmd, "PRECIO_DOL", PRECIO_DOL)
            AgregarParametroOracle(_Cmd, "MONTO_BRUTO_DOL", MONTO_BRUTO_DOL)
            AgregarParametroOracle(_Cmd, "DESCUENTO_DOL", DESCUENTO_DOL)
            AgregarParametroOracle(_Cmd, "TOTAL_NETO_DOL", TOTAL_NETO_DOL)
            Dim _Adp As New OracleDataAdapter(_Cmd)
            Dim Oread As OracleDataReader
            ' The INSERT runs here. A failure throws, skips the success assignment, and lands in
            ' the Catch.
            Oread = _Cmd.ExecuteReader


            'Interfaz ERP NAF
            resp = "SUCEFULL"

        Catch ex As Exception
            ' errores is set to 1 on failure, as in the header inserts.
            errores = 1
            ' The exception text, with stack trace, becomes the return value.
            resp = ex.ToString
        Finally
            ' This runs on every path. The Nothing check covers a constructor failure.
            If Oconect IsNot Nothing Then Oconect.Close()
        End Try

        ' The result is "SUCEFULL" or the exception text.
        Return resp

    End Function

    ''' <summary>
    ''' Advances the integration sequence in three steps: read the current value, compute the next
    ''' one, then store both through NORVALOR_UPDATE_DocEntryIntegracion. The read and the write use
    ''' separate connections with no transaction around them, so two overlapping calls can both read
    ''' the same current value. The procedure receives the previous value alongside the new one.
    ''' </summary>
    <WebMethod(Description:="Actualiza el consecutivo utilizado en la integracion con ERP NAF")>
    Public Function UpdateDocEntryIntegracion() As String

        ' sqlConnec is created before the Try so the Finally block can dispose it whatever happens
        ' inside.
        Dim sqlConnec As New SqlConnection
        Try

            Dim sqlcomand As New SqlCommand
            Dim dataAd As New SqlDataAdapter
            Dim dataSt As New DataSet
            ' This calls GetDocEntryIntegracion, which opens its own connection, and takes the
            ' first cell of its first table. An empty result makes Rows(0) throw, which is caught
            ' below and returned as the error message.
            Dim stat As Object = GetDocEntryIntegracion.Tables(0).Rows(0).Item(0)
            ' The new value comes from IncDecFunc with the current value and "SUMA". The result is
            ' a String, while stat stays the untyped value read from the DataSet.
            Dim stat2 As String = IncDecFunc(stat, "SUMA")

            ' The update uses the same back-office connection string as the read.
            sqlConnec.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlcomand.Connection = sqlConnec
            sqlcomand.Connection.Open()

            sqlcomand.CommandText = "NORVALOR_UPDATE_DocEntryIntegracion"
            ' Both values are sent as NVarChar whatever their original type, so the stored
            ' procedure receives text.
            sqlcomand.Parameters.Add("@DocEntryIntegracion", SqlDbType.NVarChar).Value = stat2
            ' The value that was read is passed as the previous value, so the procedure can see
            ' which value the new one was computed from.
            sqlcomand.Parameters.Add("@DocEntryIntegracionAnterior", SqlDbType.NVarChar).Value = stat
            sqlcomand.CommandType = CommandType.StoredProcedure

            ' ExecuteNonQuery returns the affected row count. A count of 0, or the -1 that SQL
            ' Server reports when the procedure suppresses row counts, sends the method to the
            ' UNSUCCESSFULL branch.
            If sqlcomand.ExecuteNonQuery > 0 Then

                ' The connection is closed and disposed before returning. The Finally block
                ' disposes it again, which a SqlConnection allows.
                sqlcomand.Connection.Close()
                sqlcomand.Connection.Dispose()
                Return "SUCCESSFULL"

            Else

                ' This branch also releases the connection before returning "UNSUCCESSFULL".
                sqlcomand.Connection.Close()
                sqlcomand.Connection.Dispose()
                Return "UNSUCCESSFULL"

            End If

        Catch

            ' Err.Description holds the caught exception's message. Unlike the Oracle inserts,
            ' this path does not set errores and returns only the message, with no stack trace.
            Return Err.Description

        Finally
            ' This runs after both returns and the catch, so the connection is released even when
            ' GetDocEntryIntegracion or IncDecFunc threw before it was opened.
            sqlConnec.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the DataSet filled by NORVALOR_GET_DocEntryIntegracion. UpdateDocEntryIntegracion
    ''' reads its first table's first cell as the current sequence value.
    ''' </summary>
    <WebMethod(Description:="Obtiene el consecutivo utilizado en la integracion con ERP NAF")>
    Public Function GetDocEntryIntegracion() As DataSet

        Dim dsX, ds As New DataSet()

        Dim sqlConnec As New SqlConnection
        Dim sqlcomand As New SqlCommand
        Dim dataAd As New SqlDataAdapter
        Dim dataSt As New DataSet
        ' The read goes to the back-office SQL Server database, not to Oracle.
        sqlConnec.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        sqlcomand.Connection = sqlConnec

        sqlcomand.CommandText = "NORVALOR_GET_DocEntryIntegracion"
        sqlcomand.CommandType = CommandType.StoredProcedure

        dataAd.SelectCommand = sqlcomand
        ' Fill opens the closed connection, runs the procedure and closes the connection again.
        ' There is no Try, so a failure reaches the SOAP caller as a fault, or reaches
        ' UpdateDocEntryIntegracion's Catch when called from there.
        dataAd.Fill(dataSt)

        ' The connection is already closed by Fill, so this Close has no effect. Dispose then
        ' releases it.
        sqlcomand.Connection.Close()
        sqlcomand.Connection.Dispose()

        ' The DataSet is returned even when the procedure produced no rows. Callers that index
        ' Rows(0) must handle that case.
        Return dataSt

    End Function

    ''' <summary>
    ''' Whatever the description says, this runs sp_NORVALOR_FACTURAS_PORENVIAR_ORACLE for one
    ''' register and a date range, and returns whatever rows the procedure produces.
    ''' </summary>
    <WebMethod(Description:=
    "Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasPorEnviarORACLE(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet

        Dim dsX, ds As New DataSet
        Dim Where_Acum, Order_Acum, Cadena As String

        Dim sqlConnec As New SqlConnection
        Dim sqlcomand As New SqlCommand
        Dim dataAd As New SqlDataAdapter
        Dim dataSt As New DataSet

        ' The query runs against the back-office SQL Server database.
        sqlConnec.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlcomand.Connection = sqlConnec
        sqlcomand.CommandText = "sp_NORVALOR_FACTURAS_PORENVIAR_ORACLE"
        sqlcomand.CommandType = CommandType.StoredProcedure
        ' Caja is passed as NVarChar unchanged. A Nothing value here leaves the parameter without
        ' a value rather than sending NULL.
        sqlcomand.Parameters.Add("@Caja", SqlDbType.NVarChar).Value = Caja
        ' SqlDbType.Date drops the time of day, so a FechaInicio carrying a time is sent as its
        ' date only.
        sqlcomand.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        ' FechaFin is sent as a date only, so the procedure decides whether the range includes
        ' that whole day.
        sqlcomand.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        dataAd.SelectCommand = sqlcomand
        ' Fill opens and closes the connection itself. There is no Try, so errors surface as SOAP
        ' faults.
        dataAd.Fill(dataSt)
        ' Close has no effect after Fill, and Dispose releases the connection.
        sqlcomand.Connection.Close()
        sqlcomand.Connection.Dispose()

        ' Returns the filled DataSet, possibly with an empty table.
        Return dataSt

    End Function

    ''' <summary>
    ''' Shared binder used by the three Oracle inserts. It maps Nothing and empty text to DBNull and
    ''' passes everything else through unchanged. Worked cases: "" and Nothing become NULL. "  " is
    ''' not trimmed and is bound as two spaces. 0D becomes "0" for the check and is bound as 0. A
    ''' DateTime always has non-empty text and is bound as a date.
    ''' </summary>
    Private Shared Sub AgregarParametroOracle(ByVal cmd As OracleCommand, ByVal nombre As String, ByVal valor As Object)

        ' OrElse short-circuits, so CStr runs only for non-Nothing values. CStr is used only for
        ' the empty test, never as the bound value.
        If valor Is Nothing OrElse CStr(valor) = "" Then
            ' DBNull.Value makes the column NULL. Whether the insert accepts that depends on the
            ' column's nullability.
            cmd.Parameters.AddWithValue(nombre, DBNull.Value)
        Else
            ' The original object is bound, so its OracleType is inferred from the runtime type:
            ' strings go as text and Decimals as numbers.
            cmd.Parameters.AddWithValue(nombre, valor)
        End If

    End Sub

#End Region

End Class
