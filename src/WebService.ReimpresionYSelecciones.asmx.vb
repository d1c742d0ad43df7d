' Exposes read-only ASMX web methods that run stored procedures on the back-office database and
' return their result sets as DataSets. The data covers invoice and document reprinting, held
' invoices, dispatch, payment collections, cash-count egress numbering and SAP reference data.
' Every method follows the same path: build a SqlConnection from
' Globales.NORVALOR_BACKOFICE_ConnectionString, bind the caller's strings as NVarChar
' stored-procedure parameters, let a SqlDataAdapter fill a new DataSet, then return it. No state
' is shared between calls, so the methods can be called in any order. Several methods rename the
' filled tables so clients can address them as HDR, LINE and IMPUESTO instead of by position.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Facturas"

    ''' <summary>
    ''' Returns one document's header, lines and taxes for reprinting, selected by document number,
    ''' register, opening and document type. The procedure must return at least three result sets in
    ''' the order header, lines, taxes, because the tables are renamed by position. With fewer,
    ''' Tables(2) throws and the client receives a SOAP fault instead of a DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasDocumentoByCodigoReimprimir(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal TipoDoc As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        ' A new DataSet is built on every call and nothing is cached, so each response reflects
        ' the database at the moment of the request.
        Dim DtsDocumento As New DataSet

        ' Nothing is opened explicitly because SqlDataAdapter.Fill opens a closed connection
        ' itself and closes it again before returning.
        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_Documento_SelectRowReimprimir"
        SqlCmd.CommandType = CommandType.StoredProcedure

        ' Parameters are typed NVarChar with no size, so ADO.NET sizes each one from the length of
        ' the value sent. A Nothing argument leaves the value null, which ADO.NET treats as not
        ' supplied. The procedure then uses its default for that parameter, or fails if it has
        ' none.
        SqlCmd.Parameters.Add("@NumDoc", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmd.Parameters.Add("@Apertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc

        SqlDa.SelectCommand = SqlCmd
        ' Fill without a table name produces tables named Table, Table1, Table2 and so on, one per
        ' result set, which is why the renames below are needed.
        SqlDa.Fill(DtsDocumento)

        ' Renaming by index ties these names to the procedure's result-set order; if the SELECTs
        ' in the procedure are reordered, the wrong rows end up under HDR without any error.
        DtsDocumento.Tables(0).TableName = "HDR"
        DtsDocumento.Tables(1).TableName = "LINE"
        DtsDocumento.Tables(2).TableName = "IMPUESTO"

        ' Fill has already closed the connection, so Close has no effect here; Dispose then
        ' releases the connection object.
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    ''' <summary>
    ''' Lists dispatch documents for reprinting at one register; only the register code is sent,
    ''' with no opening or document filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
    Public Function GetDespachoReimpresion(ByVal CodCaja As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "NORVALOR_Despacho_Reimpresion"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        SqlDa.SelectCommand = SqlCmd
        ' Naming the table in Fill makes the first result set HDR directly; any further result set
        ' from the procedure would be added as HDR1, HDR2 and so on.
        SqlDa.Fill(DtsDocumento, "HDR")
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    ''' <summary>
    ''' Lists held invoices for one register and opening. It shares its description text with
    ''' GetDespachoReimpresion but calls a different procedure and also sends the opening code.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
    Public Function GetFacturasenEsperaNuevo(ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "NORVALOR_FACTURAHDR_en_Espera_SelectAllNew"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento, "HDR")
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    ''' <summary>
    ''' Returns the tables for one invoice in the dispatch module, filtered by invoice number,
    ''' register, opening and customer code. The tables keep the adapter's default names Table,
    ''' Table1 and so on, so clients must read them by position.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de las tablas para el modulo de despacho")>
    Public Function GetFacturaDespachoSelectRow(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal CodCliente As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet


        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURA_DESPACHO_SelectRow"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)

        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    ''' <summary>
    ''' Takes the same four parameters and returns the same unnamed tables as
    ''' GetFacturaDespachoSelectRow, but runs the procedure with the 1 suffix. Each of the two
    ''' methods has to be kept in step with its own procedure's parameter list.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de las tablas para el modulo de despacho")>
    Public Function GetFacturaDespachoSelectRow1(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal CodCliente As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet


        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURA_DESPACHO_SelectRow1"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)

        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    ''' <summary>
    ''' Invoice-only counterpart of GetTablasDocumentoByCodigoReimprimir. It sends no document type
    ''' and runs the invoice procedure, returning the same HDR, LINE and IMPUESTO layout with the
    ''' same three-result-set precondition.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasFacturasByCodigoReimprimir(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet


        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURA_SelectRowReimprimir"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        ' The opening code is bound to @Apertura here, while other methods bind the same value to
        ' @CodApertura or @Codapertura. Each name has to match the parameter declared by the
        ' procedure being called.
        SqlCmd.Parameters.Add("@Apertura", SqlDbType.NVarChar).Value = CodApertura


        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)

        DtsDocumento.Tables(0).TableName = "HDR"
        DtsDocumento.Tables(1).TableName = "LINE"
        DtsDocumento.Tables(2).TableName = "IMPUESTO"


        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    ''' <summary>
    ''' Loads a held invoice by its number alone. The procedure must return five result sets in
    ''' order: header, lines and taxes, then the two sets renamed DatosArticulos and
    ''' DatosArticulosCombo. Fewer than five makes Tables(4) throw.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasFacturasByCodigoEspera(ByVal NDocumento As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet


        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURA_SelectRowEspera"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento


        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)

        DtsDocumento.Tables(0).TableName = "HDR"
        DtsDocumento.Tables(1).TableName = "LINE"
        DtsDocumento.Tables(2).TableName = "IMPUESTO"
        DtsDocumento.Tables(3).TableName = "DatosArticulos"
        DtsDocumento.Tables(4).TableName = "DatosArticulosCombo"

        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    ''' <summary>
    ''' Returns only the header result set for a held-invoice number as HDR. The method does not
    ''' interpret the rows; any answer lies in what HDR contains, for example zero rows when the
    ''' procedure returns nothing for that number.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetVerificaFacturaEnEspera(ByVal NDocumento As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet


        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURA_VericaPedidoEnEspera"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento


        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)

        ' Only the first table is renamed, but the procedure must still return at least one result
        ' set with columns. Otherwise the DataSet has no tables and Tables(0) throws.
        DtsDocumento.Tables(0).TableName = "HDR"


        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function


    ''' <summary>
    ''' Returns only the line rows of an invoice for one register, in default-named tables.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineSolo(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURALINE_Solo_SelectRow"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineEnEspera(ByVal NDocumento As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURALINE_SelectRow"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    ''' <summary>
    ''' Runs the same line procedure as GetFacturaLineEnEspera but also sends the register and
    ''' opening codes alongside the invoice number.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineEnEsperaNew(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURALINE_SelectRow"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineSeleccion(ByVal NDocumento As String, ByVal Caja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        SqlCmd.Parameters.Add("@Codapertura", SqlDbType.NVarChar).Value = CodApertura

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNCLineSeleccion(ByVal NDocumento As String, ByVal Caja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_NCLINE_Solo_SelectRowSeleccion"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        SqlCmd.Parameters.Add("@Codapertura", SqlDbType.NVarChar).Value = CodApertura

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetDocmentoReimpresionSeleccion(ByVal NDocumento As String, ByVal Caja As String, ByVal CodApertura As String, ByVal TipoDoc As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_DOCUMENTO_Solo_SelectRowSeleccionReimpresion"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumDoc", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        SqlCmd.Parameters.Add("@Codapertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineSeleccionReimpresionOrdenDespacho(ByVal NDocumento As String, ByVal Caja As String, ByVal CodApertura As String, ByVal TipoDoc As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccionReimpresionOrdenDespacho"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        SqlCmd.Parameters.Add("@Codapertura", SqlDbType.NVarChar).Value = CodApertura
        SqlCmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    ''' <summary>
    ''' Report variant of GetFacturaLineSeleccion that sends only the invoice number and register,
    ''' with no opening code.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetFacturaLineSeleccionReporte(ByVal NDocumento As String, ByVal Caja As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_Report"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function
#End Region

#Region "Cobros"

    ''' <summary>
    ''' Builds a collection's header and lines with two separate procedure calls that share one
    ''' connection and one adapter, returning tables HDR and LINE.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de la Tabla de Facturas")>
    Public Function GetCobrosByCodigo(ByVal NDocumento As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_COBROHDR_SelectRow"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento

        SqlDa.SelectCommand = SqlCmd
        ' This first Fill opens and closes the connection on its own and creates HDR before the
        ' adapter is pointed at the second command.
        SqlDa.Fill(DtsDocumento, "HDR")

        SqlCmd1.Connection = cn
        SqlCmd1.CommandText = "sp_NORVALOR_COBROLINE_SelectRow"
        SqlCmd1.CommandType = CommandType.StoredProcedure

        SqlCmd1.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento

        ' Swapping SelectCommand lets the same adapter add to the same DataSet, and filling into
        ' LINE keeps the two result sets apart. LINE is filled whether or not HDR got rows, so an
        ' empty HDR does not imply an empty LINE.
        SqlDa.SelectCommand = SqlCmd1
        SqlDa.Fill(DtsDocumento, "LINE")
        ' Closing through SqlCmd covers both calls because SqlCmd and SqlCmd1 hold the same
        ' connection object.
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return DtsDocumento


    End Function

    ''' <summary>
    ''' Returns collections for a register and invoice number in default-named tables.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de la Tabla de Facturas")>
    Public Function GetCobrosByFactCaja(ByVal CodCaja As String, ByVal NFactura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlCmd1 As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim DtsDocumento As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "NORVALOR_COBRO_SelectFactCaja"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SqlCmd.Parameters.Add("@NFactura", SqlDbType.NVarChar).Value = NFactura

        ' Fill opens the connection and closes it again before returning, so the connection is
        ' already closed when the DataSet is returned.
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(DtsDocumento)
        Return DtsDocumento


    End Function


    ''' <summary>
    ''' Runs a single procedure with the invoice number as its only input and returns its result
    ''' sets in default-named tables.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago por caja")>
    Public Function GetCodCajaByFactura(ByVal NFactura As String) As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim Dts As New DataSet
        ' The parameter is added before the command text and type are set; this order is harmless
        ' because the Parameters collection is only read when the command executes.
        SqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NFactura
        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_CODCAJA_BYCLIENTE"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Dts)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return Dts

    End Function

#End Region

#Region "Arqueos"

    ''' <summary>
    ''' Fetches the cash-egress correlative through a procedure that takes no parameters. This
    ''' method only reads what the procedure returns, so any reservation or increment of the number
    ''' has to happen inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve correlativo de egreso de caja")>
    Public Function GetEgresoCorrelativo() As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim Dts As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "NORVALOR_ARQUEOCAJA_EGRESOS_CORRELATIVO"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Dts)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return Dts

    End Function

#End Region

#Region "SAP"

    ''' <summary>
    ''' Parameterless read of the SAP series data into default-named tables. The three SAP methods
    ''' differ only in the procedure they call.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos de la Serie SAP ")>
    Public Function GetSerieSapAll() As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim Dts As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_SAP_SERIE_SelectAll"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Dts)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return Dts

    End Function

    ''' <summary>
    ''' The description text repeats the series wording, but this method runs the PLANDECUENTA
    ''' procedure and returns its result sets as Table, Table1 and so on.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos de la Serie SAP ")>
    Public Function GetPlandeCuentaSapAll() As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim Dts As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "sp_NORVALOR_SAP_PLANDECUENTA_SelectAll"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Dts)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return Dts

    End Function

    ''' <summary>
    ''' Runs the TARJETAS account procedure with no parameters; as with the other SAP reads, clients
    ''' address the returned tables by position.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos de las cuentas contables SAP de tarjetas de credito ")>
    Public Function GetPlandeCuentaSapAllTarjetas() As DataSet

        Dim cn As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim SqlDa As New SqlDataAdapter
        Dim Dts As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = cn
        SqlCmd.CommandText = "NORVALOR_SAP_PLANDECUENTA_TARJETAS"
        SqlCmd.CommandType = CommandType.StoredProcedure

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Dts)
        SqlCmd.Connection.Close()
        SqlCmd.Connection.Dispose()
        Return Dts

    End Function

#End Region


End Class
