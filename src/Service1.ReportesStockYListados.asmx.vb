' Exposes stock-audit and reporting queries as ASMX web methods of the partial Service1 class, and
' each method wraps exactly one stored procedure. Every method follows the same path: it builds a
' SqlConnection on the shared back-office connection string, attaches a stored-procedure
' SqlCommand, adds typed parameters from its arguments, and lets a SqlDataAdapter fill a new
' DataSet that is returned to the SOAP caller. The methods share no state apart from that
' connection string, so they can be called in any order. Only GetListadoInsuficiencias reshapes
' its result, by renaming its two tables before returning.
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports WSPOS.Globales
Imports WSPOS.FuncionesGlobales
Imports System.Web
Imports System.Data
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json
Imports System.Math

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Auditoria"


    ''' <summary>
    ''' Passes one article code, a date range and a warehouse code to the stock-audit procedure. The
    ''' dates go as SqlDbType.DateTime, so their time of day reaches the server unchanged. Each
    ''' result set the procedure produces becomes one DataTable, named Table, Table1 and so on.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas y el movimiento del producto ")> _
    Public Function GetAuditoriaStockNew(ByVal CodArticulo As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date, _
                                ByVal CodigoAlmacen As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Cmm2 As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        ' No explicit Open is needed. Fill finds the connection closed, opens it itself, and
        ' closes it again once all result sets are read.
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_AUDITORIA_STOCK_NEW"
        Cmm.CommandType = CommandType.StoredProcedure
        ' Each parameter gets an explicit SqlDbType. For NVarChar with no size given, SqlClient
        ' infers the size from the length of each string value.
        Cmm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaDesde
        Cmm.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaHasta
        Cmm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        ' The connection is reached through the command rather than the Cnn variable, but both
        ' refer to the same object. Dispose releases it back to the connection pool.
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        ' The caller receives the DataSet serialized as XML with its schema, so the table and
        ' column names produced by the procedure become part of the web contract.
        Return Dta

    End Function


    ''' <summary>
    ''' Filters the document-based stock audit by document number, object type, a document type and
    ''' a cancellation document type. All four are sent as NVarChar text exactly as received,
    ''' together with a DateTime range.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas y el movimiento del producto ")> _
    Public Function GetAuditoriaPorDocumentosStock(ByVal DocNum As String, ByVal ObjType As String, ByVal TipoDoc As String, _
                                          ByVal TipoDocCancel As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Cmm2 As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_AUDITORIA_DOCUMENTOS_STOCK"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum
        Cmm.Parameters.Add("@ObjType", SqlDbType.NVarChar).Value = ObjType
        Cmm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
        Cmm.Parameters.Add("@TipoDocCancel", SqlDbType.NVarChar).Value = TipoDocCancel
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaDesde
        Cmm.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaHasta
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta

    End Function

    ''' <summary>
    ''' Takes no arguments and adds no parameters to the command, so the returned DataSet depends
    ''' only on the current database contents.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas y el movimiento del producto ")> _
    Public Function GetTipoDocumentoAuditoriaStockAll() As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Cmm2 As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "NORVALOR_TIPO_DOCUMENTO_AUDITORIA_SelectAll"
        Cmm.CommandType = CommandType.StoredProcedure
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta

    End Function

    ''' <summary>
    ''' Returns the stock listing for one inventory type and one warehouse code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoExistencia(ByVal TipoInv As String, ByVal CodigoAlmacen As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_SAP_ARTICULO_LISTADO_EXISTENCIA"
        Cmm.CommandType = CommandType.StoredProcedure
        ' The argument names differ from the procedure's parameter names: TipoInv goes as @Tipo
        ' and CodigoAlmacen as @CodAlmacen. A rename on either side must keep this mapping.
        Cmm.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = TipoInv
        Cmm.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta

    End Function

    ''' <summary>
    ''' Filters the stock-update audit by a DateTime range and one article code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla AUDITORIA ACTUALIZA EXISTENCIA")> _
    Public Function GetAuditoriaActualizaExistenciaAll(ByVal FechaInicio As Date, ByVal FechaFinal As Date, _
                                                       ByVal CodArticulo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA_all"
        Cmm.CommandType = CommandType.StoredProcedure
        ' The parameters are added after the adapter already holds the command. This order works
        ' because SelectCommand keeps a reference to the same SqlCommand, so any parameter added
        ' before Fill is still sent.
        Adp.SelectCommand = Cmm
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        Cmm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta

    End Function

    ''' <summary>
    ''' Calls the same audit family as the previous method but sends no article or user filter, only
    ''' the DateTime range.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla AUDITORIA ACTUALIZA EXISTENCIA")> _
    Public Function GetAuditoriaActualizaExistenciaUsuarioAll1(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA_all1"
        Cmm.CommandType = CommandType.StoredProcedure
        Adp.SelectCommand = Cmm
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla AUDITORIA ACTUALIZA EXISTENCIA")> _
    Public Function GetAuditoriaActualizaExistenciaUsuarioAll(ByVal FechaInicio As Date, ByVal FechaFinal As Date, _
                                                       ByVal Usuario As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA_USUARIO_all"
        Cmm.CommandType = CommandType.StoredProcedure
        Adp.SelectCommand = Cmm
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        Cmm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

#End Region

#Region "REPORTES"

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoFacturasGrupoTodas_New(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, _
                                               ByVal Moneda As String, ByVal Articulo As String, _
                                               ByVal Grupo As String, ByVal Categoria As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_FACTURAHDR_SelectGrupoTodas_New"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Cmm.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Cmm.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
        Cmm.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Grupo
        Cmm.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta

    End Function

    ''' <summary>
    ''' Takes the same seven filters as GetListadoFacturasGrupoTodas_New, in the same order, but
    ''' calls the per-article invoice procedure. A client can therefore switch between the two
    ''' reports without changing its arguments.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las facturas por articulo")> _
    Public Function GetListadoFacturasArticulosTodas_New(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, _
                                                     ByVal Moneda As String, ByVal Articulo As String, _
                                                     ByVal Grupo As String, ByVal Categoria As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_FACTURAHDR_SelectArticuloTodas_New"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Cmm.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Cmm.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
        Cmm.Parameters.Add("GrpArticulo", SqlDbType.NVarChar).Value = Grupo
        Cmm.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta

    End Function

    ''' <summary>
    ''' Expects the procedure to return at least two result sets. If fewer come back, the Tables(1)
    ''' access raises an IndexOutOfRangeException after the connection has already been closed.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las insuficiencias del inventario entre dos fechas")> _
    Public Function GetListadoInsuficiencias(ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "NORVALOR_INSUFICIENCIAS_INVENTARIO"
        Cmm.CommandType = CommandType.StoredProcedure

        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()

        ' Fill names the result sets Table and Table1, so the first table must be renamed before
        ' the second. Renaming Table1 to Table while the first table still held that name would
        ' raise a DuplicateNameException. Example: Table and Table1 become Encabezado and Table.
        Dta.Tables(0).TableName = "Encabezado"
        Dta.Tables(1).TableName = "Table"

        ' Returned only after the renaming, so both tables reach the client under fixed names.
        Return Dta

    End Function

    ''' <summary>
    ''' Article-level variant of the shortage report that adds the article code as NVarChar. Unlike
    ''' GetListadoInsuficiencias, no table is renamed, so callers see the default names Fill
    ''' assigns.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las insuficiencias del inventario entre dos fechas")> _
    Public Function GetListadoInsuficiencias_articulo(ByVal FechaInicio As Date, ByVal FechaFin As Date, _
                                                      ByVal CodArticulo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "NORVALOR_INSUFICIENCIAS_INVENTARIO_ARTICULO"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Cmm.Parameters.Add("@CodArticulo ", SqlDbType.NVarChar).Value = CodArticulo
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()

        Return Dta

    End Function

    ''' <summary>
    ''' Covers every register at once, so unlike GetListadoMovimientosCaja it sends no register
    ''' code, only the DateTime range and the currency.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos para el reporte listado movimiento de todas las cajas")> _
    Public Function GetListadoMovimientosCajaTodas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Moneda As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_COBROHDR_SelectAllListadoTodas"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        Cmm.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura para el reporte de listado de movientos de caja")> _
    Public Function GetListadoMovimientosCaja(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, _
                                              ByVal Moneda As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_COBROHDR_SelectAllListado"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        Cmm.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    ''' <summary>
    ''' Both dates are sent as SqlDbType.Date, so any time of day is dropped. For example, a
    ''' FechaHasta carrying 18:45 reaches the server as that day with no time part, which differs
    ''' from the DateTime parameters used by the audit methods.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet la sucursal de la tienda")> _
    Public Function GetReporteRecepcionMercancia(ByVal CodSucursal As String, ByVal NDocumento As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date, ByVal TipoDoc As String, ByVal CodArticulo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "REPORTE_RecepcionDeMercancia"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
        Cmm.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        Cmm.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        Cmm.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta
        Cmm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
        Cmm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    ''' <summary>
    ''' No date parameter is sent; only the currency and the group, both as NVarChar text, narrow
    ''' the query.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet la sucursal de la tienda")> _
    Public Function GetInventarioFinancieroActual(ByVal Moneda As String, ByVal Grupo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "REPORTE_InventarioFinancieroActual"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Cmm.Parameters.Add("@Grupo", SqlDbType.NVarChar).Value = Grupo
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    <WebMethod(Description:="Devuelve DataSet con la consulta del reporte de Formas de pago")> _
Public Function GetReporteInventarioGeneral(ByVal FechaI As Date, ByVal FechaF As Date, ByVal Grupo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "REPORTE_InventarioGeneral"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@FechaI", SqlDbType.Date).Value = FechaI
        Cmm.Parameters.Add("@FechaF", SqlDbType.Date).Value = FechaF
        Cmm.Parameters.Add("@Grupo", SqlDbType.NVarChar).Value = Grupo
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    ''' <summary>
    ''' The only filter is a subgroup identifier, sent as NVarChar, so a numeric identifier must
    ''' arrive already formatted as text.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet la sucursal de la tienda")> _
    Public Function GetReporteMercanciaConStockNegativo(ByVal IdSubgrupo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "REPORTE_ArticulosConExistenciaNegativa"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = IdSubgrupo
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    ''' <summary>
    ''' Orden is forwarded as free text and Top as an Int. Both reach the procedure exactly as the
    ''' caller sent them, with no range or value check in this method, for example on a zero or
    ''' negative Top.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet la sucursal de la tienda")> _
    Public Function GetReporteMasOMenosVendidos(ByVal Orden As String, ByVal Top As Integer, ByVal FechaDesde As Date, ByVal FechaHasta As Date) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "Reporte_Mas_O_Menos_Vendidos"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@Orden", SqlDbType.NVarChar).Value = Orden
        Cmm.Parameters.Add("@Top", SqlDbType.Int).Value = Top
        ' Like the other report methods, the range goes as SqlDbType.Date, so the selection is by
        ' whole days.
        Cmm.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        Cmm.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    ''' <summary>
    ''' Shares its six arguments and their types with GetReporteRecepcionMercancia, including the
    ''' date-only range, but calls the transfer report procedure instead.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet la sucursal de la tienda")> _
    Public Function GetReporteTrasladosMercancia(ByVal CodSucursal As String, ByVal NDocumento As String, ByVal FechaDesde As Date, ByVal FechaHasta As Date, ByVal TipoDoc As String, ByVal CodArticulo As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "REPORTE_TrasladosDeMercancia"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
        Cmm.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        Cmm.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        Cmm.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta
        Cmm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
        Cmm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

    ''' <summary>
    ''' Returns the register-closing listing for all registers over a DateTime range in one
    ''' currency. Like the other report methods, it returns the DataSet exactly as Fill built it.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos para el reporte de cierre de caja")> _
    Public Function GetListadoCierresTodas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Moneda As String) As DataSet
        Dim Cnn As New SqlConnection
        Dim Cmm As New SqlCommand
        Dim Adp As New SqlDataAdapter
        Dim Dta As New DataSet
        Cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmm.Connection = Cnn
        Cmm.CommandText = "sp_NORVALOR_APERTURACAJA_SelectAllListadoTodas"
        Cmm.CommandType = CommandType.StoredProcedure
        Cmm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Cmm.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Cmm.Parameters.Add("@Moneda ", SqlDbType.NVarChar).Value = Moneda
        Adp.SelectCommand = Cmm
        Adp.Fill(Dta)
        Cmm.Connection.Close()
        Cmm.Connection.Dispose()
        Return Dta
    End Function

#End Region

End Class
