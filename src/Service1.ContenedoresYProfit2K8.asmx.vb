' Exposes SOAP web methods that read and maintain a container master table, fetch collection
' documents, and copy Profit 2K8 transfers and supplier returns into a stock audit table or flag
' Profit rows as synchronized. Each method builds its own SqlConnection and SqlCommand from one of
' two connection strings and runs stored procedures, so the methods share no state beyond those
' strings. String-returning methods answer "SUCCESSFULL" (or "UNSUCCESSFULL") on success and the
' exception text on failure. DataSet-returning methods have no handler, so their exceptions reach
' the SOAP caller as faults.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Drawing
Imports System.Data.Common

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Sincronizacion Protheus"

    ''' <summary>
    ''' Returns the next container correlative as a string; it has no Try block, so an empty result
    ''' set (no table or no row) throws to the caller instead of returning a message.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de tipo Embalaje")>
    Public Function GetNextContenedorNumber() As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' The adapter's Fill opens and closes the connection itself, which is why no explicit Open
        ' appears in this method.
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CONTENEDORDESGLOSE_Next_CorrelativoNumber"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        ' A NULL in the first column of the first row means no correlative exists yet, so
        ' numbering starts at the fixed six-character "000001".
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            Return ("000001")
        Else
            ' The stored value is turned into a string and handed to IncDecFunc in "SUMA" mode;
            ' whatever that helper returns is sent back unchanged.
            Return (IncDecFunc(CStr(ds.Tables(0).Rows(0).Item(0)), "SUMA"))
        End If

    End Function

    <WebMethod(Description:="Crea o Actualiza un tipo de despacho")>
    Public Function CreateUpdateContenedor(Codigo As String, NroSerial As String, Nombre As String, Alto As Decimal, Ancho As Decimal, Largo As Decimal, FechaCreacion As Date, FechaModificacion As Date, Usuario As String, Disponible As Boolean) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdate_ContenedorDesglose"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            cmd.Parameters.Add("@NroSerial", SqlDbType.NVarChar).Value = NroSerial
            cmd.Parameters.Add("@Nombre", SqlDbType.NVarChar).Value = Nombre
            cmd.Parameters.Add("@Alto", SqlDbType.Decimal).Value = Alto
            cmd.Parameters.Add("@Ancho", SqlDbType.Decimal).Value = Ancho
            cmd.Parameters.Add("@Largo", SqlDbType.Decimal).Value = Largo
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cmd.Parameters.Add("@Disponible", SqlDbType.Bit).Value = Disponible
            ' Open, execute, close and dispose happen inside the Try, so any connection or
            ' procedure error is caught and its message is returned as the method's result.
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return ex.Message
        Finally
            ' Runs on both success and failure, so the connection is released even when
            ' ExecuteNonQuery throws; disposing an already disposed SqlConnection is harmless.
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by code alone and reports "SUCCESSFULL" whether or not a row matched, because the
    ''' affected-row count is not checked.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del tipo de Embalaje")>
    Public Function DeleteContenedor(Codigo As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "sp_NORVALOR_CONTENEDORDESGLOSE_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever tables the select-row procedure produces for one code; an unknown code
    ''' yields an empty table rather than an error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra tipo despacho, recibe como parametro el codigo")>
    Public Function GetContenedorSelect(Codigo As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_CONTENEDORDESGLOSE_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Same pattern as the single-row select without parameters; table names in the result are the
    ''' adapter defaults (Table, Table1...).
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetContenedoresAll() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CONTENEDORDESGLOSE_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Differs from GetContenedoresAll only in the procedure called, which by name restricts the
    ''' list to available containers.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipos despacho")>
    Public Function GetContenedoresDisponibleAll() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CONTENEDORDESGLOSE_SelectAll_Disponibles"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Keys the update on the serial number, not on the container code, and ignores how many rows
    ''' changed.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de las cajas en el maestro de caja")>
    Public Function UpdateStatusDiponibilidadContenedor(NroSerial As String, Disponible As Boolean) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_CONTENEDORDESGLOSE_UpdateStatusDisponible"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NroSerial", SqlDbType.NVarChar).Value = NroSerial
            cmd.Parameters.Add("@Disponible", SqlDbType.Bit).Value = Disponible

            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Passes five filters straight to the procedure and returns its result sets for integration
    ''' with SAP B1.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los documentos por enviar a SAP B1")>
    Public Function GetCobrosPorIntegrarNC(NCobro As String, NFactura As String, CodCaja As String, CodApertura As String, Codcliente As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_Documentos_Select_Cobros_IntegradorNC"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NCobro", SqlDbType.NVarChar).Value = NCobro
        cmd.Parameters.Add("@NFactura", SqlDbType.NVarChar).Value = NFactura
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = Codcliente
        da.SelectCommand = cmd
        da.Fill(ds)
        ' Renames the first two result sets so the serialized DataSet exposes CobroHDR and
        ' CobroLINE; each rename is guarded, so a procedure returning fewer tables still comes
        ' back without error.
        If ds.Tables.Count > 0 Then
            ds.Tables(0).TableName = "CobroHDR"
            If ds.Tables.Count > 1 Then
                ds.Tables(1).TableName = "CobroLINE"
            End If
        End If
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Marks one Profit transfer as synchronized on either its origin or its destination side,
    ''' against the Profit connection string rather than the back-office one.
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")>
    Public Function UpdateTrasladoProfit2K8(TrasNum As Integer, TipoAlmacen As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Try
            cnn.ConnectionString = KLKPOS_ConnectionString_PROFIT
            cmd.Connection = cnn
            ' Comparison is case-insensitive on "ORIGEN" only; any other value, including an empty
            ' string, selects the destination procedure, and a null TipoAlmacen throws and returns
            ' the exception text.
            If TipoAlmacen.ToUpper = "ORIGEN" Then
                cmd.CommandText = "NORVALOR_UPDATE_TRASLADO_ORIGEN_SINCRONIZADO"
            Else
                cmd.CommandText = "NORVALOR_UPDATE_TRASLADO_DESTINO_SINCRONIZADO"
            End If
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@tras_num", SqlDbType.Int).Value = TrasNum
            cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected-row count; if the procedure suppresses counts
            ' it returns -1, which the check below reports as "UNSUCCESSFULL".
            Dim val = cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            If val > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Flags each supplier-return line in Profit as synchronized, one procedure call per row of the
    ''' first table.
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")>
    Public Function UpdateDevolucionProveedorProfit2K8(Datos As DataSet) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cnn.ConnectionString = KLKPOS_ConnectionString_PROFIT
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UPDATE_RENGLON_DEVOLUCION_SINCRONIZADO"
            cmd.CommandType = CommandType.StoredProcedure
            ' The connection is opened once and reused for every row; there is no transaction, so
            ' rows executed before a failing one stay applied and the caller only receives the
            ' error message.
            cmd.Connection.Open()
            ' The row must carry fact_num, co_art and co_alma columns; an empty table runs no
            ' calls and still returns "SUCCESSFULL".
            For index = 0 To Datos.Tables(0).Rows.Count - 1
                ' Clearing is required because the same command is reused, and adding @fact_num
                ' again without clearing would raise a duplicate-parameter error.
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@fact_num", SqlDbType.Int).Value = Datos.Tables(0).Rows(index)("fact_num")
                cmd.Parameters.Add("@co_art", SqlDbType.Char).Value = Datos.Tables(0).Rows(index)("co_art")
                cmd.Parameters.Add("@co_alma", SqlDbType.Char).Value = Datos.Tables(0).Rows(index)("co_alma")
                cmd.ExecuteNonQuery()
            Next
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same per-row flow as the supplier-return update, but against the purchase-invoice procedure
    ''' with identical key columns.
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")>
    Public Function UpdateFacturaCompraProfit2K8(Datos As DataSet) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cnn.ConnectionString = KLKPOS_ConnectionString_PROFIT
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UPDATE_FACTURAS_COMPRA_SINCRONIZADO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection.Open()
            For index = 0 To Datos.Tables(0).Rows.Count - 1
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@fact_num", SqlDbType.Int).Value = Datos.Tables(0).Rows(index)("fact_num")
                cmd.Parameters.Add("@co_art", SqlDbType.Char).Value = Datos.Tables(0).Rows(index)("co_art")
                cmd.Parameters.Add("@co_alma", SqlDbType.Char).Value = Datos.Tables(0).Rows(index)("co_alma")
                cmd.ExecuteNonQuery()
            Next
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Copies a Profit transfer into the back-office stock audit: table 0 is the header (fecha,
    ''' alm_orig, alm_dest, read from row 0 only) and table 1 holds the lines (tras_num, co_art,
    ''' art_des, lin_des, total_art).
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")>
    Public Function CreateTrasladoProfit2K8(DatosTraslado As DataSet) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Loaded before any writing; the code relies on it containing a "Sucursal" table with at
        ' least one row and an "Almacen" table with a CodigoAlmacen column.
        Dim dsParam As DataSet = GetParametrizacionSelectAll()


        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        ' The open happens before the Try, so a connection failure here throws to the caller
        ' instead of returning a message, and Finally does not run for it.
        cmd.Connection.Open()

        Try

            ' Iterates the line table, not the header; a transfer with no lines writes nothing and
            ' returns "SUCCESSFULL".
            For index = 0 To DatosTraslado.Tables(1).Rows.Count - 1
                cmd.Parameters.Clear()
                cmd.CommandText = "NORVALOR_AUDITORIA_STOCK_InsertOrUpdate_Transaccion"
                cmd.CommandType = CommandType.StoredProcedure


                ' The fixed object type "67" and document type "TM" tag every audit row written by
                ' this method.
                cmd.Parameters.Add("@ObjType", SqlDbType.NVarChar).Value = "67"
                cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DatosTraslado.Tables(1).Rows(index)("tras_num")
                cmd.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = DatosTraslado.Tables(0).Rows(0)("fecha")
                cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = DatosTraslado.Tables(1).Rows(index)("co_art")
                cmd.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = DatosTraslado.Tables(1).Rows(index)("art_des")
                cmd.Parameters.Add("@Balance", SqlDbType.Decimal).Value = 0
                ' Branch code and name come from the first Sucursal row, so every audit row is
                ' stamped with the same branch.
                cmd.Parameters.Add("@BplId", SqlDbType.NVarChar).Value = dsParam.Tables("Sucursal").Rows(0)("CodigoSucursal")
                cmd.Parameters.Add("@BplName", SqlDbType.NVarChar).Value = dsParam.Tables("Sucursal").Rows(0)("NombreSucursal")
                cmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = DatosTraslado.Tables(1).Rows(index)("lin_des")
                ' Builds hour plus zero-padded minute as text, e.g. 9:05 gives "9" & "05" = "905"
                ' and 14:30 gives "1430", then supplies it to an Int parameter.
                cmd.Parameters.Add("@Hora", SqlDbType.Int).Value = CStr(Date.Now.Hour) & IIf(Date.Now.Minute < 10, "0" & CStr(Date.Now.Minute), CStr(Date.Now.Minute))
                cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = ""
                cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = ""
                cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = "TM"
                ' LineNum is one-based and follows the order of rows in the line table.
                cmd.Parameters.Add("@LineNum", SqlDbType.Int).Value = index + 1
                cmd.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = ""
                cmd.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(0)("alm_orig")
                cmd.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(0)("alm_dest")
                ' Added without values because they differ between the origin and destination
                ' writes below; each branch sets all three before executing.
                cmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
                cmd.Parameters.Add("@Inqty", SqlDbType.Decimal)
                cmd.Parameters.Add("@Ouqty", SqlDbType.Decimal)
                ' Counts Almacen rows whose CodigoAlmacen equals the header's origin code; the
                ' code is quote-escaped so it stays a single literal inside the DataTable.Select
                ' filter.
                Dim almaOrigen = (From alma As DataRow In dsParam.Tables("Almacen").Select(String.Format("CodigoAlmacen = '{0}'", EscapeFilterLiteral(DatosTraslado.Tables(0).Rows(0)("alm_orig"))))
                Select alma).Count > 0
                Dim almaDestino = (From alma As DataRow In dsParam.Tables("Almacen").Select(String.Format("CodigoAlmacen = '{0}'", EscapeFilterLiteral(DatosTraslado.Tables(0).Rows(0)("alm_dest"))))
                Select alma).Count > 0
                ' Only warehouses listed in the parametrization are recorded; e.g. origin "01"
                ' listed and destination "05" not listed produces one call with WhsCode "01",
                ' Inqty 0 and Ouqty = total_art.
                If almaOrigen = True Then
                    cmd.Parameters("@WhsCode").Value = DatosTraslado.Tables(0).Rows(0)("alm_orig")
                    cmd.Parameters("@Inqty").Value = 0
                    cmd.Parameters("@Ouqty").Value = DatosTraslado.Tables(1).Rows(index)("total_art")
                    cmd.ExecuteNonQuery()
                End If
                ' When both warehouses are listed, the same line produces two audit rows with the
                ' same LineNum: an outflow at the origin and an inflow at the destination.
                If almaDestino = True Then
                    cmd.Parameters("@WhsCode").Value = DatosTraslado.Tables(0).Rows(0)("alm_dest")
                    cmd.Parameters("@Inqty").Value = DatosTraslado.Tables(1).Rows(index)("total_art")
                    cmd.Parameters("@Ouqty").Value = 0
                    cmd.ExecuteNonQuery()
                End If


            Next
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Writes one outflow audit row per returned line; unlike the transfer, each row carries its
    ''' own document number, date and warehouse, and all data comes from table 0.
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")>
    Public Function CreateDevolucionProveedor2K8(DatosTraslado As DataSet) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim dsParam As DataSet = GetParametrizacionSelectAll()


        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.Connection.Open()

        Try

            ' The parameter collection is cleared and rebuilt on every row, so no value from the
            ' previous line can leak into the next call.
            For index = 0 To DatosTraslado.Tables(0).Rows.Count - 1
                cmd.Parameters.Clear()
                cmd.CommandText = "NORVALOR_AUDITORIA_STOCK_InsertOrUpdate_Transaccion"
                cmd.CommandType = CommandType.StoredProcedure


                ' The fixed object type "19" and document type "NCP" tag these rows as supplier
                ' returns.
                cmd.Parameters.Add("@ObjType", SqlDbType.NVarChar).Value = "19"
                cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("fact_num")
                cmd.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = DatosTraslado.Tables(0).Rows(index)("fec_emis")
                cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("co_art")
                cmd.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("art_des")
                ' Returns only take stock out, so Inqty is always 0 and Ouqty carries the returned
                ' quantity.
                cmd.Parameters.Add("@Inqty", SqlDbType.Decimal).Value = 0
                cmd.Parameters.Add("@Ouqty", SqlDbType.Decimal).Value = DatosTraslado.Tables(0).Rows(index)("total_art")
                cmd.Parameters.Add("@Balance", SqlDbType.Decimal).Value = 0
                cmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("co_alma")
                cmd.Parameters.Add("@BplId", SqlDbType.NVarChar).Value = dsParam.Tables("Sucursal").Rows(0)("CodigoSucursal")
                cmd.Parameters.Add("@BplName", SqlDbType.NVarChar).Value = dsParam.Tables("Sucursal").Rows(0)("NombreSucursal")
                cmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("lin_des")
                cmd.Parameters.Add("@Hora", SqlDbType.Int).Value = CStr(Date.Now.Hour) & IIf(Date.Now.Minute < 10, "0" & CStr(Date.Now.Minute), CStr(Date.Now.Minute))
                cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = ""
                cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = ""
                cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = "NCP"
                cmd.Parameters.Add("@LineNum", SqlDbType.Int).Value = index + 1
                cmd.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = ""
                ' Origin and destination both receive co_alma, since a return involves a single
                ' warehouse.
                cmd.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("co_alma")
                cmd.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = DatosTraslado.Tables(0).Rows(index)("co_alma")
                cmd.ExecuteNonQuery()
            Next
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Converts any value to text (Convert.ToString turns Nothing and DBNull into an empty string)
    ''' and doubles each single quote, so O'B becomes O''B inside a DataTable filter literal.
    ''' </summary>
    Private Shared Function EscapeFilterLiteral(value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
#End Region

End Class
