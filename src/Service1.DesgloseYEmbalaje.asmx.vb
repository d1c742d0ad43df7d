Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.OracleClient
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Printing
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "DESGLOSE"

    ''' <summary>
    ''' Devuelve DataSet con Proximo Numero del maestro de tipo desglose caja
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de tipo desglose caja")> _
    Public Function GetNextTipoDesgloseCajaNumber(ByVal Ndoc As String) As String
        ' A new connection, command and adapter are built on every call, so requests share nothing
        ' but NORVALOR_BACKOFICE_ConnectionString. Every method in this class reads that same
        ' value.
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()
        Dim NextNum As String

        'Seteando objetos de la BD
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        ' Only the cell in the first column of the first row of the first result set is read; any
        ' other columns, rows or result sets the procedure returns are ignored.
        SqlCommandObj.CommandText = "NORVALOR_POSGetNextDesgloseCajaNumber"
        ' No size is given for this NVarChar parameter, so the provider sizes it from the string
        ' it receives.
        SqlCommandObj.Parameters.Add("@Ndoc", SqlDbType.NVarChar).Value = Ndoc
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        SqlDataAdapterObj.SelectCommand = SqlCommandObj

        ' Fill opens the closed connection, runs the procedure and closes it again. That is why
        ' this method never calls Open or Close itself.
        SqlDataAdapterObj.Fill(DataSetObj)
        ' Three cases all return "1": no result set, a result set with no rows, or a DBNull first
        ' cell. Only a non-null value reaches IncDecFunc.
        If DataSetObj.Tables.Count > 0 Then
            If DataSetObj.Tables(0).Rows.Count > 0 Then
                If IsDBNull(DataSetObj.Tables(0).Rows(0).Item(0)) Then
                    NextNum = "1"
                Else
                    ' The cell is passed as Object to IncDecFunc in its "SUMA" mode, and that
                    ' helper's string is returned unchanged. The format of the next number
                    ' therefore depends on IncDecFunc and on what the procedure returned.
                    NextNum = IncDecFunc(DataSetObj.Tables(0).Rows(0).Item(0), "SUMA")
                End If
            Else
                NextNum = "1"
            End If
        Else
            NextNum = "1"
        End If
        Return NextNum
    End Function
    ''' <summary>
    ''' Devuelve DataSet con Proximo Numero del maestro de tipo desglose contenedor
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de tipo desglose caja")> _
    Public Function GetNextTipoDesgloseContenedorNumber(ByVal Ndoc As String) As String
        ' The steps match GetNextTipoDesgloseCajaNumber, including the "1" fallbacks; only the
        ' procedure name differs.
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()
        Dim NextNum As String

        'Seteando objetos de la BD
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        SqlCommandObj.CommandText = "NORVALOR_POSGetNextDesgloseContenedorNumber"
        SqlCommandObj.Parameters.Add("@Ndoc", SqlDbType.NVarChar).Value = Ndoc
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        SqlDataAdapterObj.SelectCommand = SqlCommandObj

        SqlDataAdapterObj.Fill(DataSetObj)
        ' The same fallback ladder applies. A single row holding NULL gives "1", while any
        ' non-null value gives whatever IncDecFunc returns for it.
        If DataSetObj.Tables.Count > 0 Then
            If DataSetObj.Tables(0).Rows.Count > 0 Then
                If IsDBNull(DataSetObj.Tables(0).Rows(0).Item(0)) Then
                    NextNum = "1"
                Else
                    NextNum = IncDecFunc(DataSetObj.Tables(0).Rows(0).Item(0), "SUMA")
                End If
            Else
                NextNum = "1"
            End If
        Else
            NextNum = "1"
        End If
        Return NextNum
    End Function
    ''' <summary>
    ''' Devuelve DataSet con Proximo Numero de la tabla desglose
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de la tabla desglose")> _
    Public Function GetNextDesgloseNumber() As String
        ' No document number is sent, so the procedure alone chooses the value. The default here
        ' is "000001", not the "1" used by the two per-document counters above.
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()
        Dim NextNum As String

        'Seteando objetos de la BD
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        SqlCommandObj.CommandText = "NORVALOR_POSGetNextDesgloseNumber"
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        SqlDataAdapterObj.SelectCommand = SqlCommandObj

        ' Tables(0).Rows(0) is read without checking counts. If the procedure returns no result
        ' set or no row, the indexer throws, and with no Try the caller gets a SOAP fault instead
        ' of a default number.
        SqlDataAdapterObj.Fill(DataSetObj)

        If IsDBNull(DataSetObj.Tables(0).Rows(0).Item(0)) Then
            NextNum = "000001"
        Else
            NextNum = IncDecFunc(DataSetObj.Tables(0).Rows(0).Item(0), "SUMA")
        End If

        Return NextNum
    End Function

    ''' <summary>
    ''' Crea un Desglose
    ''' </summary>
    <WebMethod(Description:="Envia el desglose")> _
    Public Function CreateUpdateDesglose(ByVal NumDesglose As String, ByVal NumOferta As String, ByVal CantCaja As String, ByVal Peso As Decimal, ByVal EnviadoaSap As Boolean, _
                                         ByVal Estatus As Boolean, ByVal CantPiezas As Decimal, ByVal Cliente As String, ByVal Sucursal As String, ByVal Fecha As Date, ByVal Supervisor As String, _
                                         ByVal Auxiliar As String, ByVal CantCajaCont As Integer, ByVal DatosPedido1 As DataSet) As String

        ' The header and all lines use one command on one connection with no transaction, so each
        ' procedure call commits on its own.
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Try
            'Seteando objetos de la BD
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            ' The connection is opened once, stays open through the header call and every line
            ' call, and is closed only in Finally.
            SqlCommandObj.Connection.Open()

            'Desglose Header
            SqlCommandObj.Parameters.Add("@NumDesglose", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@NumOferta", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@CantCaja", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Peso", SqlDbType.Decimal)
            SqlCommandObj.Parameters.Add("@Fecha", SqlDbType.Date)
            SqlCommandObj.Parameters.Add("@EnviadoaSap", SqlDbType.Bit)
            SqlCommandObj.Parameters.Add("@Estatus", SqlDbType.Bit)
            SqlCommandObj.Parameters.Add("@CantPiezas", SqlDbType.Decimal)
            SqlCommandObj.Parameters.Add("@Cliente", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Supervisor", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Auxiliar", SqlDbType.NVarChar)
            ' The declared type is NVarChar but the argument is an Integer; the provider converts
            ' the number to text when the command runs.
            SqlCommandObj.Parameters.Add("@CantCajaCont", SqlDbType.NVarChar)

            SqlCommandObj.Parameters("@NumDesglose").Value = NumDesglose
            SqlCommandObj.Parameters("@NumOferta").Value = NumOferta
            SqlCommandObj.Parameters("@CantCaja").Value = CantCaja
            SqlCommandObj.Parameters("@Peso").Value = Peso
            SqlCommandObj.Parameters("@Fecha").Value = Fecha
            SqlCommandObj.Parameters("@EnviadoaSap").Value = EnviadoaSap
            SqlCommandObj.Parameters("@Estatus").Value = Estatus
            SqlCommandObj.Parameters("@CantPiezas").Value = CantPiezas
            SqlCommandObj.Parameters("@Cliente").Value = Cliente
            SqlCommandObj.Parameters("@Sucursal").Value = Sucursal
            SqlCommandObj.Parameters("@Supervisor").Value = Supervisor
            SqlCommandObj.Parameters("@Auxiliar").Value = Auxiliar
            SqlCommandObj.Parameters("@CantCajaCont").Value = CantCajaCont


            ' CommandType is set only once. It stays StoredProcedure for the line calls, because
            ' afterwards only CommandText and the parameters change.
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            SqlCommandObj.CommandText = "NORVALOR_INSERTAR_DESGLOSE_HDR"
            ' The header is written first. If a later line call throws, this header row stays
            ' stored and the caller gets only the exception message. A retry with the same
            ' NumDesglose runs the header procedure again.
            SqlCommandObj.ExecuteNonQuery()

            'Datos del Pedido (Detalle) 

            SqlCommandObj.Parameters.Clear()
            ' The header parameters were just cleared. The line parameters are created here once,
            ' with types only, and refilled for each row, so these names must match both the loop
            ' assignments and the procedure's parameters.
            SqlCommandObj.Parameters.Add("@NumDesglose", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@NumOferta", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Quantity", SqlDbType.Decimal)
            SqlCommandObj.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@Ncaja", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@EnviadoASap", SqlDbType.Bit)
            SqlCommandObj.Parameters.Add("@CodTipoEmbalaje", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@TipoEmbalaje", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@StatusCaja", SqlDbType.Bit)
            SqlCommandObj.Parameters.Add("@Weight1", SqlDbType.Decimal)
            SqlCommandObj.Parameters.Add("@NumLinea", SqlDbType.Int)
            SqlCommandObj.Parameters.Add("@TipoConteo", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@BaseLine", SqlDbType.Int)
            SqlCommandObj.Parameters.Add("@unitMsr", SqlDbType.NVarChar)
            SqlCommandObj.Parameters.Add("@NumPerMsr", SqlDbType.Decimal)

            SqlCommandObj.CommandText = "NORVALOR_INSERTAR_DESGLOSE_LINE"
            ' Only the first table of DatosPedido1 is read. If DatosPedido1 is Nothing or has no
            ' table, the exception comes after the header is stored. An empty table stores the
            ' header alone and still returns SUCCESSFULL.
            For i As Integer = 0 To DatosPedido1.Tables(0).Rows.Count - 1
                ' Reading fields of a row marked Deleted throws, so those rows are skipped. Rows
                ' in every other state, Unchanged included, are sent.
                If Not (DatosPedido1.Tables(0).Rows(i).RowState = DataRowState.Deleted) Then
                    ' NumDesglose and NumOferta come from the method arguments rather than the
                    ' row, so every line is tied to this header whatever the row holds.
                    SqlCommandObj.Parameters("@NumDesglose").Value = NumDesglose
                    SqlCommandObj.Parameters("@NumOferta").Value = NumOferta
                    ' Each row must carry all sixteen columns under these exact names. A missing
                    ' column throws at that row and leaves earlier lines stored. A DBNull field
                    ' reaches the procedure as SQL NULL.
                    SqlCommandObj.Parameters("@ItemCode").Value = DatosPedido1.Tables(0).Rows(i).Item("ItemCode")
                    SqlCommandObj.Parameters("@CodeBars").Value = DatosPedido1.Tables(0).Rows(i).Item("CodeBars")
                    SqlCommandObj.Parameters("@Dscription").Value = DatosPedido1.Tables(0).Rows(i).Item("Dscription")
                    SqlCommandObj.Parameters("@Quantity").Value = DatosPedido1.Tables(0).Rows(i).Item("Quantity")
                    SqlCommandObj.Parameters("@WhsCode").Value = DatosPedido1.Tables(0).Rows(i).Item("WhsCode")
                    SqlCommandObj.Parameters("@Ncaja").Value = DatosPedido1.Tables(0).Rows(i).Item("Ncaja")
                    SqlCommandObj.Parameters("@EnviadoASap").Value = DatosPedido1.Tables(0).Rows(i).Item("EnviadoASap")
                    SqlCommandObj.Parameters("@CodTipoEmbalaje").Value = DatosPedido1.Tables(0).Rows(i).Item("CodTipoEmbalaje")
                    SqlCommandObj.Parameters("@TipoEmbalaje").Value = DatosPedido1.Tables(0).Rows(i).Item("TipoEmbalaje")
                    SqlCommandObj.Parameters("@StatusCaja").Value = DatosPedido1.Tables(0).Rows(i).Item("StatusCaja")
                    SqlCommandObj.Parameters("@Weight1").Value = DatosPedido1.Tables(0).Rows(i).Item("Weight1")
                    SqlCommandObj.Parameters("@NumLinea").Value = DatosPedido1.Tables(0).Rows(i).Item("NumLinea")
                    SqlCommandObj.Parameters("@TipoConteo").Value = DatosPedido1.Tables(0).Rows(i).Item("TipoConteo")
                    SqlCommandObj.Parameters("@BaseLine").Value = DatosPedido1.Tables(0).Rows(i).Item("BaseLine")
                    SqlCommandObj.Parameters("@unitMsr").Value = DatosPedido1.Tables(0).Rows(i).Item("unitMsr")
                    SqlCommandObj.Parameters("@NumPerMsr").Value = DatosPedido1.Tables(0).Rows(i).Item("NumPerMsr")
                    ' There is one call per row that is not deleted. For example, a table of 4
                    ' rows with 1 Deleted gives the single header call plus 3 line calls.
                    SqlCommandObj.ExecuteNonQuery()

                End If
            Next

            ' Any result other than this literal string is the text of an exception, not a status
            ' code.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Failures in opening the connection, in the header or in any line all end here as
            ' ex.Message. The result alone does not show how many lines were stored before the
            ' failure.
            Return ex.Message
        Finally
            ' This runs on success and on failure alike. Closing a connection that never opened
            ' raises no error.
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Actualiza el status de las cajas de desglose
    ''' </summary>
    <WebMethod(Description:="Actualiza status de las cajas de desglose")> _
    Public Function UpdateStatusCajaDesglose(ByVal NumDesglose As String) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        'Seteando objetos de la BD
        Try
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            SqlCommandObj.CommandText = "NORVALOR_UPDATE_Estatus_Caja_Desglose"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            ' Only the breakdown number is sent; which boxes change, and to what status, is
            ' decided inside the procedure.
            SqlCommandObj.Parameters.Add("@NumDesglose", SqlDbType.NVarChar).Value = NumDesglose
            SqlCommandObj.Connection.Open()
            ' The affected-row count is discarded, so SUCCESSFULL comes back even when no row
            ' matched NumDesglose.
            SqlCommandObj.ExecuteNonQuery()
            ' The connection is closed and disposed here and again in Finally; the second Close
            ' and Dispose have no further effect.
            SqlCommandObj.Connection.Close()
            SqlCommandObj.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Actualiza el status de las cajas en el maestro de caja
    ''' </summary>
    <WebMethod(Description:="Actualiza status de las cajas en el maestro de caja")> _
    Public Function UpdateStatusTipoCaja(ByVal NroId As String) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        'Seteando objetos de la BD
        Try
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            SqlCommandObj.CommandText = "NORVALOR_UPDATE_Estatus_Caja_Tipo_Embalaje"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            ' The packaging master row is picked by NroId, not by the Codigo used by the other
            ' packaging methods. As above, any run without an exception reports SUCCESSFULL.
            SqlCommandObj.Parameters.Add("@NroId", SqlDbType.NVarChar).Value = NroId
            SqlCommandObj.Connection.Open()
            SqlCommandObj.ExecuteNonQuery()
            SqlCommandObj.Connection.Close()
            SqlCommandObj.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Actualiza status de las cajas en el maestro de caja")> _
    Public Function UpdateOfertaVentaProcesada(ByVal DocEntry As String) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        'Seteando objetos de la BD
        Try
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            SqlCommandObj.CommandText = "NORVALOR_SAP_OFERTA_VENTA_HDR_Procesada"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            ' The offer is picked by DocEntry sent as text. No row count is checked, so a DocEntry
            ' that matches nothing still reports SUCCESSFULL.
            SqlCommandObj.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
            SqlCommandObj.Connection.Open()
            SqlCommandObj.ExecuteNonQuery()
            SqlCommandObj.Connection.Close()
            SqlCommandObj.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Actualiza status procesado de la tabla NORVALOR_SAP_POR1")> _
    Public Function UpdateOfertaVentaLineCantidadProcesado(ByVal ItemCode As String, ByVal DocEntry As String, ByVal BaseLine As Integer, ByVal OpenQty As Decimal, ByVal DelivrdQty As Decimal) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        'Seteando objetos de la BD
        Try
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            SqlCommandObj.CommandText = "Update_NORVALOR_OFERTAS_VENTAS_LINE_Estatus_Procesado"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            ' The offer line is picked by item, DocEntry and BaseLine together. The open and
            ' delivered quantities are sent as decimals exactly as received, and this method does
            ' no arithmetic on them.
            SqlCommandObj.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ItemCode
            SqlCommandObj.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
            SqlCommandObj.Parameters.Add("@BaseLine", SqlDbType.Int).Value = BaseLine
            SqlCommandObj.Parameters.Add("@OpenQty", SqlDbType.Decimal).Value = OpenQty
            SqlCommandObj.Parameters.Add("@DelivrdQty", SqlDbType.Decimal).Value = DelivrdQty
            SqlCommandObj.Connection.Open()
            ' As with the other status updates here, the affected-row count is ignored.
            SqlCommandObj.ExecuteNonQuery()
            SqlCommandObj.Connection.Close()
            SqlCommandObj.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Retorna los Datos para una linea de Desglose para la Impresion
    ''' </summary>
    <WebMethod(Description:="Devuelve los valores de la linea de desglose para la impresion de etiquetas")> _
    Public Function GetDesgloseLineEtiquetaSelectRow(ByVal NumOferta As String, ByVal WhsCode As String) As DataSet
        ' Fill manages the connection by itself. The explicit Close and Dispose after it only act
        ' on an already closed connection.
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()

        'Seteando propiedades
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        SqlCommandObj.CommandText = "sp_NORVALOR_DESGLOSE_LINE_IMPRIMIR_SelectRow"
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        ' Lines are filtered by offer and warehouse together. The result set keeps its default
        ' name "Table", so callers read it by index or by that name.
        SqlCommandObj.Parameters.Add("@NumOferta", SqlDbType.NVarChar).Value = NumOferta
        SqlCommandObj.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = WhsCode
        SqlDataAdapterObj.SelectCommand = SqlCommandObj
        ' There is no Try, so a database error reaches the caller as a SOAP fault rather than as a
        ' returned message, unlike the update methods.
        SqlDataAdapterObj.Fill(DataSetObj)
        SqlCommandObj.Connection.Close()
        SqlCommandObj.Connection.Dispose()

        Return DataSetObj
    End Function


    <WebMethod(Description:="Devuelve DataSet con los  datos de un Oferta de Venta a enviar a SAP para la orden de venta")> _
    Public Function GetDesloseToOredenPorIntegrarSAP() As DataSet
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()

        'Seteando propiedades
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        ' No argument is sent, so the procedure alone decides which offers come back.
        SqlCommandObj.CommandText = "NORVALOR_OFERTA_VENTA_HDR_Procesadas_PorEnviarASAP"
        SqlCommandObj.CommandType = CommandType.StoredProcedure

        SqlDataAdapterObj.SelectCommand = SqlCommandObj
        SqlDataAdapterObj.Fill(DataSetObj)
        SqlCommandObj.Connection.Close()
        SqlCommandObj.Connection.Dispose()

        Return DataSetObj
    End Function


    <WebMethod(Description:="Devuelve DataSet con los  datos de un Oferta de Venta a enviar a SAP para la orden de venta")> _
    Public Function GetObtenerDatosOfertaVentaEnvioSAPSelect(ByVal DocNum As String) As DataSet
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()

        'Seteando propiedades
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        SqlCommandObj.CommandText = "NORVALOR_OFERTA_VENTA_Envio_Sap_SelectRow"
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        ' DocNum is sent as text, and the result sets are returned as the procedure shapes them,
        ' without renamed tables.
        SqlCommandObj.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum
        SqlDataAdapterObj.SelectCommand = SqlCommandObj
        SqlDataAdapterObj.Fill(DataSetObj)
        SqlCommandObj.Connection.Close()
        SqlCommandObj.Connection.Dispose()

        'Retornando DataSet
        Return DataSetObj
    End Function

    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateOfertaVentaToOrdenVentaEnviadoASAP(ByVal Codigo As String, ByVal ItemCode As String) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        'Seteando objetos de la BD
        Try
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            SqlCommandObj.CommandText = "NORVALOR_SAP_OFERTA_OfertaVentaToOrdenVentaEnviadoSAP"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            SqlCommandObj.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            SqlCommandObj.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ItemCode
            SqlCommandObj.Connection.Open()
            ' Here success depends on the affected-row count. A Codigo and ItemCode pair matching
            ' no row gives UNSUCCESSFULL, and so does a count of -1 from a procedure that reports
            ' none.
            If SqlCommandObj.ExecuteNonQuery > 0 Then
                ' A Return inside Try still runs Finally, so the connection is disposed on every
                ' path out of this method.
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try
    End Function


    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateDesgloseLineEnviadoASAP(ByVal Codigo As String, ByVal ItemCode As String) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        'Seteando objetos de la BD
        Try
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            SqlCommandObj.CommandText = "NORVALOR_UPDATE_DesgloseLineEnviadoSAP"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            SqlCommandObj.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            SqlCommandObj.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ItemCode
            SqlCommandObj.Connection.Open()
            ' This follows the same result contract as UpdateOfertaVentaToOrdenVentaEnviadoASAP
            ' but calls a procedure on the Desglose lines; at least one affected row is needed for
            ' SUCCESSFULL.
            If SqlCommandObj.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try
    End Function

#End Region


#Region "MAESTROS"

    ''' <summary>
    ''' Devuelve DataSet con Proximo Numero del maestro de tipo Embalaje
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de tipo Embalaje")> _
    Public Function GetNextTipoEmbalajeNumber() As String
        ' The flow matches GetNextDesgloseNumber, with "000001" as the value when the first cell
        ' is DBNull.
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()
        Dim NextNum As String

        'Seteando objetos de la BD
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        SqlCommandObj.CommandText = "NORVALOR_POSGetNextTipoEmbalajeNumber"
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        SqlDataAdapterObj.SelectCommand = SqlCommandObj

        SqlDataAdapterObj.Fill(DataSetObj)

        ' As in GetNextDesgloseNumber, the row is read without checking counts, so a procedure
        ' that returns no row makes this method throw to the caller.
        If IsDBNull(DataSetObj.Tables(0).Rows(0).Item(0)) Then
            NextNum = "000001"
        Else
            NextNum = IncDecFunc(DataSetObj.Tables(0).Rows(0).Item(0), "SUMA")
        End If

        Return NextNum
    End Function

    ''' <summary>
    ''' Crear o actualiza un elemento de Tipo Emabalaje
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un tipo de despacho")> _
    Public Function CreateUpdateTipoEmbalaje(ByVal Codigo As String, _
                                                          ByVal NroId As String, _
                                                          ByVal TipoEmbalaje As String, _
                                                          ByVal Alto As Decimal, _
                                                          ByVal Ancho As Decimal, _
                                                          ByVal Largo As Decimal, _
                                                          ByVal FechaCreacion As Date, _
                                                          ByVal FechaModificacion As Date, _
                                                          ByVal Usuario As String, _
                                                          ByVal Disponible As Boolean) As String

        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Try

            'Seteando objetos de la BD
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj
            ' One procedure both inserts and updates, so the choice between them is made in the
            ' database from the values sent. This method sends the same ten parameters in either
            ' case.
            SqlCommandObj.CommandText = "NORVALOR_POS_InsertOrUpdateTipoEmbalaje"
            SqlCommandObj.CommandType = CommandType.StoredProcedure

            'Datos del Tipo de Embalaje
            SqlCommandObj.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            SqlCommandObj.Parameters.Add("@NroId", SqlDbType.NVarChar).Value = NroId
            SqlCommandObj.Parameters.Add("@TipoEmbalaje", SqlDbType.NVarChar).Value = TipoEmbalaje
            SqlCommandObj.Parameters.Add("@Alto", SqlDbType.Decimal).Value = Alto
            SqlCommandObj.Parameters.Add("@Ancho", SqlDbType.Decimal).Value = Ancho
            SqlCommandObj.Parameters.Add("@Largo", SqlDbType.Decimal).Value = Largo
            ' Both dates come from the caller and are sent as DateTime; neither is filled in from
            ' the server clock here.
            SqlCommandObj.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            SqlCommandObj.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            SqlCommandObj.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            ' Disponible is sent as a Bit, so True goes as 1 and False as 0.
            SqlCommandObj.Parameters.Add("@Disponible", SqlDbType.Bit).Value = Disponible

            SqlCommandObj.Connection.Open()
            ' The row count is ignored, so SUCCESSFULL only means that no exception was raised.
            SqlCommandObj.ExecuteNonQuery()
            SqlCommandObj.Connection.Close()
            SqlCommandObj.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Elimina un elemento del tipo de embalaje
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del tipo de Embalaje")> _
    Public Function DeleteTipoEmbalaje(ByVal Codigo As String) As String
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()

        Try



            'Seteando objetos de la BD
            SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SqlCommandObj.Connection = SqlConnectionObj

            SqlCommandObj.CommandText = "sp_NORVALOR_TIPOEMBALAJE_DeleteRow"
            SqlCommandObj.CommandType = CommandType.StoredProcedure
            ' The row is deleted by Codigo alone. A Codigo that matches nothing still reports
            ' SUCCESSFULL unless the procedure raises an error.
            SqlCommandObj.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            SqlCommandObj.Connection.Open()
            SqlCommandObj.ExecuteNonQuery()
            SqlCommandObj.Connection.Close()
            SqlCommandObj.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return ex.Message
        Finally
            SqlConnectionObj.Close()
            SqlConnectionObj.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Retorna los Datos para un Tipo Embalaje como parametro recibe el codigo
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra tipo despacho, recibe como parametro el codigo")> _
    Public Function GetTipoEmbalajeSelect(ByVal Codigo As String) As DataSet
        Dim SqlConnectionObj As New SqlConnection()
        Dim SqlCommandObj As New SqlCommand()
        Dim SqlDataAdapterObj As New SqlDataAdapter()
        Dim DataSetObj As New DataSet()

        'Seteando propiedades
        SqlConnectionObj.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCommandObj.Connection = SqlConnectionObj
        SqlCommandObj.CommandText = "sp_NORVALOR_TIPOEMBALAJE_SelectRow"
        SqlCommandObj.CommandType = CommandType.StoredProcedure
        ' The row is read by Codigo, the same key DeleteTipoEmbalaje uses; UpdateStatusTipoCaja
        ' keys on NroId instead. Both values are sent together to CreateUpdateTipoEmbalaje.
        SqlCommandObj.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        SqlDataAdapterObj.SelectCommand = SqlCommandObj
        ' There is no Try, so errors reach the caller as SOAP faults. The single result set keeps
        ' the default table name.
        SqlDataAdapterObj.Fill(DataSetObj)
        SqlCommandObj.Connection.Close()
        SqlCommandObj.Connection.Dispose()

        Return DataSetObj
    End Function

#End Region


End Class
