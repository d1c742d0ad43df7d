' Exposes the Service1 web methods for dispatching and printing invoices, credit notes and item
' serials. Each method wraps one stored procedure on the back-office SQL Server database, reached
' through NORVALOR_BACKOFICE_ConnectionString. Read methods fill a new DataSet through a
' SqlDataAdapter, which opens and closes the connection itself, and any exception reaches the
' caller as a SOAP fault. Write methods open the connection, run ExecuteNonQuery and return a
' string: SUCCESSFULL, UNSUCCESSFULL or the exception text. Nothing is kept between calls, and
' each method creates and disposes its own connection and command.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.Data.Common
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Math
Imports System.Xml.XPath
Imports WSPOS.SAPbobsCOM
Imports WSPOS.Intellisoftware.Utilities
Imports Newtonsoft
Imports System.Net.Mail
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Despacho"

    ''' <summary>
    ''' Looks up dispatch data for one invoice by its number alone, with no till code. The result
    ''' holds whatever rows the procedure matches, and its tables keep the adapter's default names
    ''' Table, Table1 and so on.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago por caja")>
    Public Function GetByFacturaEntregaEstatus(ByVal NFactura As String) As DataSet

        Dim cnConexion As New SqlConnection
        Dim cmConsulta As New SqlCommand
        Dim ada As New SqlDataAdapter
        Dim ds As New DataSet

        cmConsulta.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NFactura

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion

        cmConsulta.CommandText = "sp_NORVALOR_FACTURA_BYCLIENTE_ESTATUSDespacho"
        cmConsulta.CommandType = CommandType.StoredProcedure
        ada.SelectCommand = cmConsulta
        ' Fill opens the closed connection and reads every result set the procedure returns into
        ' its own DataTable. It then closes the connection, so the Close call below finds it
        ' already closed.
        ada.Fill(ds)

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Loads one invoice, identified by number and till code, for dispatch. The procedure is
    ''' expected to return the header, the lines and the taxes as three result sets, in that order.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasFacturasByCodigoDespacho(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet
        Dim cnConexion As New SqlConnection()
        Dim cmConsulta As New SqlCommand()
        Dim cmConsulta2 As New SqlCommand()
        Dim adtable As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion
        cmConsulta.CommandText = "sp_NORVALOR_FACTURA_SelectRowDespacho"
        cmConsulta.CommandType = CommandType.StoredProcedure

        cmConsulta.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        cmConsulta.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        adtable.SelectCommand = cmConsulta
        adtable.Fill(ds)

        ' Names are assigned by position so the client can address the tables as HDR, LINE and
        ' IMPUESTO. If the procedure returns fewer than three result sets, the indexer throws and
        ' the exception reaches the caller uncaught.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "IMPUESTO"

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Sets the dispatched state of one invoice line, identified by invoice, till, item, warehouse,
    ''' line number and serial, from Despachado. More than zero affected rows gives SUCCESSFULL and
    ''' zero gives UNSUCCESSFULL. A procedure that suppresses row counts makes ExecuteNonQuery
    ''' return -1, which also lands in UNSUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Actualiza los estatus de entrega en la factura de los articulos despachados")>
    Public Function EntregaMercanciaPorLineaSerial(NumFactura As String, CodCaja As String, CodArticulo As String, Almacen As String, Despachado As Boolean, linea As Integer, Serial As String) As String
        Dim cn As New SqlConnection

        Try
            Dim cm As New SqlCommand
            Dim ada As New SqlDataAdapter
            Dim ds As New DataSet

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.Parameters.Clear()

            cm.CommandText = "sp_NORVALOR_UPDATE_FacturaLineEntregaSerial"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cm.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
            ' Despachado travels as a SQL bit, so True and False arrive as 1 and 0.
            cm.Parameters.Add("@Despachado", SqlDbType.Bit).Value = Despachado
            cm.Parameters.Add("@Linea", SqlDbType.Int).Value = linea
            cm.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial

            ' The connection must be open before ExecuteNonQuery, because a command, unlike the
            ' adapter, does not open it. The Return statements inside Try still run the Finally
            ' block, which disposes the connection.
            cm.Connection.Open()

            If cm.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Any failure, including a connection or procedure error, comes back as the plain
            ' exception message rather than a fault. Callers must therefore compare the result
            ' against SUCCESSFULL to detect an error.
            Return ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends an item, a serial and a location to NORVALOR_UpdateSerial. Unlike UpdateSeriales1, it
    ''' ignores the row count: any call that does not throw returns SUCCESSFULL, even when no row
    ''' matched.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateSeriales(CodArticulo As String, Serial As String, Ubicacion As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateSerial"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cm.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
            ' Almacen is not taken from the caller; this method always sends the same fixed value
            ' for it.
            cm.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = ""
            cm.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
            cm.Connection.Open()
            cm.ExecuteNonQuery()
            ' The connection is closed and disposed here and disposed again in Finally; a second
            ' Dispose on a SqlConnection has no further effect.
            cm.Connection.Close()
            cm.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Runs the serialized-delivery procedure for one invoice, scoped by invoice number, till and
    ''' till opening code (CodApertura). It reports SUCCESSFULL only when the procedure reports at
    ''' least one affected row, and otherwise UNSUCCESSFULL or the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza el estatus a entregado de una factura al momento de ser despachados todos sus items")>
    Public Function SetByFacturaEntregaSerializado(NumFactura As String, CodCaja As String, CodApertura As String) As String

        Dim cnConexion As New SqlConnection
        Dim cmConsulta As New SqlCommand

        Try

            cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            cmConsulta.Connection = cnConexion

            cmConsulta.CommandText = "sp_NORVALOR_UPDATE_FACTURA_BYCLIENTE_SERIALIZADO"
            cmConsulta.CommandType = CommandType.StoredProcedure

            cmConsulta.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmConsulta.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmConsulta.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            cmConsulta.Connection.Open()
            If cmConsulta.ExecuteNonQuery() > 0 Then

                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnConexion.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever NORVALOR_ARTICULO_SerialAlmacen yields for one item and serial pair, with
    ''' the adapter's default table names. Errors propagate to the caller uncaught.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetArticuloSerialAlmacen(ByVal CodArticulo As String, ByVal serial As String) As DataSet
        Dim cnConexion As New SqlConnection()
        Dim cmConsulta As New SqlCommand()
        Dim cmConsulta2 As New SqlCommand()
        Dim adtable As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion
        cmConsulta.CommandText = "NORVALOR_ARTICULO_SerialAlmacen"
        cmConsulta.CommandType = CommandType.StoredProcedure

        cmConsulta.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmConsulta.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = serial

        adtable.SelectCommand = cmConsulta
        adtable.Fill(ds)

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Works like UpdateSeriales but calls NORVALOR_UpdateSerial1, which takes no Almacen
    ''' parameter. It also checks the affected-row count and returns UNSUCCESSFULL when nothing
    ''' changed.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateSeriales1(CodArticulo As String, Serial As String, ubicacion As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateSerial1"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cm.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
            cm.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = ubicacion
            cm.Connection.Open()
            ' Each branch closes and disposes the connection before returning. Finally disposes it
            ' once more, which has no further effect on an already disposed connection.
            If cm.ExecuteNonQuery > 0 Then
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cm.Connection.Close()
                cm.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same lookup as GetArticuloSerialAlmacen, narrowed by warehouse and location. All four values
    ''' are passed to the procedure unchanged, and errors reach the caller uncaught.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetArticuloSerialAlmacenUbicacion(ByVal CodArticulo As String, ByVal serial As String, ByVal Almacen As String, ByVal Ubicacion As String) As DataSet
        Dim cnConexion As New SqlConnection()
        Dim cmConsulta As New SqlCommand()
        Dim cmConsulta2 As New SqlCommand()
        Dim adtable As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion
        cmConsulta.CommandText = "NORVALOR_ARTICULO_SerialAlmacenUbicacion"
        cmConsulta.CommandType = CommandType.StoredProcedure

        cmConsulta.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmConsulta.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = serial
        cmConsulta.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        cmConsulta.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
        adtable.SelectCommand = cmConsulta
        adtable.Fill(ds)

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Writes each row of the first table in DatosDespacho through an insert-or-update procedure,
    ''' using one open connection and one command for all rows. The table must have the columns
    ''' CodArticulo, Ubicacion, Serial, Descripcion, NroFactura, CodCaja, CodApertura, Devuelto and
    ''' NumNota. A missing column throws on the first live row, and the error text is returned. Only
    ''' Tables(0) is read; any other table in the DataSet is ignored.
    ''' </summary>
    <WebMethod(Description:="Guarda los seriales en la tabla NORVALOR_SAP_SERIALES")>
    Public Function CreateFacturaSerialesDespacho(ByVal DatosDespacho As DataSet) As String
        Dim cn As New SqlConnection

        Try
            Dim cm As New SqlCommand


            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn

            ' The connection is opened once, before the loop, so every row runs over it without
            ' reopening.
            cm.Connection.Open()
            cm.Parameters.Clear()

            ' Parameters are declared once without values and refilled for each row below, so each
            ' execution sends only the current row's data.
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cm.Parameters.Add("@Ubicacion", SqlDbType.NVarChar)
            cm.Parameters.Add("@Serial", SqlDbType.NVarChar)
            cm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            cm.Parameters.Add("@NroFactura", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cm.Parameters.Add("@Devuelto", SqlDbType.Bit)
            cm.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            cm.Parameters.Add("@Fecha", SqlDbType.DateTime)


            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "NORVALOR_POS_InsertOrUpdateFacturaSerial"

            ' Rows run in index order with no transaction. If row 3 of 5 fails, rows 0 to 2 stay
            ' written, rows 3 and 4 are not sent, and the exception text is returned. An empty
            ' table sends nothing and still returns SUCCESSFULL.
            For Row As Integer = 0 To DatosDespacho.Tables(0).Rows.Count - 1
                ' Deleted rows are skipped because reading the current values of a deleted DataRow
                ' throws. Added, modified and unchanged rows are all sent.
                If DatosDespacho.Tables(0).Rows(Row).RowState <> DataRowState.Deleted Then
                    cm.Parameters("@CodArticulo").Value = DatosDespacho.Tables(0).Rows(Row)("CodArticulo")
                    cm.Parameters("@Ubicacion").Value = DatosDespacho.Tables(0).Rows(Row)("Ubicacion")
                    cm.Parameters("@Serial").Value = DatosDespacho.Tables(0).Rows(Row)("Serial")
                    cm.Parameters("@Descripcion").Value = DatosDespacho.Tables(0).Rows(Row)("Descripcion")
                    cm.Parameters("@NroFactura").Value = DatosDespacho.Tables(0).Rows(Row)("NroFactura")
                    cm.Parameters("@CodCaja").Value = DatosDespacho.Tables(0).Rows(Row)("CodCaja")
                    cm.Parameters("@CodApertura").Value = DatosDespacho.Tables(0).Rows(Row)("CodApertura")
                    ' Column values are passed through as they are, so a DBNull in the row reaches
                    ' the procedure as SQL NULL.
                    cm.Parameters("@Devuelto").Value = DatosDespacho.Tables(0).Rows(Row)("Devuelto")
                    cm.Parameters("@NumNota").Value = DatosDespacho.Tables(0).Rows(Row)("NumNota")
                    ' Fecha is not read from the row. It is stamped with the web server's local
                    ' time as each row is sent, so rows from one call can carry slightly different
                    ' times.
                    cm.Parameters("@Fecha").Value = Date.Now

                    cm.ExecuteNonQuery()
                End If
            Next
            cm.Connection.Close()
            cm.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Unlike the other write methods, this returns the full exception text, stack trace
            ' included, not just the message.
            Return ex.ToString
        Finally
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Credit-note counterpart of EntregaMercanciaPorLineaSerial. It identifies the line by note
    ''' number, item, line number and serial only, with no till, warehouse or dispatched flag, and
    ''' returns the same three kinds of result string.
    ''' </summary>
    <WebMethod(Description:="Actualiza los estatus de entrega en la factura de los articulos despachados")>
    Public Function EntregaMercanciaPorLineaNcSerial(NumNota As String, CodArticulo As String, linea As Integer, Serial As String) As String
        Dim cn As New SqlConnection

        Try
            Dim cm As New SqlCommand
            Dim ada As New SqlDataAdapter
            Dim ds As New DataSet

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.Parameters.Clear()

            cm.CommandText = "sp_NORVALOR_UPDATE_NcreditoLineEntregaSerial"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cm.Parameters.Add("@Linea", SqlDbType.Int).Value = linea
            cm.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial

            cm.Connection.Open()
            If cm.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes no arguments and returns whatever NORVALOR_FACTURA_IMPRESION_Despacho yields, with
    ''' default table names. Exceptions reach the caller uncaught.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Id. del cliente")>
    Public Function GetFacturaImpresion() As DataSet
        Dim cnConexion As New SqlConnection
        Dim cmConsulta As New SqlCommand
        Dim ada As New SqlDataAdapter
        Dim ds As New DataSet

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion

        cmConsulta.CommandText = "NORVALOR_FACTURA_IMPRESION_Despacho"
        cmConsulta.CommandType = CommandType.StoredProcedure
        ada.SelectCommand = cmConsulta
        ada.Fill(ds)

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Print counterpart of GetTablasFacturasByCodigoDespacho. It calls a different procedure and
    ''' names only two result sets, HDR and LINE; a third set, if returned, keeps the default name
    ''' Table2.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasFacturasByCodigoImpresionDespacho(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet
        Dim cnConexion As New SqlConnection()
        Dim cmConsulta As New SqlCommand()
        Dim cmConsulta2 As New SqlCommand()
        Dim adtable As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion
        cmConsulta.CommandText = "sp_NORVALOR_FACTURA_SelectRow_Despacho"
        cmConsulta.CommandType = CommandType.StoredProcedure

        cmConsulta.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        cmConsulta.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        adtable.SelectCommand = cmConsulta
        adtable.Fill(ds)

        ' Fewer than two result sets make the indexer throw, and that exception reaches the
        ' caller.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Calls NORVALOR_UpdateFacturaImpreso_Despacho for one invoice and till. It returns
    ''' UNSUCCESSFULL when zero rows are reported and the exception message on failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateFacturaImpreso(NumFactura As String, CodCaja As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateFacturaImpreso_Despacho"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Connection.Open()
            If cm.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards invoice, till, opening code, location and document type to the reprint procedure.
    ''' TipoDoc is sent as free text, so any distinction between document types is made by the
    ''' procedure, not here.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateReimprimirDespacho(NumFactura As String, CodCaja As String, CodApertura As String, Ubicacion As String, TipoDoc As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateReimprimir_Despacho"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cm.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
            cm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
            cm.Connection.Open()
            If cm.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Credit-note counterpart of GetFacturaImpresion. It takes no parameters and keeps the default
    ''' table names.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Id. del cliente")>
    Public Function GetNCImpresion() As DataSet
        Dim cnConexion As New SqlConnection
        Dim cmConsulta As New SqlCommand
        Dim ada As New SqlDataAdapter
        Dim ds As New DataSet

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion

        cmConsulta.CommandText = "NORVALOR_NC_IMPRESION_Despacho"
        cmConsulta.CommandType = CommandType.StoredProcedure
        ada.SelectCommand = cmConsulta
        ada.Fill(ds)

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasNCByCodigoImpresionDespacho(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet
        Dim cnConexion As New SqlConnection()
        Dim cmConsulta As New SqlCommand()
        Dim cmConsulta2 As New SqlCommand()
        Dim adtable As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmConsulta.Connection = cnConexion
        cmConsulta.CommandText = "sp_NORVALOR_NC_SelectRow_Despacho"
        cmConsulta.CommandType = CommandType.StoredProcedure

        cmConsulta.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        cmConsulta.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        adtable.SelectCommand = cmConsulta
        adtable.Fill(ds)

        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmConsulta.Connection.Close()
        cmConsulta.Connection.Dispose()

        Return ds
    End Function

    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateNCImpreso(NumFactura As String, CodCaja As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateNCImpreso_Despacho"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Connection.Open()
            If cm.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateNCLINEImpreso(NumFactura As String, CodCaja As String, Ubicacion As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateNCLineImpreso_Despacho"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
            cm.Connection.Open()
            If cm.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateFacturaLineImpreso(NumFactura As String, CodCaja As String, Ubicacion As String) As String
        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateFacturaLineImpreso_Despacho"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
            cm.Connection.Open()
            If cm.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

#End Region

End Class
