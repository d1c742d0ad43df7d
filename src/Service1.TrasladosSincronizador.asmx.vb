Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Modulo de Traslados"
    ''' <summary>
    ''' Builds the next transfer correlative for a branch. The procedure returns a value in the
    ''' first cell of its first row, which is passed to IncDecFunc with "SUMA" and returned. When
    ''' that cell is DBNull, the number is built as branch code, dash and "000001", so "02" gives
    ''' "02-000001". The procedure must return at least one row, or Rows(0) throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de modulo de traslado")>
    Public Function GetNextTrasladoCorrelativo(ByVal Codsucursal As String) As String
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_POSGetNextTrasladoCorrelativo"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codsucursal", SqlDbType.NVarChar).Value = Codsucursal
        da.SelectCommand = cmd
        ' Fill opens and closes the connection itself, so there is no explicit Open or Close here.
        da.Fill(ds)

        If Not IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            Return IncDecFunc(ds.Tables(0).Rows(0)(0), "SUMA")
        Else
            Return Codsucursal & "-" & "000001"
        End If
    End Function
    ''' <summary>
    ''' Returns the procedure's origin-branch result unchanged, for the caller to read.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Numero de Sucursal Origen del Documento")>
    Public Function GetSucursalOrigenNumber() As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GetCodSucursalOrigen"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Returns the result of the origin warehouse select procedure for one branch code, as filled.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Usuarios para asigacion de encargado a una caja")>
    Public Function GetAlmacenSapOrigenTraslado(ByVal codsucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_SAP_ALMACEN_SelectOrigen"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = codsucursal
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Records a transfer received from the synchronizer in four stages on one transaction: header,
    ''' lines, destination stock update and stock audit entries. Row 0 of Datos.Tables(0) supplies
    ''' the header fields, and Datos.Tables(1) the lines. Each line stage loops over the same
    ''' non-deleted rows. Any failure rolls back every stage and rethrows with the stage name
    ''' appended.
    ''' </summary>
    <WebMethod(Description:="Inserta traslado hdr, line, auditoria de stock y altera existencia desde el sincronizador")>
    Public Function CreateUpdateTrasladoSincronizadorNORVALOR(ByVal Datos As DataSet, ByVal NDocumento As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim st As SqlClient.SqlTransaction
        ' Holds the name of the current stage. The Catch appends it to the error message.
        Dim TipoOperacion As String = ""
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        ' A freshly created connection is closed here, so this always leads to Open. The
        ' transaction below needs the connection open.
        If Not (cnn.State = ConnectionState.Open) Then
            cmd.Connection.Open()
        End If
        ' Every command below runs under this transaction, so nothing is kept unless st.Commit is
        ' reached.
        st = cnn.BeginTransaction
        cmd.Transaction = st
        Try

            TipoOperacion = "HDR"

            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodAlmDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomAlmDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Fecha", SqlDbType.Date)
            cmd.Parameters.Add("@TotalCostoBs", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalCostoOM", SqlDbType.Decimal)

            cmd.Parameters("@NDocumento").Value = NDocumento
            ' Rows(0) needs at least one header row. A missing row or column throws inside the
            ' Try, and the Catch rolls back.
            cmd.Parameters("@CodSucursalOrigen").Value = Datos.Tables(0).Rows(0).Item("CodSucursalOrigen")
            cmd.Parameters("@CodAlmOrigen").Value = Datos.Tables(0).Rows(0).Item("CodAlmOrigen")
            cmd.Parameters("@NomAlmOrigen").Value = Datos.Tables(0).Rows(0).Item("NomAlmOrigen")
            cmd.Parameters("@CodSucursalDestino").Value = Datos.Tables(0).Rows(0).Item("CodSucursalDestino")
            ' The header column is read as "CodAlDestino" while the parameter is named
            ' @CodAlmDestino. Column names in Datos must match these exact spellings.
            cmd.Parameters("@CodAlmDestino").Value = Datos.Tables(0).Rows(0).Item("CodAlDestino")
            cmd.Parameters("@NomAlmDestino").Value = Datos.Tables(0).Rows(0).Item("NomAlmDestino")
            cmd.Parameters("@Fecha").Value = Datos.Tables(0).Rows(0).Item("FECHA")
            ' Both cost totals are sent as 0, and the line prices below are also 0.
            cmd.Parameters("@TotalCostoBs").Value = 0
            cmd.Parameters("@TotalCostoOM").Value = 0
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERT_TRASLADO_HDR_SINCRONIZADOR"
            cmd.ExecuteNonQuery()
            ' Cleared so the next stage's parameters replace the header's on the shared command.
            cmd.Parameters.Clear()

            TipoOperacion = "LINEAS"

            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            cmd.Parameters.Add("@Precio", SqlDbType.Decimal)
            cmd.Parameters.Add("@Estado", SqlDbType.Bit)
            cmd.Parameters.Add("@Lote", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumLinea", SqlDbType.Int)
            cmd.CommandText = "NORVALOR_INSERT_TRASLADO_LINE"

            ' Deleted rows are skipped in each of the three line loops, so all stages act on the
            ' same set of rows.
            For a As Integer = 0 To Datos.Tables(1).Rows.Count - 1
                If Not Datos.Tables(1).Rows(a).RowState = DataRowState.Deleted Then
                    cmd.Parameters("@NDocumento").Value = NDocumento
                    cmd.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(a).Item("CodArticulo")
                    cmd.Parameters("@NomArticulo").Value = Datos.Tables(1).Rows(a).Item("NomArticulo")
                    cmd.Parameters("@Cantidad").Value = Datos.Tables(1).Rows(a).Item("Cantidad")
                    cmd.Parameters("@Precio").Value = 0
                    cmd.Parameters("@Estado").Value = False
                    cmd.Parameters("@Lote").Value = Datos.Tables(1).Rows(a).Item("Lote")
                    ' NroLinea from the row is stored as the line number and reused as @NumLine in
                    ' the audit stage.
                    cmd.Parameters("@NumLinea").Value = Datos.Tables(1).Rows(a).Item("NroLinea")
                    cmd.ExecuteNonQuery()
                End If
            Next

            cmd.Parameters.Clear()
            TipoOperacion = "Existencia"
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Existencia", SqlDbType.Decimal)
            cmd.CommandText = "NORVALOR_POS_UpdateExistenciaDestinoTraslado"

            ' Updates stock in the header's destination warehouse with each line's quantity. How
            ' the value is applied to existing stock is decided by the procedure.
            For a As Integer = 0 To Datos.Tables(1).Rows.Count - 1
                If Datos.Tables(1).Rows(a).RowState = DataRowState.Deleted Then Continue For
                cmd.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(a).Item("CodArticulo")
                cmd.Parameters("@CodigoAlmacen").Value = Datos.Tables(0).Rows(0).Item("CodAlDestino")
                cmd.Parameters("@Existencia").Value = Datos.Tables(1).Rows(a).Item("Cantidad")
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            TipoOperacion = "AUDITORIA DE STOCK"

            cmd.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            cmd.Parameters.Add("@DocDate", SqlDbType.DateTime)
            cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Inqty", SqlDbType.Decimal)
            cmd.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            cmd.Parameters.Add("@Balance", SqlDbType.Decimal)
            cmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BplId", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BplName", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Hora", SqlDbType.Int)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumLine", SqlDbType.Int)
            cmd.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            cmd.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)
            cmd.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"

            For a As Integer = 0 To Datos.Tables(1).Rows.Count - 1
                If Datos.Tables(1).Rows(a).RowState = DataRowState.Deleted Then Continue For
                ' Every audit entry uses the fixed object type "67" and document type "TM". It
                ' carries today's date, the line quantity as incoming, and 0 for both outgoing and
                ' balance.
                cmd.Parameters("@ObjType").Value = "67"
                cmd.Parameters("@DocNum").Value = NDocumento
                cmd.Parameters("@DocDate").Value = DateTime.Today
                cmd.Parameters("@ItemCode").Value = Datos.Tables(1).Rows(a).Item("CodArticulo")
                cmd.Parameters("@Dscription").Value = Datos.Tables(1).Rows(a).Item("NomArticulo")
                cmd.Parameters("@Inqty").Value = Datos.Tables(1).Rows(a).Item("Cantidad")
                cmd.Parameters("@Ouqty").Value = 0
                cmd.Parameters("@Balance").Value = 0
                cmd.Parameters("@WhsCode").Value = Datos.Tables(0).Rows(0).Item("CodAlDestino")
                ' Branch id and branch name are both filled with the origin branch code.
                cmd.Parameters("@BplId").Value = Datos.Tables(0).Rows(0).Item("CodSucursalOrigen")
                cmd.Parameters("@BplName").Value = Datos.Tables(0).Rows(0).Item("CodSucursalOrigen")
                cmd.Parameters("@ItmsGrpNam").Value = ""
                ' Hour and minute are joined as digits, with the minute padded to two places. For
                ' example, 9:05 gives "905" and 14:30 gives "1430", which are then converted to
                ' Int for @Hora.
                cmd.Parameters("@Hora").Value = CStr(DateTime.Now.Hour) & IIf(DateTime.Now.Minute < 10, "0" & DateTime.Now.Minute, CStr(DateTime.Now.Minute))
                cmd.Parameters("@CodCaja").Value = ""
                cmd.Parameters("@CodApertura").Value = ""
                cmd.Parameters("@TipoDoc").Value = "TM"
                ' The audit line number repeats the NroLinea stored with the transfer line,
                ' linking each entry to its line.
                cmd.Parameters("@NumLine").Value = Datos.Tables(1).Rows(a).Item("NroLinea")
                cmd.Parameters("@WhsCodeHome").Value = Datos.Tables(0).Rows(0).Item("CodAlmOrigen")
                cmd.Parameters("@WhsCodeDest").Value = Datos.Tables(0).Rows(0).Item("CodAlDestino")
                cmd.ExecuteNonQuery()

            Next

            ' Commit comes only after all four stages have succeeded, and the connection is closed
            ' after it.
            st.Commit()

            If (cnn.State = ConnectionState.Open) Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()
            End If

            Return "SUCCESSFULL"
        Catch ex As Exception
            ' st is assigned before the Try, so it is set whenever this Catch runs. Rollback
            ' undoes every stage written so far.
            If Not IsNothing(st) Then
                st.Rollback()
            End If
            If (cnn.State = ConnectionState.Open) Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()
            End If
            ' The new exception carries the original message followed directly by the stage name.
            ' For example, a failure while writing lines ends with "LINEAS". The original
            ' exception is not attached as the inner exception.
            Throw New System.Exception(Err.Description & TipoOperacion)
        End Try
    End Function
    ''' <summary>
    ''' Returns all branches the procedure lists, without filtering here.
    ''' </summary>
    <WebMethod(Description:="Devuelve las sucursales para el portal estadistico")>
    Public Function GetSucursalesDestino() As DataSet

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SUCURSAL_Get_all"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Same numbering pattern as GetNextTrasladoCorrelativo, but keyed by the origin warehouse. A
    ''' DBNull first cell yields the warehouse code followed by "-000001", so "A1" gives
    ''' "A1-000001". Otherwise the value goes through IncDecFunc with "SUMA".
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de modulo de traslado")>
    Public Function GetNextTrasladoNumber(ByVal CodAlmOrigen As String) As String
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_POSGetNextTrasladoNumber1"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen
        da.SelectCommand = cmd
        da.Fill(ds)

        ' Rows(0) requires the procedure to return at least one row, even when it has no previous
        ' number to report.
        If Not IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            Return IncDecFunc(ds.Tables(0).Rows(0)(0), "SUMA")
        Else
            '/Para Almacen Origen
            Return CodAlmOrigen & "-" & "000001"
        End If
    End Function
    ''' <summary>
    ''' Returns the first cell of the first row from the company branch procedure, converted to a
    ''' string. An empty result throws on Rows(0).
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetCodSucursal() As String

        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim Codigo As String

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_EMPRESA_Select_Sucursal"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        Codigo = ds.Tables(0).Rows(0)(0)

        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return Codigo
    End Function
    ''' <summary>
    ''' Returns the branch rows the procedure finds for one branch code.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de Articulos")>
    Public Function GetSucursalByCod(ByVal CodSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmdart As New SqlClient.SqlCommand
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SUCURSAL_By_CodSucursal"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Loads one transfer into two named tables: "HDR" from the header procedure and "LINE" from
    ''' the line procedure. One adapter is reused with a different select command each time. These
    ''' are the table names that CreateUpdateTrasladoHdrLineOficina and UpdateMontoTrasladoArticulo
    ''' read.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de Articulos")>
    Public Function GetTrasladoArticulo(ByVal NDocumento As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmdhdr As New SqlClient.SqlCommand
        Dim cmdline As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdhdr.Connection = cnn
        cmdhdr.CommandText = "sp_NORVALOR_TRASLADOHDR_SelectRow"
        cmdhdr.CommandType = CommandType.StoredProcedure
        cmdhdr.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        da.SelectCommand = cmdhdr
        da.Fill(ds, "HDR")


        cmdline.Connection = cnn
        cmdline.CommandText = "sp_NORVALOR_TRASLADOLINE_SelectRow"
        cmdline.CommandType = CommandType.StoredProcedure
        cmdline.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        da.SelectCommand = cmdline
        ' Filling with a new table name adds a second table instead of merging the rows into
        ' "HDR".
        da.Fill(ds, "LINE")

        ' Both commands share one connection object, so closing it through cmdhdr covers both.
        cmdhdr.Connection.Close()
        cmdhdr.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Returns the warehouses the procedure lists for one branch code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetAlmacenesByCodSucursal(ByVal CodSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SAP_ALMACEN_By_CodSucursal"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Returns the procedure's branch list, passing the given branch code through to it.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetSucursales_All(ByVal CodSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SUCURSAL_All"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetBuscarTrasladoSelectAll(ByVal CodSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_TRASLADO_HDR_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar).Value = CodSucursal
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

#End Region

End Class
