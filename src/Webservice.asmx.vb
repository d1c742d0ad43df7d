' Exposes SOAP web methods that read pending collections (cobros) and credit notes from the
' back-office SQL Server database through stored procedures, mark them as sent, and look up items
' and SAP branches. The list methods fill a new DataSet with whatever result sets their procedure
' returns, and the LINE variants narrow the query by register, opening and branch codes. The two
' Update methods run a marking procedure and report success as a status string instead of
' throwing. Each call builds its own connection from a class-level connection string, and the code
' enforces no order between reading a list and marking it sent.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System
Imports System.Data.OracleClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization

Partial Public Class Service1
    Inherits System.Web.Services.WebService



    '************************** WEBSERVICE ENVIAR COBROS Y NOTAS A SAP CREDITO*****************************


    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoCobrosPorEnviarSAP() As DataSet

        ' The connection is never opened here: SqlDataAdapter.Fill opens a closed connection
        ' itself and closes it again when it finishes.
        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstListaPorEnviarCobroSAP As New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmm.Connection = cn
        ' With no parameters, the procedure alone decides which rows are pending; each result set
        ' it returns becomes its own DataTable, named Table, Table1 and so on.
        cmm.CommandText = "sp_NORVALOR_COBROSSAP_PORENVIAR"
        cmm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmm
        da.Fill(dstListaPorEnviarCobroSAP)

        ' Fill has already closed the connection by this point, so these calls only release it; an
        ' exception from Fill skips them and reaches the SOAP caller as a fault.
        cmm.Connection.Close()
        cmm.Connection.Dispose()

        Return dstListaPorEnviarCobroSAP
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoCobrosPorEnviarSAPLINE(ByVal CodCaja As String, ByVal CodApertura As String, ByVal IdSucursal As String) As DataSet

        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstListaPorEnviarCobroSAP As New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmm.Connection = cn
        ' Same pattern as the parameterless list, but the procedure receives the register, opening
        ' and branch codes to narrow the rows.
        cmm.CommandText = "sp_NORVALOR_COBROSSAP_PORENVIAR_LINE"
        cmm.CommandType = CommandType.StoredProcedure

        cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmm.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal


        da.SelectCommand = cmm
        da.Fill(dstListaPorEnviarCobroSAP)

        cmm.Connection.Close()
        cmm.Connection.Dispose()

        Return dstListaPorEnviarCobroSAP
    End Function

    ''' <summary>
    ''' Reports the outcome as text rather than a boolean or fault, so callers must compare against
    ''' the exact strings returned below.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateCobroEnviadoASAP(ByVal Caja As String, ByVal Apertura As String, ByVal Sucursal As String) As String

        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmm.Connection = cn
            cmm.CommandText = "NORVALOR_UPDATE_CobroEnviadoSAP"
            cmm.CommandType = CommandType.StoredProcedure

            cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            cmm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
            cmm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = Sucursal


            cmm.Connection.Open()
            ' ExecuteNonQuery returns the rows affected; a procedure that suppresses row counts
            ' returns -1, which also lands in the UNSUCCESSFULL branch.
            Dim queryresult As Integer = cmm.ExecuteNonQuery()

            ' Any positive count means success, so marking one row or many gives the same answer,
            ' and matching zero rows gives UNSUCCESSFULL.
            If queryresult > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' A failure in opening the connection or running the procedure comes back as its
            ' message text, indistinguishable in type from the two status strings.
            Return ex.Message
        Finally
            ' Runs on every path, including the early Returns inside Try, so the connection is
            ' released whether the update succeeded, matched nothing or threw.
            cn.Dispose()
        End Try
    End Function


    <WebMethod(Description:="Devuelve DataSet con las  notas de credito a enviar a SAP, Recibe como Parametro el Id de Caja, La Fecha Inicio y Fecha Fin")> _
    Public Function GetListadoNotasCreditoPorEnviarSAP() As DataSet

        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstListaPorEnviarNotasCPSAP As New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmm.Connection = cn
        cmm.CommandText = "sp_NORVALOR_NOTACREDITOSAP_PORENVIAR"
        cmm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmm
        da.Fill(dstListaPorEnviarNotasCPSAP)

        cmm.Connection.Close()
        cmm.Connection.Dispose()

        Return dstListaPorEnviarNotasCPSAP
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
Public Function GetListadoNotasPorEnviarSAPLine(ByVal Caja As String, ByVal Apertura As String, ByVal IdSucursal As String) As DataSet

        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstListaPorEnviarNotasCPSAP As New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmm.Connection = cn
        cmm.CommandText = "sp_NORVALOR_NOTASCSAP_PORENVIAR_LINE"
        cmm.CommandType = CommandType.StoredProcedure

        cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmm.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = cmm
        da.Fill(dstListaPorEnviarNotasCPSAP)

        cmm.Connection.Close()
        cmm.Connection.Dispose()

        Return dstListaPorEnviarNotasCPSAP
    End Function


    ''' <summary>
    ''' Follows the same contract as UpdateCobroEnviadoASAP, calling the credit-note marking
    ''' procedure with the same three codes.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateNotasEnviadoASAPIntegrador(ByVal CodCaja As String, ByVal CodApertura As String, ByVal IdSucursal As String) As String

        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmm.Connection = cn
            ' The parameter names match those of the collection update, so a caller can pass the
            ' same register, opening and branch codes to both.
            cmm.CommandText = "NORVALOR_UpdateNotaEnviadoASAPCredito"
            cmm.CommandType = CommandType.StoredProcedure

            cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

            cmm.Connection.Open()
            Dim queryresult As Integer = cmm.ExecuteNonQuery()

            If queryresult > 0 Then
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

    '******************************** FIN del Webservice de Documentos Cobros y Notas Cerditos SAP ***********************


    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetVerificaDocumentosCompletosPorEnviarASAP(ByVal Caja As String, ByVal Apertura As String, ByVal IdSucursal As String) As DataSet

        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstVerificaDocP As New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmm.Connection = cn
        ' Returns whatever the validation procedure produces for the given register, opening and
        ' branch; this method does no checking of its own.
        cmm.CommandText = "sp_NORVALOR_RESUMENCIERRECAJA_ValidaDocCompletos"
        cmm.CommandType = CommandType.StoredProcedure

        cmm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmm.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = cmm
        da.Fill(dstVerificaDocP)

        cmm.Connection.Close()
        cmm.Connection.Dispose()

        Return dstVerificaDocP
    End Function

    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> _
    Public Function GetArticuloConsultaEntradaASAP(ByVal CodigoBarra As String) As DataSet
        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstArticulo As New DataSet

        Dim BarrasSAP As String

        ' The scanned code is first run through GetBarrasPOS; a non-empty answer replaces it
        ' before the item lookup.
        BarrasSAP = GetBarrasPOS(CodigoBarra)

        ' In Visual Basic, Nothing compares equal to the empty string, so a Nothing result also
        ' keeps the original code.
        If BarrasSAP <> "" Then
            CodigoBarra = BarrasSAP
        End If


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmm.Connection = cn
        cmm.CommandText = "sp_NORVALOR_SAP_ARTICULO_EntradaSAP_SelectRow"
        cmm.CommandType = CommandType.StoredProcedure

        cmm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodigoBarra

        da.SelectCommand = cmm
        da.Fill(dstArticulo)

        cmm.Connection.Close()
        cmm.Connection.Dispose()

        Return dstArticulo

    End Function

    <WebMethod(Description:="Devuelve la Sucursal de sap")> _
    Public Function GetSucursalesSAP(ByVal CodAlmacen As String) As DataSet
        Dim cn As New SqlConnection()
        Dim cmm As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim dstSucursales As New DataSet

        ' Builds a fixed five-column table named "0" that carries only a status row when the
        ' company connection fails.
        dstSucursales.Tables.Add("0")

        dstSucursales.Tables(0).Columns.Add("Caja", Type.GetType("System.String"))
        dstSucursales.Tables(0).Columns.Add("Z", Type.GetType("System.String"))
        dstSucursales.Tables(0).Columns.Add("Resultado", Type.GetType("System.String"))
        dstSucursales.Tables(0).Columns.Add("Descripcion", Type.GetType("System.String"))
        dstSucursales.Tables(0).Columns.Add("Serial", Type.GetType("System.String"))

        Try
            ' The result is stored in the class-level conecta field rather than a local, so its
            ' value outlives this call.
            conecta = ConnectToCompany()

            If conecta = False Then
                ' On a failed connection the method returns at once with a single row whose
                ' Resultado is -1, and the SQL query below never runs.
                dstSucursales.Tables(0).Rows.Add("CAJA", "Z", "-1", "Error conectando a la compañia", "SERIAL")

                Return dstSucursales

            End If


        Catch ex As Exception

        End Try

        ' This query goes to a different database from the stored procedures above, using the SAP
        ' connection string.
        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmm.Connection = cn
        ' Lists each distinct branch id and name for the given warehouse code; the WHERE clause on
        ' Owhs drops rows where the left join found no warehouse.
        cmm.CommandText = "Select Distinct Owhs.BPLid, BPLName " & _
                    "From Oitw " & _
                    "Left Join Owhs On Owhs.WhsCode = Oitw.WhsCode " & _
                    "Left Join Obpl On Obpl.BPLId = Owhs.BPLid " & _
                    "where Owhs.WhsCode = @CodAlmacen " & _
                    "order by Owhs.BPLid"
        cmm.CommandType = CommandType.Text

        ' A Nothing warehouse code is sent as an empty string, so the query matches only
        ' warehouses whose code is empty rather than failing.
        cmm.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = If(CodAlmacen, String.Empty)

        da.SelectCommand = cmm
        ' Fill with no table name writes into a new table named "Table", so the branch rows sit
        ' beside the still-empty table "0" rather than inside it.
        da.Fill(dstSucursales)

        ' The name becomes the root element when the DataSet is serialized as XML in the SOAP
        ' response.
        dstSucursales.DataSetName = "Sucursales"
        cmm.Connection.Close()
        cmm.Connection.Dispose()
        Return dstSucursales
    End Function

End Class
