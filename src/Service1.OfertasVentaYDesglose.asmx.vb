Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data.OracleClient


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Ofertas de Venta DESGLOSE"

    ''' <summary>
    ''' Reads every quotation header with DocType 'I' from OQUT, and then its lines from QUT1, using
    ''' the connection string in Globales.KLKPOS_ConnectionStringSAP. The two queries run one after
    ''' the other on the same connection object. It returns a two-element array: index 0 holds the
    ''' header DataSet and index 1 the line DataSet, each serialized with Json.NET. A negative
    ''' IntervaloFecha limits both reads to documents dated from that many days before today through
    ''' today; zero or a positive value returns documents of any date.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las ofertas de venta de sap")>
    Public Function GetOfertasVentaSap(ByVal IntervaloFecha As Integer) As String()

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        Dim cmdline As New SqlCommand()
        Dim daline As New SqlDataAdapter
        Dim dsline As New DataSet()

        ' Dim listStringResult(1) declares upper bound 1, so the array has exactly two slots, one
        ' for each serialized DataSet filled at the end.
        Dim listStringResult(1) As String

        'Datos
        Cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = Cn
        ' A timeout of 0 lets the command wait without limit, so a large unfiltered read is not
        ' cut off by the default 30 seconds.
        cmd.CommandTimeout = 0

        ' The connection is opened explicitly, so DataAdapter.Fill uses it as is and leaves it
        ' open; that is why the Finally block below closes it.
        cmd.Connection.Open()

        'Parametros del store procedure
        cmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
        ' Both parameters are always added, even though the text only refers to them when the date
        ' clause is appended; SQL Server accepts parameters the batch does not use. Example:
        ' IntervaloFecha = -7 sets @Fecha1 to seven days before today and @Fecha to today, so the
        ' range covers eight calendar days including both ends.
        cmd.Parameters.Add("@Fecha1", SqlDbType.Date).Value = Date.Today.AddDays(IntervaloFecha)
        ' BETWEEN needs the lower bound first, and only a negative interval makes @Fecha1 earlier
        ' than @Fecha; that is why the clause is appended only when IntervaloFecha < 0.
        Dim where As String = "and (OQUT.DocDate between @Fecha1 and @Fecha)"

        'Especificación del SP a utilizar
        cmd.CommandText = $"BEGIN {vbCrLf}{vbCrLf}                                SELECT DocEntry,DocNum,ObjType,DocDate,DocDueDate,CardCode,{vbCrLf}" &
                          $"                                      CardName,ISNULL(NumAtCard,'') NumAtCard,ISNULL(VatSum,0) VatSum,ISNULL(DocTotal,0) DocTotal,{vbCrLf}" &
                          $"                                       BplName,DocStatus,CANCELED{vbCrLf}" &
                          $"{vbTab}                                   FROM OQUT where DocType = 'I' {IIf(IntervaloFecha < 0, where, "")} {vbCrLf}{vbCrLf}" &
                          $"                                End"

        ' The text is a plain T-SQL batch wrapped in BEGIN/END and runs as CommandType.Text. IIf
        ' picks either the date clause or an empty string, so with IntervaloFecha >= 0 the WHERE
        ' keeps only DocType = 'I'.
        cmd.CommandType = CommandType.Text

        'Ejecucion del comando
        da.SelectCommand = cmd
        ' If Fill throws, the Finally still closes and disposes the connection and the exception
        ' leaves the method, so no line query runs and no array is returned.
        Try
            da.Fill(ds)
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try

        'Datos lineas
        Cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        ' Cn was closed and disposed after the header query; its connection string is assigned
        ' again just above, and the line command reopens the same object.
        cmdline.Connection = Cn
        cmdline.CommandTimeout = 0

        cmdline.Connection.Open()

        'Parametros del store procedure
        cmdline.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
        ' The same bounds are computed again from Date.Today, so the header and line reads use one
        ' date window unless the two reads fall on different days.
        cmdline.Parameters.Add("@Fecha1", SqlDbType.Date).Value = Date.Today.AddDays(IntervaloFecha)
        ' The filter tests OQUT.DocDate rather than any line field, so lines are selected through
        ' the inner join by the date of their parent quotation.
        where = "and (OQUT.DocDate between @Fecha1 and @Fecha)"

        'Especificación del SP a utilizar
        cmdline.CommandText = $"BEGIN {vbCrLf}                                    Select QUT1.DocEntry,QUT1.LineNum,QUT1.ItemCode,QUT1.Dscription,{vbCrLf}" &
                              $"                                           QUT1.Quantity,QUT1.Price,QUT1.Currency,QUT1.LineTotal,QUT1.WhsCode,{vbCrLf}" &
                              $"                                           QUT1.CodeBars,QUT1.TaxCode,('') As NCaja, QUT1.Weight1,convert(bit,N'False') as Procesado,{vbCrLf}" &
                              $"{vbTab}{vbTab}                                   QUT1.unitMsr,QUT1.NumPerMsr,QUT1.ObjType,QUT1.LineStatus,QUT1.BaseType,QUT1.BaseEntry,QUT1.BaseLine{vbCrLf}" &
                              $"                                      from QUT1 inner join OQUT     {vbCrLf}" &
                              $"                                          on QUT1.docentry = OQUT.DocEntry where OQUT.DocType = 'I'  {IIf(IntervaloFecha < 0, where, "")} {vbCrLf}" &
                              $"                                End"

        ' The join on DocEntry plus DocType = 'I' mirrors the header filter, so with unchanged
        ' data each returned line belongs to a header from the first query. NCaja (empty string)
        ' and Procesado (bit false) are constant columns added by the query, not read from QUT1.
        cmdline.CommandType = CommandType.Text

        'Ejecucion del comando
        daline.SelectCommand = cmdline
        Try
            daline.Fill(dsline)
        Finally
            cmdline.Connection.Close()
            cmdline.Connection.Dispose()
        End Try

        ' Json.NET writes each DataSet as an object with one property per table, named after the
        ' table ("Table" by default here), holding an array of row objects.
        listStringResult(0) = JsonConvert.SerializeObject(ds)
        listStringResult(1) = JsonConvert.SerializeObject(dsline)

        Return listStringResult

    End Function

    ''' <summary>
    ''' Runs only the line query of GetOfertasVentaSap, with the same DocType and IntervaloFecha
    ''' date-window rules, and returns the line DataSet as a single JSON string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los Ofertas de Venta - line de sap")>
    Public Function GetOfertasVentaLineSap(ByVal IntervaloFecha As Integer) As String

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()
        Dim dsrows As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        ' No CommandTimeout is set here, so the default of 30 seconds applies, unlike in
        ' GetOfertasVentaSap.
        cmd.Connection = Cn

        'Parametros del store procedure
        cmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
        cmd.Parameters.Add("@Fecha1", SqlDbType.Date).Value = Date.Today.AddDays(IntervaloFecha)
        Dim JSONstring As String
        Dim where As String = "and (OQUT.DocDate between @Fecha1 and @Fecha)"

        'Especificación del SP a utilizar
        cmd.CommandText = $"Select QUT1.DocEntry,QUT1.LineNum,QUT1.ItemCode,QUT1.Dscription,{vbCrLf}" &
                          $"                                       QUT1.Quantity,QUT1.Price,QUT1.Currency,QUT1.LineTotal,QUT1.WhsCode,{vbCrLf}" &
                          $"                                       QUT1.CodeBars,QUT1.TaxCode,('') As NCaja, QUT1.Weight1,convert(bit,N'False') as Procesado,{vbCrLf}" &
                          $"{vbTab}{vbTab}                               QUT1.unitMsr,QUT1.NumPerMsr,QUT1.ObjType,QUT1.LineStatus,QUT1.BaseType,QUT1.BaseEntry,QUT1.BaseLine{vbCrLf}" &
                          $"                                      from QUT1 inner join OQUT     {vbCrLf}" &
                          $"                                on QUT1.docentry = OQUT.DocEntry where OQUT.DocType = 'I'   {IIf(IntervaloFecha < 0, where, "")}"

        cmd.CommandType = CommandType.Text

        'Ejecucion del comando
        da.SelectCommand = cmd
        ' The connection is not opened beforehand, so Fill opens it for the query and closes it
        ' again; the Close below then finds it already closed, and Dispose releases the object.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        JSONstring = JsonConvert.SerializeObject(ds)
        Return JSONstring

    End Function


    ''' <summary>
    ''' Writes quotation headers and their lines into the database named by
    ''' Globales.NORVALOR_BACKOFICE_ConnectionString, calling one insert stored procedure per header
    ''' and another per line. Datos must hold headers in Tables(0) and lines in Tables(1), with the
    ''' column names read below. The method returns "SUCCESSFULL" when it completes and lets any
    ''' database or conversion error escape to the caller.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las entradas de mercancias de SAP al POS")>
    Public Function SincronizarOfertaVentaSAPb1(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String
        'Inicializacion la conexión
        Dim CnProdAcceso As New SqlConnection
        Dim CmdlineosAcceso As New SqlCommand
        Dim DaProdAcceso As New SqlDataAdapter

        'Si tiene datos
        If Datos.Tables.Count > 0 Then
            ' An empty DataSet or an empty header table skips all work, leaves the command without
            ' a connection and still returns the success string.
            If Datos.Tables(0).Rows.Count > 0 Then
                'Conexion
                CnProdAcceso.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                CmdlineosAcceso.Connection = CnProdAcceso
                ' One connection stays open for every insert in the call. Each ExecuteNonQuery
                ' runs outside any transaction, so an error partway through leaves the rows
                ' already inserted in place.
                CmdlineosAcceso.Connection.Open()
                Try
                'recorro las tablas
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    ' Parameters are cleared for every header because the same SqlCommand object
                    ' serves both the header and the line procedures.
                    CmdlineosAcceso.Parameters.Clear()
                    CmdlineosAcceso.Parameters.Add("@DocEntry", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("DocEntry")
                    CmdlineosAcceso.Parameters.Add("@DocNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("DocNum")
                    CmdlineosAcceso.Parameters.Add("@ObjType", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("ObjType")
                    CmdlineosAcceso.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = Datos.Tables(0).Rows(i)("DocDate")
                    CmdlineosAcceso.Parameters.Add("@DocDueDate", SqlDbType.DateTime).Value = Datos.Tables(0).Rows(i)("DocDueDate")
                    CmdlineosAcceso.Parameters.Add("@CardCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CardCode")
                    CmdlineosAcceso.Parameters.Add("@CardName", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CardName")
                    CmdlineosAcceso.Parameters.Add("@NumAtCard", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("NumAtCard")
                    CmdlineosAcceso.Parameters.Add("@VatSum", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i)("VatSum"), ".", ",")
                    CmdlineosAcceso.Parameters.Add("@DocTotal", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i)("DocTotal"), ".", ",")
                    CmdlineosAcceso.Parameters.Add("@BplName", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("BplName")
                    CmdlineosAcceso.Parameters.Add("@DocStatus", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("DocStatus")
                    CmdlineosAcceso.Parameters.Add("@CANCELED", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CANCELED")
                    ' Each header column maps to a parameter of the same name, and a DBNull in the
                    ' row is sent to the procedure as a database NULL.
                    CmdlineosAcceso.CommandText = "NORVALOR_POS_InsertOfertaVentaSAPB1"
                    CmdlineosAcceso.CommandType = CommandType.StoredProcedure
                    CmdlineosAcceso.ExecuteNonQuery()

                    'chequemoslineas    
                    If Datos.Tables(1).Rows.Count > 0 Then
                        ' Tables(1) is read as soon as any header exists, so a DataSet with
                        ' headers but no second table raises an error right after the first header
                        ' has been inserted.
                        CmdlineosAcceso.Parameters.Clear()
                        ' DataTable.Select keeps the line rows whose DocEntry matches the current
                        ' header's DocEntry. Example: a header with DocEntry 15 builds the filter
                        ' DocEntry='15' and gets only that quotation's lines, or an empty array
                        ' when it has none, in which case the inner loop does nothing.
                        Dim Datoshijos As DataRow() = Datos.Tables(1).Select(String.Format("DocEntry='{0}'", Datos.Tables(0).Rows(i)("DocEntry")))
                        For Each ListRows As DataRow In Datoshijos
                            CmdlineosAcceso.Parameters.Clear()
                            CmdlineosAcceso.Parameters.Add("@DocEntry", SqlDbType.Int).Value = ListRows("DocEntry")
                            CmdlineosAcceso.Parameters.Add("@LineNum", SqlDbType.Int).Value = ListRows("LineNum")
                            CmdlineosAcceso.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ListRows("ItemCode")
                            CmdlineosAcceso.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = ListRows("Dscription")
                            CmdlineosAcceso.Parameters.Add("@Quantity", SqlDbType.Decimal).Value = ListRows("Quantity")
                            CmdlineosAcceso.Parameters.Add("@Price", SqlDbType.Decimal).Value = Replace(ListRows("Price"), ".", ",")
                            CmdlineosAcceso.Parameters.Add("@Currency", SqlDbType.NVarChar).Value = ListRows("Currency")
                            CmdlineosAcceso.Parameters.Add("@LineTotal", SqlDbType.Decimal).Value = Replace(ListRows("LineTotal"), ".", ",")
                            CmdlineosAcceso.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = ListRows("WhsCode")
                            CmdlineosAcceso.Parameters.Add("@CodeBars", SqlDbType.NVarChar).Value = ListRows("CodeBars")
                            CmdlineosAcceso.Parameters.Add("@TaxCode", SqlDbType.NVarChar).Value = ListRows("TaxCode")
                            CmdlineosAcceso.Parameters.Add("@Weight1", SqlDbType.Decimal).Value = ListRows("Weight1")
                            ' Procesado is set to False whatever the incoming row holds, so every
                            ' inserted line starts out unprocessed.
                            CmdlineosAcceso.Parameters.Add("@Procesado", SqlDbType.Bit).Value = False
                            CmdlineosAcceso.Parameters.Add("@unitMsr", SqlDbType.NVarChar).Value = ListRows("unitMsr")
                            CmdlineosAcceso.Parameters.Add("@NumPerMsr", SqlDbType.Decimal).Value = ListRows("NumPerMsr")
                            CmdlineosAcceso.Parameters.Add("@ObjType", SqlDbType.NVarChar).Value = ListRows("ObjType")
                            CmdlineosAcceso.Parameters.Add("@LineStatus", SqlDbType.NVarChar).Value = ListRows("LineStatus")
                            ' This call passes unitMsr, NumPerMsr, ObjType and LineStatus, which
                            ' SincronizarOfertaVentaLineSAPb1 does not send to the same procedure;
                            ' neither method sends the BaseType, BaseEntry, BaseLine or NCaja
                            ' columns of the line query.
                            CmdlineosAcceso.CommandText = "NORVALOR_POS_InsertOfertaVentalineSAPB1"
                            CmdlineosAcceso.CommandType = CommandType.StoredProcedure
                            CmdlineosAcceso.ExecuteNonQuery()
                        Next
                    End If
                Next
                Finally
                    ' Closing in Finally frees the connection even when an insert throws; the
                    ' exception still propagates to the caller.
                    CmdlineosAcceso.Connection.Close()
                End Try
            End If
        End If

        ' When Datos had no headers, the command never received a connection and Connection is
        ' Nothing, so this block is skipped; otherwise Close repeats without effect and Dispose
        ' releases the object.
        If CmdlineosAcceso.Connection IsNot Nothing Then
            CmdlineosAcceso.Connection.Close()
            CmdlineosAcceso.Connection.Dispose()
        End If

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Inserts line rows only, reading them from Tables(0) of Datos rather than Tables(1), and
    ''' calls the line procedure once per row on one open connection. Empty input does nothing, and
    ''' the method returns "SUCCESSFULL" in both cases.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las entradas de mercancias de SAP al POS")>
    Public Function SincronizarOfertaVentaLineSAPb1(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String

        'Inicializacion la conexión
        Dim CnProdAcceso As New SqlConnection
        Dim CmdlineosAcceso As New SqlCommand
        Dim DaProdAcceso As New SqlDataAdapter

        'Si tiene datos
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                'Conexion
                CnProdAcceso.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                CmdlineosAcceso.Connection = CnProdAcceso
                CmdlineosAcceso.Connection.Open()
                Try
                'recorro las tablas
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    CmdlineosAcceso.Parameters.Clear()
                    CmdlineosAcceso.Parameters.Add("@DocEntry", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("DocEntry")
                    CmdlineosAcceso.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("LineNum")
                    CmdlineosAcceso.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("ItemCode")
                    CmdlineosAcceso.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Dscription")
                    CmdlineosAcceso.Parameters.Add("@Quantity", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("Quantity")
                    CmdlineosAcceso.Parameters.Add("@Price", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i)("Price"), ".", ",")
                    CmdlineosAcceso.Parameters.Add("@Currency", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Currency")
                    CmdlineosAcceso.Parameters.Add("@LineTotal", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i)("LineTotal"), ".", ",")
                    CmdlineosAcceso.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("WhsCode")
                    CmdlineosAcceso.Parameters.Add("@CodeBars", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CodeBars")
                    CmdlineosAcceso.Parameters.Add("@TaxCode", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("TaxCode")
                    CmdlineosAcceso.Parameters.Add("@Weight1", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i)("Weight1")
                    ' Procesado is sent as False for every row, as in SincronizarOfertaVentaSAPb1.
                    CmdlineosAcceso.Parameters.Add("@Procesado", SqlDbType.Bit).Value = False
                    CmdlineosAcceso.CommandText = "NORVALOR_POS_InsertOfertaVentalineSAPB1"
                    CmdlineosAcceso.CommandType = CommandType.StoredProcedure
                    CmdlineosAcceso.ExecuteNonQuery()
                Next
                Finally
                    ' As in the header method, the connection is closed even on error, the
                    ' exception propagates, and rows inserted before the failure remain.
                    CmdlineosAcceso.Connection.Close()
                End Try

            End If
        End If

        If CmdlineosAcceso.Connection IsNot Nothing Then
            CmdlineosAcceso.Connection.Close()
            CmdlineosAcceso.Connection.Dispose()
        End If

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Calls sp_NORVALOR_OFERTA_VENTA_To_DesgloseSelectAll on the back-office connection without
    ''' passing parameters and returns every table the procedure yields, unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Ofertas de Venta para desglose ")>
    Public Function GetOfertaVentaToDesgloseSelectAll() As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "sp_NORVALOR_OFERTA_VENTA_To_DesgloseSelectAll"

        cmd.CommandType = CommandType.StoredProcedure

        'Ejecucion del comando
        da.SelectCommand = cmd
        ' Fill opens and closes the connection on its own, so the Close and Dispose that follow
        ' only release the object.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function

    ''' <summary>
    ''' Calls sp_NORVALOR_DESGLOSE_Listado_SelectAll without parameters and returns its result sets
    ''' unchanged, using the same fill-then-dispose sequence as GetOfertaVentaToDesgloseSelectAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las Ofertas de Venta para desglose ")>
    Public Function GetDesgoseListadoSelectAll() As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "sp_NORVALOR_DESGLOSE_Listado_SelectAll"

        cmd.CommandType = CommandType.StoredProcedure

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function

    ''' <summary>
    ''' Passes the three strings as NVarChar parameters to NORVALOR_Desglose_SelectRow and returns
    ''' what it selects; because no size is set, each parameter's size is taken from its value's
    ''' length.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la tabla de Desglose")>
    Public Function GetDesgloseSelect(ByVal NumDesglose As String, ByVal NCaja As String, ByVal NContenedor As String) As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn
        cmd.CommandText = "NORVALOR_Desglose_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure

        'Parametros del store procedure
        cmd.Parameters.Add("@NumDesglose", SqlDbType.NVarChar).Value = NumDesglose
        cmd.Parameters.Add("@NCaja", SqlDbType.NVarChar).Value = NCaja
        cmd.Parameters.Add("@NContenedor", SqlDbType.NVarChar).Value = NContenedor

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function

    ''' <summary>
    ''' Returns every result set of NORVALOR_TIPOEMBALAJE_SelectAll, called without parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetTiposEmbalajeAll() As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "NORVALOR_TIPOEMBALAJE_SelectAll"

        cmd.CommandType = CommandType.StoredProcedure

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds

    End Function

    ''' <summary>
    ''' Follows the same pattern as GetTiposEmbalajeAll but calls
    ''' NORVALOR_TIPOEMBALAJE_SelectDisponible, so the procedure alone decides which rows count as
    ''' available.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetTiposEmbalajeDisponibles() As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "NORVALOR_TIPOEMBALAJE_SelectDisponible"

        cmd.CommandType = CommandType.StoredProcedure

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function

    ''' <summary>
    ''' Follows the same parameterless pattern, calling NORVALOR_TIPOEMBALAJE_LISTADO_SelectAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetTiposEmbalajeListadoAll() As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "NORVALOR_TIPOEMBALAJE_LISTADO_SelectAll"

        cmd.CommandType = CommandType.StoredProcedure

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function


    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetContenedoresDesgloseByOfertaVenta(ByVal NumDoc As String) As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "NORVALOR_DESGLOSE_LINE_Select_ContenedoresByNumOferta"
        cmd.CommandType = CommandType.StoredProcedure

        'Parametros del store procedure
        cmd.Parameters.Add("@NumDoc", SqlDbType.NVarChar).Value = NumDoc

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetCajasDesgloseByOfertaVenta(ByVal NumDoc As String) As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()

        'Datos
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        'Especificación del SP a utilizar
        cmd.CommandText = "NORVALOR_DESGLOSE_LINE_Select_CajasByNumOferta"
        cmd.CommandType = CommandType.StoredProcedure

        'Parametros del store procedure
        cmd.Parameters.Add("@NumDoc", SqlDbType.NVarChar).Value = NumDoc

        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function

    ''' <summary>
    ''' Reads one quotation through NORVALOR_SAP_OFERTA_VENTA_SelectRow on the back-office
    ''' connection, not the source connection used by GetOfertasVentaSap. DocEntry is sent as
    ''' NVarChar text, while the insert methods pass DocEntry as Int.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetOfertaVentaSapSelectRow(ByVal DocEntry As String) As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()


        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn

        cmd.CommandText = "NORVALOR_SAP_OFERTA_VENTA_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        'Parametros del store procedure
        cmd.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Calls NORVALOR_DESGLOSE_LINE_SelectRow with DocEntry as NVarChar and returns the filled
    ''' DataSet; as in the other readers, Fill opens and closes the connection and the lines after
    ''' it dispose the object.
    ''' </summary>
    <WebMethod(Description:="Devuelve los valores de la linea de desglose")>
    Public Function GetDesgloseLineSelectRow(ByVal DocEntry As String) As DataSet

        Dim Cn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet()
        Cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = Cn
        cmd.CommandText = "NORVALOR_DESGLOSE_LINE_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        'Parametros del store procedure
        cmd.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
        'Ejecucion del comando
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

#End Region

End Class
