' An ASMX web service that moves inventory and stock-audit data between a SQL Server back-office
' database, an Oracle database and its callers. Most web methods run one stored procedure against
' the shared back-office connection string. They either fill a DataSet with every result set or
' return a status string such as "SUCCESSFULL" or "UNSUCCESSFULL". The two Oracle methods work as
' a pair: one reads unprocessed adjustment rows for a center, and the other marks them processed
' through a PL/SQL call whose reply is read back from DBMS_OUTPUT. Private helpers log errors to a
' text file, step coded document numbers up or down, and cut or test the decimal places of
' amounts.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports System.Web
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Text
Imports WSPOS.Globales
Imports System.Security.Cryptography
Imports System.Data.OracleClient
Imports System.Data

<System.Web.Services.WebService(Namespace:="http://www.norvalor.com.ve/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
<System.Web.Script.Services.ScriptService()> _
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    Dim Intentos As Integer


    Public sErrMsg As String
    Public lErrCode As Integer
    Public lRetCode As Integer
    Private oCompany As SAPbobsCOM.Company

    Public RETVAL As Long
    Public RETVAL1 As Long
    Private conecta As Boolean

    Private oRecordSet As SAPbobsCOM.Recordset
    Private tRecordSet As SAPbobsCOM.Recordset
    Private oRecordSet1 As SAPbobsCOM.Recordset
    Private NC As SAPbobsCOM.Documents
    Private ORDEN As SAPbobsCOM.Documents

    Dim DatosIVA As New DataSet()

    ''' <summary>
    ''' Appends one line to a local log file and creates the folder and file on first use. The first
    ''' line carries no sequence number. Each later line is numbered by counting the lines already
    ''' in the file plus one, so a file with 3 lines gets a line starting "#4".
    ''' </summary>
    Function GuardarTxt(ByVal ErrorSap As String) As Boolean
        Dim MyFileStream As Stream
        Dim LogWriter As StreamWriter
        ' The Windows folder, or the same folder under the temporary one where there is no drive C:.
        Dim Carpeta As String = If(Path.DirectorySeparatorChar = "\"c, "C:\NORVALOR SISTEMAS\INTEGRADOR\", Path.Combine(Path.GetTempPath(), "NORVALOR SISTEMAS", "INTEGRADOR"))
        Dim Rutapos As String = Path.Combine(Carpeta, "LogInt.txt")
        ' CreateDirectory also creates any missing parent folders, so the full nested path exists
        ' before the file is opened.
        If Not System.IO.Directory.Exists(Carpeta) Then
            System.IO.Directory.CreateDirectory(Carpeta)
        End If

        'Si el archivo no existe va a crearlo
        If Not File.Exists(Rutapos) Then
            MyFileStream = File.OpenWrite(Rutapos)
            ' This first write uses ASCII, so any non-ASCII characters in the message are stored
            ' as '?' in the log.
            LogWriter = New StreamWriter(MyFileStream, System.Text.Encoding.ASCII)
            Dim reg As String
            reg = "log- " & ErrorSap & "  | Fecha y Hora:" & DateTime.Now.ToString & ""

            LogWriter.WriteLine(reg)
            LogWriter.Close()

        Else
            Dim totalLin As Integer
            ' The whole log is read just to count its lines, so this step costs more as the file
            ' grows.
            totalLin = IO.File.ReadAllLines(Rutapos).Length

            ' AppendText writes UTF-8, so the dash in this line is stored as a multi-byte
            ' sequence, unlike the ASCII first line.
            Using RevisionLog As IO.StreamWriter = IO.File.AppendText(Rutapos)
                RevisionLog.WriteLine("#" & totalLin + 1 & " — log: " & ErrorSap & " | Fecha y hora: " & DateTime.Now.ToString)
            End Using
        End If
    End Function

    ''' <summary>
    ''' Splits Number into a prefix and a trailing run of digits, adds or subtracts one, and pads
    ''' the result back to the original digit width. Any Tipo other than "SUMA" (in any case)
    ''' decrements. Example: "FAC0099" with "SUMA" gives prefix "FAC", digits "0099", then 99+1=100,
    ''' padded to "0100", so the result is "FAC0100".
    ''' </summary>
    Friend Function IncDecFunc(ByVal Number As String, ByVal Tipo As String) As String
        Dim Lenght As Integer = 0
        Dim Lenght2 As Integer = 0
        Dim Cont As Integer = 0
        Dim ParteNumber As Long = 0
        Dim Letra As String = ""
        Dim Numerico As String = ""
        Dim Caracter As String = ""
        Lenght2 = Len(Number)
        For Cont = 1 To Lenght2
            ' Walks the string from right to left: Cont=1 reads the last character.
            Caracter = Mid(Number, Lenght2 - Cont + 1, 1)


            If IsNumeric(Caracter) = True And Caracter <> "-" Then
                ' The reversed digits gathered here are only provisional: Numerico is rebuilt from
                ' the original string once a non-digit is found, or replaced by the whole input
                ' when none is.
                Numerico = Numerico & Mid(Number, Lenght2 - Cont + 1, 1)
            Else
                ' At the first non-digit from the right, everything up to and including it becomes
                ' the prefix. For "FAC0099" this happens at position 3, giving Letra="FAC" and
                ' Numerico=Mid(Number, 4, 4)="0099".
                Letra = Mid(Number, 1, Lenght2 - Cont + 1)
                Numerico = Mid(Number, Lenght2 - Cont + 1 + 1, Lenght2 - (Lenght2 - Cont + 1))
                ' Forcing the counter to its limit ends the loop after this pass, so only the
                ' rightmost digit run is treated as the number.
                Cont = Lenght2
            End If

        Next

        ' An all-digit input has no prefix and is treated as one number, so "0009" becomes "0010".
        If Letra = "" Then
            Numerico = Number
        End If

        Lenght = Len(Numerico)
        ' Val of an empty digit run is 0. For "ABC-", the prefix is "ABC-" and the digits are
        ' empty, so incrementing gives "ABC-1".
        ParteNumber = Val(Numerico)
        If UCase(Tipo) = "SUMA" Then
            ParteNumber = ParteNumber + 1
        Else
            ParteNumber = ParteNumber - 1
        End If
        ' Str puts a leading space before positive numbers, and Trim removes it.
        Numerico = Trim(Str(ParteNumber))
        ' Left-pads with zeros only up to the original width. A carry that adds a digit widens the
        ' field, so "99" becomes "100".
        While Len(Numerico) < Lenght
            Numerico = "0" & Trim(Numerico)
        End While
        IncDecFunc = Letra & Numerico
    End Function

    ''' <summary>
    ''' Decides from the textual fraction digits whether an amount should be rounded up. The value
    ''' is turned into text with the current culture and split on a comma. Fraction "00…" gives
    ''' False and "99…" gives True. Otherwise the result is True only when a third fraction digit
    ''' exists and is 5 or more. Example: 10,125 has first digits "12" and third digit "5", so it
    ''' returns True. 10,12 has no third digit, so it returns False.
    ''' </summary>
    Friend Function IsRedondearMonto(ByVal valor As Decimal) As Boolean

        Dim ValEntero As String
        Dim ValDecimal As String = "00"
        Dim ValCompleto As String
        Try
            Dim ValorMoneda As String = CType(valor, String)
            Dim Valor_separado As String = ""
            Dim vec() As String = ValorMoneda.Split(CChar(","))
            ' Without a comma in the text (for example under a culture that prints a dot),
            ' ValDecimal stays "00" and the method returns False.
            If vec.Count > 1 Then
                Valor_separado = vec(1)
                ValDecimal = vec(1)
            End If
            ValEntero = vec(0)
            ' A single fraction digit such as 10,5 yields "5". That is neither 0 nor 99, and there
            ' is no third digit, so the result is False.
            Dim maximocero As String = Mid(ValDecimal, 1, 2)
            If CType(maximocero, Decimal) = 0 Then
                Return False
            ElseIf CType(maximocero, Decimal) = 99 Then
                Return True
            Else
                Dim maxcinco As String = Mid(ValDecimal, 3, 1)
                If maxcinco.Length > 0 Then
                    If CType(maxcinco, Decimal) > 4 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Any conversion failure is treated as "do not round".
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Truncates, without rounding, to CantDecimal fraction digits by cutting the text of the
    ''' value. Example: 12,3456 with the default 2 becomes "12" &amp; "," &amp; "34", which parses
    ''' to 12,34. A whole number such as 12 becomes "12,00".
    ''' </summary>
    Friend Function Picardecimales(ByVal valor As Decimal, Optional ByVal CantDecimal As Integer = 2) As Decimal

        Dim ValEntero As String
        Dim ValDecimal As String = "00"
        Dim ValCompleto As String
        Dim vec() As String = Nothing
        Dim MoneyDec As String = ""
        Try
            Dim ValorMoneda As String = CType(valor, String)
            Dim Valor_separado As String = ""
            vec = ValorMoneda.Split(CChar(","))
            If vec.Count > 1 Then
                Valor_separado = vec(1)
                ValDecimal = vec(1)
            End If
            ValEntero = vec(0)
            MoneyDec = Mid(ValDecimal, 1, CantDecimal)
            ' Right-pads with zeros so the rebuilt text always has exactly CantDecimal fraction
            ' digits.
            Do While MoneyDec.Length < CantDecimal
                MoneyDec = MoneyDec & "0"
            Loop
            ValCompleto = ValEntero & "," & MoneyDec
            Dim sal As Decimal = CType(ValCompleto, Decimal)
            Return sal
        Catch ex As Exception
            ' If the comma-based path throws, the same cut is repeated using the current culture's
            ' decimal separator for both splitting and rebuilding.
            Dim SepDecimal As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
            vec = CType(valor, String).Split(CChar(SepDecimal))
            ValEntero = vec(0)
            MoneyDec = If(vec.Length > 1, Mid(vec(1), 1, CantDecimal), "")
            Do While MoneyDec.Length < CantDecimal
                MoneyDec = MoneyDec & "0"
            Loop
            ValCompleto = ValEntero & SepDecimal & MoneyDec
            Dim sal As Decimal = CType(ValCompleto, Decimal)
            Return sal
        End Try

    End Function

#Region "GET - Entrada de Mercancia SAP Auditoria"

    ''' <summary>
    ''' Runs a parameterless stored procedure and returns every result set as a table, in order.
    ''' Fill opens and closes the connection itself, and the Close/Dispose calls afterwards release
    ''' the connection object.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")> _
    Public Function GetEntregaSapAuditoria() As DataSet
        Dim sqlconn_KUI As SqlConnection = New SqlConnection()
        Dim sqlcmd_KUI As SqlCommand = New SqlCommand()
        Dim sqlada_KUI As SqlDataAdapter = New SqlDataAdapter()
        Dim ds_KUI As DataSet = New DataSet()
        sqlconn_KUI.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcmd_KUI.Connection = sqlconn_KUI
        sqlcmd_KUI.CommandText = "sp_NORVALOR_Transaccional_Entrega_AUDITORIA"
        sqlcmd_KUI.CommandType = CommandType.StoredProcedure
        sqlada_KUI.SelectCommand = sqlcmd_KUI
        sqlada_KUI.Fill(ds_KUI)
        sqlcmd_KUI.Connection.Close()
        sqlcmd_KUI.Connection.Dispose()
        Return ds_KUI
    End Function

    ''' <summary>
    ''' Same pattern as above, with the document number passed as an NVarChar filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve registros linea de entrada de mercancia enviada de sap")> _
    Public Function Get_EntregasSAPLineAuditoria(ByVal Documento As String) As DataSet
        Dim sqlconn_KUI As SqlConnection = New SqlConnection()
        Dim sqlcmd_KUI As SqlCommand = New SqlCommand()
        Dim sqlada_KUI As SqlDataAdapter = New SqlDataAdapter()
        Dim ds_KUI As DataSet = New DataSet()
        sqlconn_KUI.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcmd_KUI.Connection = sqlconn_KUI
        sqlcmd_KUI.CommandText = "sp_NORVALOR_ENTREGASAUDITORIA_SelectRow"
        sqlcmd_KUI.CommandType = CommandType.StoredProcedure
        sqlcmd_KUI.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        sqlada_KUI.SelectCommand = sqlcmd_KUI
        sqlada_KUI.Fill(ds_KUI)
        sqlcmd_KUI.Connection.Close()
        sqlcmd_KUI.Connection.Dispose()
        Return ds_KUI
    End Function

#End Region

    '   BUSCAR ARTICULO POR ALMACEN SELECCIONADO EN PANTALLA DE PEDIDO
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
    Public Function GetArticuloTodosBusquedaAlmacen(ByVal almacen As String, ByVal listadeprecio As String) As DataSet
        ' Searches articles by the requested warehouse and price list, and also passes the
        ' configured warehouse to the procedure.
        Dim sqlconn_ARTICULO As SqlConnection = New SqlConnection()
        Dim sqlcmd_ARTICULO As SqlCommand = New SqlCommand()
        Dim sqlada_ARTICULO As SqlDataAdapter = New SqlDataAdapter()
        Dim ds_ARTICULO As DataSet = New DataSet()

        Dim ds_Parametros As DataSet = New DataSet()
        Dim AlmacenParametrizado As String
        ' Requires the configuration DataSet to hold at least two tables with a row in the second.
        ' Otherwise the indexing throws and the exception reaches the caller.
        ds_Parametros = GetParametrizacionSelectAll()
        AlmacenParametrizado = CStr(ds_Parametros.Tables(1).Rows(0).Item("CodigoAlmacen"))

        sqlconn_ARTICULO.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcmd_ARTICULO.Connection = sqlconn_ARTICULO
        sqlcmd_ARTICULO.CommandText = "NORVALOR_ARTICULO_SelectAllBusquedaAlmacen"
        sqlcmd_ARTICULO.CommandType = CommandType.StoredProcedure
        sqlcmd_ARTICULO.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = almacen
        sqlcmd_ARTICULO.Parameters.Add("@AlmacenParametrizado", SqlDbType.NVarChar).Value = AlmacenParametrizado
        sqlcmd_ARTICULO.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = listadeprecio
        sqlada_ARTICULO.SelectCommand = sqlcmd_ARTICULO
        sqlada_ARTICULO.Fill(ds_ARTICULO)
        sqlcmd_ARTICULO.Connection.Close()
        sqlcmd_ARTICULO.Connection.Dispose()
        Return ds_ARTICULO
    End Function


    ''' <summary>
    ''' Returns the default-warehouse rows for one till code, using the same fill-and-release
    ''' pattern.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el almacen predeterminado")> _
    Public Function GetCaja_AlmacenPredeterminado(ByVal CodCaja As String) As DataSet
        Dim sqlconn_CAJA As SqlConnection = New SqlConnection()
        Dim sqlcmd_CAJA As SqlCommand = New SqlCommand()
        Dim sqlada_CAJA As SqlDataAdapter = New SqlDataAdapter()
        Dim ds_CAJA As DataSet = New DataSet()
        sqlconn_CAJA.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcmd_CAJA.Connection = sqlconn_CAJA
        sqlcmd_CAJA.CommandText = "NORVALOR_CAJA_ALMACEN_PREDETERMINADOSelect"
        sqlcmd_CAJA.CommandType = CommandType.StoredProcedure
        sqlcmd_CAJA.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        sqlada_CAJA.SelectCommand = sqlcmd_CAJA
        sqlada_CAJA.Fill(ds_CAJA)
        sqlcmd_CAJA.Connection.Close()
        sqlcmd_CAJA.Connection.Dispose()
        Return ds_CAJA
    End Function

#Region "POST - Entrada de Mercancia SAP Auditoria"

    ''' <summary>
    ''' Inserts each row of the first table of Datos through one stored procedure, reusing a single
    ''' command on one open connection. There is no transaction: if a row fails, earlier rows stay
    ''' inserted and the exception propagates once Finally has closed the connection. "SUCCESSFULL"
    ''' is returned only when every row ran or there were no rows at all.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las entradas de mercancias de SAP al POS")> _
    Public Function AuditoriaEntradaMercanciaSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String
        Dim SQLConn As SqlConnection = New SqlConnection()
        Dim SQLCmd As SqlCommand = New SqlCommand
        Dim SQLAdp As SqlDataAdapter = New SqlDataAdapter()
        Try
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                SQLConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                SQLCmd.Connection = SQLConn
                SQLCmd.Connection.Open()
                ' The loop index is a Decimal and is converted implicitly when used as a row
                ' index.
                For I As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    SQLCmd.Parameters.Add("@ObjType", SqlDbType.Int).Value = Datos.Tables(0).Rows(I).Item("ObjType")
                    SQLCmd.Parameters.Add("@DocNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(I).Item("DocNum")
                    ' DocDate passes through FormatoCadena before it is bound as a DateTime.
                    SQLCmd.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = FormatoCadena(Datos.Tables(0).Rows(I).Item("DocDate"))
                    SQLCmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("ItemCode")
                    SQLCmd.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Dscription")
                    SQLCmd.Parameters.Add("@Inqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("InQty")
                    SQLCmd.Parameters.Add("@Ouqty", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("OuQty")
                    SQLCmd.Parameters.Add("@Balance", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("Balance")
                    SQLCmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("WhsCode")
                    SQLCmd.Parameters.Add("@Bplid", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Bplid")
                    SQLCmd.Parameters.Add("@Bplname", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Bplname")
                    SQLCmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("ItmsGrpNam")
                    ' The row's DocTime column feeds the @Hora parameter.
                    SQLCmd.Parameters.Add("@Hora", SqlDbType.Int).Value = Datos.Tables(0).Rows(I).Item("DocTime")
                    SQLCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("CodCaja")
                    SQLCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("CodApertura")
                    SQLCmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("TipoDoc")
                    SQLCmd.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(I).Item("LineNum")
                    SQLCmd.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Comments")
                    SQLCmd.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("WhsCodeOrigen")
                    SQLCmd.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("WhsCodeDestino")
                    SQLCmd.CommandText = "NORVALOR_POS_AuditoriaEntradaMercanciaSAP"
                    SQLCmd.CommandType = CommandType.StoredProcedure
                    SQLCmd.ExecuteNonQuery()
                    ' Clearing after each execute lets the next row add a fresh set of named
                    ' parameters instead of appending duplicates to the collection.
                    SQLCmd.Parameters.Clear()
                Next
            End If
        End If
        Finally
        ' When Datos has no tables or rows, the command never received a connection, so this guard
        ' keeps Finally from dereferencing Nothing.
        If SQLCmd.Connection IsNot Nothing Then
            SQLCmd.Connection.Close()
            SQLCmd.Connection.Dispose()
        End If
        End Try
        Return "SUCCESSFULL"

    End Function

#End Region

    ''' <summary>
    ''' Serializes any object to indented JSON and writes it as the raw HTTP response, bypassing the
    ''' SOAP envelope.
    ''' </summary>
    Private Sub WriteDictAsResponse(ByVal dict_response As Object)
        Dim response As String = JsonConvert.SerializeObject(dict_response, Newtonsoft.Json.Formatting.Indented)
        WriteResponse(response)
    End Sub

    Private Sub WriteResponse(ByVal response As String)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(response)
        ' Response.End stops the request by raising ThreadAbortException, so code after a
        ' WriteResponse call in the caller does not run.
        HttpContext.Current.Response.End()
    End Sub

#Region "GET - AJUSTES INVENTARIO PROCESO POR LOTE"

    ''' <summary>
    ''' Returns the adjustment rows for one center that are still flagged IND_PROCESADO='N', in a
    ''' table named "TABLA". The center is passed as a bind variable, and Nothing is sent as an
    ''' empty string.
    ''' </summary>
    <WebMethod(Description:="Devuelve los ajustes de inventario de oracle")> _
    Public Function GetAjustesInventarioOracle(ByVal CentroD As String) As DataSet
        Dim Dst_ajustes As New DataSet()
        Dim Dtb_ajustes As New DataTable()
        Dim Dtb_datos As New DataTable()
        Dim errorConecta As String


        Dim Dst_Retorno As New DataSet

        Dim Consulta As String = "select * FROM ARINAJU_TXT WHERE CENTRO=:CentroD AND IND_PROCESADO='N'"

        Try
            Using Coneccion_oracle As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            Coneccion_oracle.Open()
            Dim Cmd_oracle As New OracleCommand(Consulta, Coneccion_oracle)
            Cmd_oracle.Parameters.Add("CentroD", OracleType.VarChar).Value = If(CentroD, "")
            Dim DtA_oracle As New OracleDataAdapter(Cmd_oracle)
            Dim dr As OracleDataReader = Cmd_oracle.ExecuteReader()


            ' DataTable.Load reads the reader through to its end and builds the table's columns
            ' from the query's result.
            Dtb_ajustes.Load(dr)
            dr.Close()
            Dtb_ajustes.TableName = "TABLA"
            Dst_ajustes.Tables.Add(Dtb_ajustes)

            Return Dst_ajustes
            End Using

        Catch ex As Exception
            ' On any error the DataSet is returned as it stands, usually with no tables, so
            ' callers cannot tell a failure from "no pending adjustments".
            Return Dst_ajustes
        End Try

    End Function

#End Region



#Region "POST - AJUSTE INVENTARIO PROCESAR LOTE"

    ''' <summary>
    ''' Writes one audit-stock movement of type "AJ" against the origin warehouse. Fixed values are
    ''' ObjType "1", Balance 0, today's date, and empty till, opening and item-group values. Any
    ''' exception returns "UNSUCCESSFULL" without detail, and the Using block disposes the
    ''' connection.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")> _
    Public Function InsertAuditoriaStockAjuste(ByVal CodArticulo As String, ByVal CodAlmOrigen As String, ByVal CodAlDestino As String, ByVal CantidadEntrada As Decimal, ByVal CantidadSalida As Decimal, ByVal NDocumento As String, ByVal NomArticulo As String, ByVal BplId As String, ByVal BplName As String) As String

        Try
            Using SQLConn As SqlConnection = New SqlConnection()
            Dim SQLCmd As SqlCommand = New SqlCommand

            SQLConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            SQLCmd.Connection = SQLConn
            SQLCmd.Connection.Open()

            SQLCmd.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@DocDate", SqlDbType.DateTime)
            SQLCmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Inqty", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@Balance", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@BplId", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@BplName", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Hora", SqlDbType.Int)
            SQLCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)

            SQLCmd.Parameters("@ObjType").Value = "1"
            SQLCmd.Parameters("@DocNum").Value = NDocumento
            SQLCmd.Parameters("@DocDate").Value = Date.Today
            SQLCmd.Parameters("@ItemCode").Value = CodArticulo
            SQLCmd.Parameters("@Dscription").Value = NomArticulo
            SQLCmd.Parameters("@Inqty").Value = CantidadEntrada
            SQLCmd.Parameters("@Ouqty").Value = CantidadSalida
            SQLCmd.Parameters("@Balance").Value = 0
            SQLCmd.Parameters("@WhsCode").Value = CodAlmOrigen
            SQLCmd.Parameters("@BplId").Value = BplId
            SQLCmd.Parameters("@BplName").Value = BplName
            SQLCmd.Parameters("@ItmsGrpNam").Value = ""
            ' Builds the time as the hour followed by a two-digit minute, bound to an Int
            ' parameter. For example, 9:05 gives "905" and 14:30 gives "1430".
            SQLCmd.Parameters("@Hora").Value = CStr(DateTime.Now.Hour) & IIf(DateTime.Now.Minute < 10, "0" & CStr(DateTime.Now.Minute), CStr(DateTime.Now.Minute))
            SQLCmd.Parameters("@CodCaja").Value = ""
            SQLCmd.Parameters("@CodApertura").Value = ""
            SQLCmd.Parameters("@TipoDoc").Value = "AJ"

            SQLCmd.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK_2"
            SQLCmd.CommandType = CommandType.StoredProcedure

            SQLCmd.ExecuteNonQuery()
            SQLCmd.Connection.Close()
            SQLCmd.Connection.Dispose()

            Return "SUCCESSFULL"
            End Using

        Catch ex As Exception
            Return "UNSUCCESSFULL"
        End Try

    End Function

#End Region

#Region "METODOS CREAR AJUSTE DE INVENTARIO, GET AJUSTES NORVALOR"

    ''' <summary>
    ''' Inserts one inventory-adjustment line through a stored procedure. Success depends on the
    ''' rows-affected count the procedure reports. If it reports 0, or -1 when counts are
    ''' suppressed, the caller gets "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Crea una linea de ajuste de inventario en NORVALOR")>
    Public Function CreateAjusteInventarioLine(ByVal NroDocumento As String, ByVal CodSucursal As String, ByVal Fecha As Date, ByVal CodArticulo As String, ByVal Serial As String, ByVal Cantidad As Decimal, ByVal Almacen As String, ByVal Tipo As String, ByVal Comentario As String) As String

        Dim SQLConn As SqlConnection = New SqlConnection()
        Dim sqlcmd_Inserta_Ajuste As SqlCommand = New SqlCommand
        Dim sqlcmd_Inserta_Ajuste2 As SqlCommand = New SqlCommand
        Dim sqlada_Encabezado As SqlDataAdapter = New SqlDataAdapter()
        Dim ds_Encabezado As DataSet = New DataSet()
        Dim Resp As Integer = 0

        SQLConn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        sqlcmd_Inserta_Ajuste.Connection = SQLConn
        sqlcmd_Inserta_Ajuste.CommandText = "NORVALOR_INSERTAR_AJUSTE_INVENTARIO"
        sqlcmd_Inserta_Ajuste.CommandType = CommandType.StoredProcedure
        ' The connection is opened before the Try, so a failure to connect propagates as an
        ' exception instead of being returned as text.
        sqlcmd_Inserta_Ajuste.Connection.Open()

        Try
#Region "ENCABEZADO"


            sqlcmd_Inserta_Ajuste.Parameters.Add("@NroDocumento", SqlDbType.NVarChar).Value = NroDocumento
            sqlcmd_Inserta_Ajuste.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
            ' SqlDbType.Date sends only the date part of Fecha; any time of day is dropped.
            sqlcmd_Inserta_Ajuste.Parameters.Add("@Fecha", SqlDbType.Date).Value = Fecha
            sqlcmd_Inserta_Ajuste.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            sqlcmd_Inserta_Ajuste.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
            sqlcmd_Inserta_Ajuste.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            sqlcmd_Inserta_Ajuste.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
            sqlcmd_Inserta_Ajuste.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Tipo
            sqlcmd_Inserta_Ajuste.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Comentario

#End Region

            Resp = sqlcmd_Inserta_Ajuste.ExecuteNonQuery()
            If Resp > 0 Then
                sqlcmd_Inserta_Ajuste.Connection.Close()
                sqlcmd_Inserta_Ajuste.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                sqlcmd_Inserta_Ajuste.Connection.Close()
                sqlcmd_Inserta_Ajuste.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            sqlcmd_Inserta_Ajuste.Connection.Close()
            sqlcmd_Inserta_Ajuste.Connection.Dispose()
            ' Errors are returned as the exception message, so callers must treat any reply other
            ' than the two status words as a failure.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns adjustments filtered by document, article and an inclusive date range. The dates are
    ''' sent as SqlDbType.Date, so their time parts do not narrow the range.
    ''' </summary>
    <WebMethod(Description:="Retorna los ajustes de inventario en NORVALOR")>
    Public Function GetAjustesInventario(ByVal NroDocumento As String, ByVal CodArticulo As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date) As DataSet

        Dim Conexion_Linea As SqlConnection = New SqlConnection()
        Dim Comando_Linea As SqlCommand = New SqlCommand()
        Dim Comando_Linea2 As SqlCommand = New SqlCommand()
        Dim Adaptador_Linea As SqlDataAdapter = New SqlDataAdapter()
        Dim Dataset_Linea As DataSet = New DataSet()

        Conexion_Linea.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando_Linea.Connection = Conexion_Linea
        Comando_Linea.CommandText = "NORVALOR_GET_AJUSTES_INVENTARIO"
        Comando_Linea.CommandType = CommandType.StoredProcedure

        Comando_Linea.Parameters.Add("@NroDocumento", SqlDbType.NVarChar).Value = NroDocumento
        Comando_Linea.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Comando_Linea.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        Comando_Linea.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta

        Adaptador_Linea.SelectCommand = Comando_Linea
        Adaptador_Linea.Fill(Dataset_Linea)
        Comando_Linea.Connection.Close()
        Comando_Linea.Connection.Dispose()

        Return Dataset_Linea

    End Function

#End Region

    '   Actualizacion de ajustes ejecutados en nafac
    <WebMethod(Description:="Retorna los ajustes de inventario realizados en NAF")> _
    Public Function UpdateAjustesInventarioOracle(ByVal Compania As String, ByVal CentroD As String) As String

        Dim Dst_Retorno As New DataSet
        Dim Dtb_Retorno As New DataTable
        Dim TextoResp As String = ""
        ' This anonymous PL/SQL block calls the package function with the company and center and
        ' puts its result into the session's DBMS_OUTPUT buffer. A second command then reads that
        ' buffer.
        Dim Consulta As String = "declare
                                    result VARCHAR(32767);
                                begin
                                    dbms_output.enable;
                                    result := pv_pkg_ajuste_norvalor.f_act_ind_procesado(:Compania, :CentroD);
                                    DBMS_OUTPUT.put_line (result);
                                end;"

        Try
            Using Coneccion_oracle As New OracleConnection(KLKPOS_ConnectionString_ORACLE)
            Coneccion_oracle.Open()
            Dim Cmd_oracle As New OracleCommand(Consulta, Coneccion_oracle)
            Cmd_oracle.Parameters.Add("Compania", OracleType.VarChar).Value = If(Compania, "")
            Cmd_oracle.Parameters.Add("CentroD", OracleType.VarChar).Value = If(CentroD, "")
            Dim DtA_oracle As New OracleDataAdapter(Cmd_oracle)
            ' Executing the block is all that matters here; the reader returns no rows and is only
            ' closed later.
            Dim dr As OracleDataReader = Cmd_oracle.ExecuteReader()

            'Obtengo msg resuesta 
            Dim res As New OracleCommand

            res.Connection = Coneccion_oracle
            With res
                .CommandType = CommandType.Text
                .CommandText = "begin dbms_output.get_line(:line, :status); end;"
                ' The output line is given 32000 characters of room, enough for the package
                ' result, which is declared as VARCHAR(32767) in the block.
                .Parameters.Add(New OracleParameter("line", OracleType.NVarChar)).Size = 32000
                .Parameters("line").Direction = ParameterDirection.Output
                .Parameters.Add(New OracleParameter("status", OracleType.Int32))
                .Parameters("status").Direction = ParameterDirection.Output
            End With

            res.ExecuteNonQuery()

            If res.Parameters("line").Value IsNot DBNull.Value Then
                TextoResp = res.Parameters("line").Value.ToString
                ' A package reply of "0" means success. Any other text is wrapped in an error
                ' message that repeats the company and center, and a null line means the package
                ' wrote nothing.
                If TextoResp = "0" Then
                    TextoResp = "SUCCESSFULL"
                Else
                    TextoResp = String.Format("Ha ocurrido un error actualizando el ajuste ({0})('{1}','{2}')", TextoResp, Compania, CentroD)
                End If

            Else
                TextoResp = "No se ha obtenido respuesta del paquete"
            End If

            ' The commit runs after the reply is read, whether the reply reported success or an
            ' error.
            COMMITORACLE()

            dr.Close()
            Coneccion_oracle.Close()

            Return TextoResp
            End Using

        Catch ex As Exception
            ' The error flag is set and the exception text is returned instead of a status word.
            errores = 1
            Return ex.Message
        End Try

    End Function

End Class
