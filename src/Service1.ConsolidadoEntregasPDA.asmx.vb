Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Xml.XPath
Imports System.Data
Imports System
Imports System.IO.Directory
Imports System.Security.Cryptography
Imports System.Data.SqlClient.SqlConnection
Imports System.Threading.Thread
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Web.Services.WebService
Imports System.Web.Services.WebMethodAttribute
Imports System.EnterpriseServices
Imports System.ServiceProcess
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data.Common


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Web methods that move consolidated delivery documents between callers and the backoffice SQL
    ''' Server database through stored procedures, plus a barcode lookup, a customer list read and
    ''' an invoice query. The two synchronize methods take a caller-built DataSet: one header row
    ''' from the first table, then one procedure call per row of the later tables, all on one
    ''' connection and one SqlTransaction so a document is stored whole or not at all. The read
    ''' methods fill a DataSet from a procedure and close the connection afterwards. An existence
    ''' check and a "sent" update let a caller skip documents already stored and flag them once
    ''' handed on. Every method except the customer list uses NORVALOR_BACKOFICE_ConnectionString;
    ''' the customer list uses KLKPOS_ConnectionStringSAP.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias de SAP B1 con el POS")> _
    Public Function SincronizarEntregaTransaccionalConsolidado(Datos As DataSet, ByVal Idsucursal As String, ByVal Sucursal As String) As String

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        Try
        ' Nothing is opened or written when the DataSet has no tables or its first table is empty,
        ' yet the method still falls through to return "SUCCESSFULL", so that reply alone does not
        ' prove anything was stored.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                MyCommand.Connection = MyConnection
                MyCommand.Connection.Open()
                ' The header, line and serial procedures all run in this one transaction; if any
                ' call throws, Commit is never reached, and closing the connection in Finally
                ' rolls the pending work back.
                Dim MyTransaction As SqlTransaction = MyConnection.BeginTransaction()
                MyCommand.Transaction = MyTransaction

                ' Only row 0 of the first table is read as the header; any further rows in that
                ' table are ignored. Each column named below must exist in that table, or the Item
                ' lookup throws before anything is executed.
                MyCommand.Parameters.Add("@NrodocumentoSap", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@Fecha", SqlDbType.Date)
                MyCommand.Parameters.Add("@TipoDocumento", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@Enviada", SqlDbType.Bit)
                MyCommand.Parameters.Add("@StatusDocumento", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date)
                MyCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date)
                MyCommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@IdSucursal", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

                MyCommand.Parameters("@NrodocumentoSap").Value = Datos.Tables(0).Rows(0).Item("NrodocumentoSap")
                MyCommand.Parameters("@Fecha").Value = Datos.Tables(0).Rows(0).Item("Fecha")
                MyCommand.Parameters("@TipoDocumento").Value = Datos.Tables(0).Rows(0).Item("TipoDocumento")
                ' The header is always stored as not yet sent, whatever the incoming row says; the
                ' string is converted to false when the Bit parameter is sent.
                MyCommand.Parameters("@Enviada").Value = ("FALSE")
                MyCommand.Parameters("@StatusDocumento").Value = Datos.Tables(0).Rows(0).Item("StatusDocumento")
                MyCommand.Parameters("@FechaCreacion").Value = Datos.Tables(0).Rows(0).Item("FechaCreacion")
                MyCommand.Parameters("@FechaModificacion").Value = Datos.Tables(0).Rows(0).Item("FechaModificacion")
                MyCommand.Parameters("@SucursalDestino").Value = Datos.Tables(0).Rows(0).Item("SucursalDestino")
                MyCommand.Parameters("@Usuario").Value = Datos.Tables(0).Rows(0).Item("Usuario")
                ' Branch id and name come from the call arguments, not from the DataSet, so every
                ' header, line and serial row is tagged with the caller's branch.
                MyCommand.Parameters("@IdSucursal").Value = Idsucursal
                MyCommand.Parameters("@sucursal").Value = Sucursal

                MyCommand.CommandType = CommandType.StoredProcedure
                MyCommand.CommandText = "NORVALOR_POS_InsertOrUpdateTransaccional_EnntregaHDR_CONS"
                MyCommand.ExecuteNonQuery()
                ' Clearing here is needed because the line procedure takes a different parameter
                ' set; leftover header parameters would be sent with the first line call.
                MyCommand.Parameters.Clear()

                MyCommand.CommandText = "NORVALOR_POS_InsertOrUpdateTransaccional_EntregaLine_CONS"
                ' Tables(1) and Tables(2) are read unconditionally, so the incoming DataSet must
                ' hold at least three tables in the order header, lines, serials, or the index
                ' throws and the transaction is rolled back.
                If Datos.Tables(1).Rows.Count > 0 Then
                    For w As Integer = 0 To Datos.Tables(1).Rows.Count - 1
                        ' Parameters are rebuilt for every row because Add on an existing name
                        ' would leave two parameters with the same name on the command.
                        MyCommand.Parameters.Clear()

                        MyCommand.Parameters.Add("@NrodocumentoSap", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("NrodocumentoSap")
                        MyCommand.Parameters.Add("@NumLineas", SqlDbType.Int).Value = Datos.Tables(1).Rows(w).Item("NumLineas")
                        MyCommand.Parameters.Add("@Fecha", SqlDbType.Date).Value = Datos.Tables(1).Rows(w).Item("Fecha")
                        MyCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("CodArticulo")
                        MyCommand.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("Cantidad")
                        MyCommand.Parameters.Add("@Cantidad_Procesada", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("Cantidad_Procesada")
                        MyCommand.Parameters.Add("@Cantidad_Devuelta", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("Cantidad_Devuelta")
                        MyCommand.Parameters.Add("@TipoDocumento", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("TipoDocumento")
                        ' Lines, like the header, are always inserted with Enviada false.
                        MyCommand.Parameters.Add("@Enviada", SqlDbType.Bit).Value = False
                        MyCommand.Parameters.Add("@StatusDocumento", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("StatusDocumento")
                        MyCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Datos.Tables(1).Rows(w).Item("FechaCreacion")
                        MyCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Datos.Tables(1).Rows(w).Item("FechaModificacion")
                        MyCommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("SucursalDestino")
                        MyCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("Usuario")
                        MyCommand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("Almacen")
                        MyCommand.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = Idsucursal
                        MyCommand.Parameters.Add("@sucursal", SqlDbType.NVarChar).Value = Sucursal

                        MyCommand.CommandType = CommandType.StoredProcedure
                        MyCommand.ExecuteNonQuery()
                    Next
                End If
                MyCommand.Parameters.Clear()

                ' Serial rows reuse the same command and transaction; each row carries its
                ' document number, line number and item code so the procedure can tie the serial
                ' to its line.
                MyCommand.CommandText = "NORVALOR_POS_InsertOrUpdateSerialesTransaccional_Entrega_CONS"
                If Datos.Tables(2).Rows.Count > 0 Then
                    For w As Integer = 0 To Datos.Tables(2).Rows.Count - 1
                        MyCommand.Parameters.Clear()

                        MyCommand.Parameters.Add("@NrodocumentoSap", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("NrodocumentoSap")
                        MyCommand.Parameters.Add("@NumLineas", SqlDbType.Int).Value = Datos.Tables(2).Rows(w).Item("NumLineas")
                        MyCommand.Parameters.Add("@Fecha", SqlDbType.Date).Value = Datos.Tables(2).Rows(w).Item("Fecha")
                        MyCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("CodArticulo")
                        MyCommand.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("Serial")
                        MyCommand.Parameters.Add("@Enviada", SqlDbType.Bit).Value = False
                        MyCommand.Parameters.Add("@StatusDocumento", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("StatusDocumento")
                        MyCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Datos.Tables(2).Rows(w).Item("FechaCreacion")
                        MyCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Datos.Tables(2).Rows(w).Item("FechaModificacion")
                        MyCommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("SucursalDestino")
                        MyCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("Usuario")
                        MyCommand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Datos.Tables(2).Rows(w).Item("Almacen")
                        MyCommand.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = Idsucursal
                        MyCommand.Parameters.Add("@sucursal", SqlDbType.NVarChar).Value = Sucursal

                        MyCommand.CommandType = CommandType.StoredProcedure
                        MyCommand.ExecuteNonQuery()
                    Next
                End If
                ' Commit only after header, every line and every serial succeeded. With three
                ' lines and two serials that is six procedure calls committed together.
                MyTransaction.Commit()

            End If
        End If
        Finally
            ' Runs on success and on failure; an exception from any step still propagates to the
            ' caller after the connection is closed.
            MyConnection.Close()
            MyConnection.Dispose()
        End Try
        Return "SUCCESSFULL"

    End Function


    ''' <summary>
    ''' Returns every result set the procedure produces; Fill opens and closes the connection
    ''' itself, so no explicit Open is needed.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")> _
    Public Function GetEntregaPDASelectAllConsolidado() As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        MyCommand.Connection = MyConnection
        MyCommand.CommandText = "sp_NORVALOR_EntregaPDAHDR_SelectAllConsolidado"
        MyCommand.CommandType = CommandType.StoredProcedure
        MyDataAdapter.SelectCommand = MyCommand
        MyDataAdapter.Fill(ds)
        ' MyCommand.Connection is the same object as MyConnection, so this closes and releases the
        ' connection used by Fill.
        MyCommand.Connection.Close()
        MyCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' The document code is passed as NVarChar; the returned DataSet holds as many tables as the
    ''' procedure returns result sets.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")> _
    Public Function GetTablasENTREGASPDAByCodigoConsolidado(ByVal Documento As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        MyCommand.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        MyCommand.Connection = MyConnection
        MyCommand.CommandText = "sp_NORVALOR_EntregaPDA_ByCodigoConsolidado"
        MyCommand.CommandType = CommandType.StoredProcedure
        MyDataAdapter.SelectCommand = MyCommand
        MyDataAdapter.Fill(ds)
        MyCommand.Connection.Close()
        MyCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Answers whether a document is already present: True only when the procedure returns at least
    ''' one result set whose first table has one or more rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")> _
    Public Function GetEntregaPDAExisteConsolidado(ByVal Documento As String) As Boolean
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet

        MyCommand.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        MyCommand.Connection = MyConnection
        MyCommand.CommandText = "sp_NORVALOR_GetEntregaPDAConsolidado"
        MyCommand.CommandType = CommandType.StoredProcedure
        MyDataAdapter.SelectCommand = MyCommand
        MyDataAdapter.Fill(ds)

        MyCommand.Connection.Close()
        MyCommand.Connection.Dispose()

        ' Zero result sets and an empty first table both give False; for example a first table
        ' with 1 row gives True, with 0 rows False.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Flags a stored document as passed on. The reply is a status string: "SUCCESSFULL" when at
    ''' least one row was affected, "UNSUCCESSFULL" when none, or the exception message on failure,
    ''' so callers must compare against the exact literals.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateEntregaPDAEnviadoASAPConsolidado(ByVal Documento As String) As String
        Dim oConexion As New SqlConnection
        Dim oComando As New SqlCommand
        Try
            oConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            oComando.Connection = oConexion
            oComando.CommandText = "NORVALOR_UpdateEntregaPDAEnviadoASAPConsolidado"
            oComando.CommandType = CommandType.StoredProcedure
            oComando.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
            oComando.Connection.Open()
            ' ExecuteNonQuery reports affected rows; if the procedure suppresses row counts it
            ' returns -1, which lands in the "UNSUCCESSFULL" branch.
            Dim i As Integer = oComando.ExecuteNonQuery()
            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors are returned as text instead of thrown, so a caller sees a SOAP success
            ' carrying the message.
            Return ex.Message
        Finally
            oConexion.Close()
            oConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same transactional pattern as the first synchronize method, but for the PDA header and its
    ''' lines only: the DataSet needs at least two tables, header first and lines second, and no
    ''' serial table is read.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencias de SAP B1 con el POS")> _
    Public Function SincronizarEntregaPDA_Consolidad(Datos As DataSet, ByVal Idsucursal As String, ByVal Sucursal As String) As String

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        Try
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                MyCommand.Connection = MyConnection
                MyCommand.Connection.Open()
                Dim MyTransaction As SqlTransaction = MyConnection.BeginTransaction()
                MyCommand.Transaction = MyTransaction

                ' Header keys are integers here, so DocEntry and DocNum in row 0 must convert to
                ' Int or the call throws and nothing is committed.
                MyCommand.Parameters.Add("@DocEntry", SqlDbType.Int)
                MyCommand.Parameters.Add("@DocNum", SqlDbType.Int)
                MyCommand.Parameters.Add("@Currency", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@BPLId", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@BPLName", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@DocStatus", SqlDbType.NVarChar)
                MyCommand.Parameters.Add("@Enviada", SqlDbType.Bit)
                MyCommand.Parameters.Add("@EnviadaSAP", SqlDbType.Bit)

                MyCommand.Parameters("@DocEntry").Value = Datos.Tables(0).Rows(0).Item("DocEntry")
                MyCommand.Parameters("@DocNum").Value = Datos.Tables(0).Rows(0).Item("DocNum")
                MyCommand.Parameters("@Currency").Value = Datos.Tables(0).Rows(0).Item("Currency")
                MyCommand.Parameters("@BPLId").Value = Datos.Tables(0).Rows(0).Item("BPLId")
                MyCommand.Parameters("@BPLName").Value = Datos.Tables(0).Rows(0).Item("BPLName")
                MyCommand.Parameters("@WhsCode").Value = Datos.Tables(0).Rows(0).Item("WhsCode")
                MyCommand.Parameters("@DocStatus").Value = Datos.Tables(0).Rows(0).Item("DocStatus")
                ' Unlike the first synchronize method, the sent flags are copied from the incoming
                ' header row instead of being forced to false.
                MyCommand.Parameters("@Enviada").Value = Datos.Tables(0).Rows(0).Item("Enviada")
                MyCommand.Parameters("@EnviadaSAP").Value = Datos.Tables(0).Rows(0).Item("EnviadaSAP")

                MyCommand.CommandType = CommandType.StoredProcedure
                MyCommand.CommandText = "NORVALOR_POS_InsertOrUpdate_EntregaPDAHDR_CONS"
                MyCommand.ExecuteNonQuery()
                MyCommand.Parameters.Clear()

                ' Each line row becomes one procedure call; DocEntry on the line links it to the
                ' header stored above within the same transaction.
                MyCommand.CommandText = "NORVALOR_POS_InsertOrUpdateEntregaPDALine_CONS"
                If Datos.Tables(1).Rows.Count > 0 Then
                    For w As Integer = 0 To Datos.Tables(1).Rows.Count - 1
                        MyCommand.Parameters.Clear()

                        MyCommand.Parameters.Add("@DocEntry", SqlDbType.Int).Value = Datos.Tables(1).Rows(w).Item("DocEntry")
                        MyCommand.Parameters.Add("@CrtUserId", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("CrtUserId")
                        MyCommand.Parameters.Add("@CodeBars", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("CodeBars")
                        MyCommand.Parameters.Add("@LineNum", SqlDbType.Int).Value = Datos.Tables(1).Rows(w).Item("LineNum")
                        MyCommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("ItemCode")
                        MyCommand.Parameters.Add("@LineStatus", SqlDbType.NChar).Value = Datos.Tables(1).Rows(w).Item("LineStatus")
                        MyCommand.Parameters.Add("@Quantity", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("Quantity")
                        MyCommand.Parameters.Add("@CountQuantity", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("CountQuantity")
                        MyCommand.Parameters.Add("@OpenQty", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("OpenQty")
                        MyCommand.Parameters.Add("@LeftOverQty", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("LeftOverQty")
                        MyCommand.Parameters.Add("@Price", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("Price")
                        MyCommand.Parameters.Add("@Currency", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("Currency")
                        MyCommand.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("Dscription")
                        MyCommand.Parameters.Add("@UomCode", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("UomCode")
                        MyCommand.Parameters.Add("@UomEntry", SqlDbType.Int).Value = Datos.Tables(1).Rows(w).Item("UomEntry")
                        MyCommand.Parameters.Add("@BaseQty", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("BaseQty")
                        MyCommand.Parameters.Add("@TaxCode", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("TaxCode")
                        MyCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(w).Item("WhsCode")
                        ' Bit, SmallInt and DateTime columns here must hold values convertible to
                        ' those types; a mismatch throws at execution and rolls back the whole
                        ' document.
                        MyCommand.Parameters.Add("@ArtNoPedido", SqlDbType.Bit).Value = Datos.Tables(1).Rows(w).Item("ArtNoPedido")
                        MyCommand.Parameters.Add("@BinAbs", SqlDbType.SmallInt).Value = Datos.Tables(1).Rows(w).Item("BinAbs")
                        MyCommand.Parameters.Add("@ScanEndTime", SqlDbType.DateTime).Value = Datos.Tables(1).Rows(w).Item("ScanEndTime")
                        MyCommand.Parameters.Add("@ScanDuration", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("ScanDuration")
                        MyCommand.Parameters.Add("@CantEnviada", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(w).Item("CantEnviada")
                        MyCommand.CommandType = CommandType.StoredProcedure
                        MyCommand.ExecuteNonQuery()
                    Next
                End If
                MyCommand.Parameters.Clear()
                ' Commit after every line succeeded; an empty line table still commits the header
                ' alone.
                MyTransaction.Commit()

            End If
        End If
        Finally
            MyConnection.Close()
            MyConnection.Dispose()
        End Try
        ' As in the first synchronize method, an empty or table-less DataSet skips all writes and
        ' still returns "SUCCESSFULL".
        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Looks up a barcode and returns only the first column of the first row of the first result
    ''' set as text.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP B1")>
    Public Function GetBarrasPOS(ByVal Codigo As String) As String
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataadapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        MyCommand.Connection = MyConnection
        MyCommand.Parameters.Add("CodBarra", SqlDbType.NVarChar).Value = Codigo
        MyCommand.CommandText = "sp_NORVALOR_SAP_Barras_SelectAll"
        MyCommand.CommandType = CommandType.StoredProcedure
        MyDataadapter.SelectCommand = MyCommand
        MyDataadapter.Fill(ds)

        MyCommand.Connection.Close()
        MyCommand.Connection.Dispose()
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' The Object cell is converted to String on return; with several matching rows
                ' only the first one returned by the procedure is used.
                Return ds.Tables(0).Rows(0)(0)
            Else
                ' No result set or no rows both give an empty string, so an empty reply means the
                ' code was not found.
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads card codes and names with a plain SQL text query over the second connection string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")> _
    Public Function GetClienteContadoSAP(ByVal TipoConexion As String, ByVal UrlERP As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim MyCommand As SqlCommand = New SqlCommand
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet

        ' The comparison is exact and case-sensitive: only "Local" runs the query; any other value
        ' returns a DataSet with no tables.
        If TipoConexion = "Local" Then
            MyConnection.ConnectionString = KLKPOS_ConnectionStringSAP
            MyCommand.Connection = MyConnection
            MyCommand.CommandText = "Select CardCode, CardName from OCRD"
            MyCommand.CommandType = CommandType.Text
            MyDataAdapter.SelectCommand = MyCommand
            MyDataAdapter.Fill(ds)
            MyCommand.Connection.Close()
            MyCommand.Connection.Dispose()
        Else
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Fetches invoice data for one customer, invoice number and date through a stored procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetDatosFacturaIGTF(CodCliente As String, NumFactura As String, FechaFactura As Date) As DataSet
        Try
            Dim MyConnection As SqlConnection = New SqlConnection
            Dim MyCommand As SqlCommand = New SqlCommand
            Dim MyCommand2 As SqlCommand = New SqlCommand
            Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet

            'Obtener tabla de Cabecera
            MyConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            MyCommand.Connection = MyConnection
            MyCommand.CommandText = "sp_NORVALOR_GetDatosFacturaIGTF"
            MyCommand.CommandType = CommandType.StoredProcedure
            MyCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            ' SqlDbType.Date sends only the calendar date, so any time part of FechaFactura is
            ' dropped before matching.
            MyCommand.Parameters.Add("@FechaFactura", SqlDbType.Date).Value = FechaFactura
            MyCommand.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            MyDataAdapter.SelectCommand = MyCommand
            MyDataAdapter.Fill(ds)
            MyCommand.Connection.Close()
            MyCommand.Connection.Dispose()
            Return ds
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its original stack trace.
            Throw
        End Try

    End Function


End Class
