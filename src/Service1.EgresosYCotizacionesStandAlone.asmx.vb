Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Drawing
Imports System.Drawing.Imaging
Imports WSPOS.POSWS

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "ARQUEO CAJA EGRESOS STAND ALONE"
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")> _
Public Function GetArqueoEgresosExisteStandAlone(ByVal CodApertura As String, ByVal CodCaja As String, ByVal CodEgreso As Integer) As Boolean
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        ' No Open call comes before the fill. SqlDataAdapter.Fill opens a closed connection itself
        ' and closes it again when done, so the Close and Dispose that follow only release the
        ' object.
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "sp_NORVALOR_ARQUEOCAJA_EGRESOS_Existe_StandAlone"
        cms.CommandType = CommandType.StoredProcedure
        cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cms.Parameters.Add("@CodEgreso", SqlDbType.Int).Value = CodEgreso


        da.SelectCommand = cms
        da.Fill(ds)
        cms.Connection.Close()
        cms.Connection.Dispose()
        ' Handles two cases: the procedure yields no result set at all, or its first set is empty.
        ' Either one returns False, for example a lookup of CodEgreso 5 that matches nothing.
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
    ''' Writes one cash-count outflow record from the first row of the first table in DatosArqueo.
    ''' It passes sixteen columns to a stored procedure and returns "SUCCESSFULL" or the error text.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function InsertOrUpdate_NORVALOR_ArqueoCajaEgresosStandAlone(ByVal DatosArqueo As DataSet) As String
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "sp_NORVALOR_ARQUEOCAJA_EGRESOS_InsertOrUpdate_StandAlone"
            cms.CommandType = CommandType.StoredProcedure
            ' Every value comes from Tables(0).Rows(0). An empty dataset or a missing column
            ' throws here, and the caller gets the error text instead of "SUCCESSFULL". Any
            ' further rows are ignored.
            cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("CodApertura")
            cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("CodCaja")
            cms.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cms.Parameters.Add("@Orden", SqlDbType.Int).Value = DatosArqueo.Tables(0).Rows(0).Item("Orden")
            cms.Parameters.Add("@CodEgreso", SqlDbType.Int).Value = DatosArqueo.Tables(0).Rows(0).Item("CodEgreso")
            cms.Parameters.Add("@CodTipoEgreso", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("CodTipoEgreso")
            cms.Parameters.Add("@TipoEgreso", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("TipoEgreso")
            ' Monto and the three rate parameters are declared Decimal with no precision or scale,
            ' so the values are passed as they are read from the row.
            cms.Parameters.Add("@Monto", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0).Item("Monto")
            cms.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("Id_Usuario")
            cms.Parameters.Add("@NombreUsuario", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("NombreUsuario")
            cms.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("Comentario")
            cms.Parameters.Add("@CorteX", SqlDbType.Bit).Value = DatosArqueo.Tables(0).Rows(0).Item("CorteX")
            cms.Parameters.Add("@NCorteX", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0).Item("NCorteX")
            cms.Parameters.Add("@TasaUSD", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0).Item("TasaUSD")
            cms.Parameters.Add("@TasaEUR", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0).Item("TasaEUR")
            cms.Parameters.Add("@TasaCOP", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0).Item("TasaCOP")

            ' The row count from ExecuteNonQuery is discarded. Reaching the next line counts as
            ' success even when the procedure changed nothing.
            cms.Connection.Open()
            cms.ExecuteNonQuery()

            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Err.Description holds the message of the exception just caught, so this returns the
            ' same text as ex.Message.
            Return Err.Description
        Finally
            ' Runs on success and on failure alike, so the connection is released whichever Return
            ' was taken.
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates one outflow record, identified by opening, register and outflow number, through a
    ''' stored procedure. The result string tells whether any row was affected.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateArqueoCajaEgresosEnviadoStandAlone(ByVal CodApertura As String, ByVal CodCaja As String, ByVal CodEgreso As Integer) As String
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_UpdateARQUEOCAJA_EGRESOS_EnviadoStandAlone"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cms.Parameters.Add("@CodEgreso", SqlDbType.Int).Value = CodEgreso

            cms.Connection.Open()
            ' More than zero affected rows gives "SUCCESSFULL" and zero gives "UNSUCCESSFULL". A
            ' procedure that suppresses row counts makes ExecuteNonQuery return -1, which also
            ' lands in the second branch.
            If cms.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors come back as message text rather than as a fault. Callers must compare the
            ' result with "SUCCESSFULL" to tell the cases apart.
            Return ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try
    End Function
#End Region


#Region "COTIZACIONES STAND ALONE"

    ''' <summary>
    ''' Returns every result set of the quotation header procedure unchanged, with default table
    ''' names. No parameters are sent, so which rows come back is decided entirely inside the
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las Cotizaciones por integrar al servidor central")> _
    Public Function GetCotizacionHDRStandAlone() As DataSet
        'Creamos los objetos necesarios
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Dim cms1 As New Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()


        'Se llena el DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "sp_NORVALOR_COTIZACIONHDR_StandAlone"
        cms.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cms
        ' Fill opens and closes the connection on its own. The second command declared above is
        ' never attached or executed.
        da.Fill(ds)

        cms.Connection.Close()
        cms.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Loads one quotation by document number, register and opening. It expects the procedure to
    ''' return the header first and the lines second.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Cotizaciones")> _
    Public Function GetTablasCotizacionesByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        'Creamos los objetos necesarios
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Dim cms1 As New Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()


        'Se llena el DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "sp_NORVALOR_COTIZACION_SelectRowStandAlone"
        cms.CommandType = CommandType.StoredProcedure
        cms.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura


        da.SelectCommand = cms
        da.Fill(ds)
        ' Renaming the first two tables to HDR and LINE lets callers address them by name. If the
        ' procedure returns fewer than two result sets, indexing Tables(1) throws and no dataset
        ' is returned.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cms.Connection.Close()
        cms.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Same existence test as for outflows, here keyed by document number, register and opening:
    ''' any returned row means True.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetCotizacionesExisteStandAlone(ByVal Factura As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cms.Connection = cn
        cms.CommandText = "sp_NORVALOR_COTIZACIONHDR_Existe_StandAlone"
        cms.CommandType = CommandType.StoredProcedure
        cms.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = Factura
        cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura


        da.SelectCommand = cms
        da.Fill(ds)
        cms.Connection.Close()
        cms.Connection.Dispose()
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
    ''' Deletes the lines of one quotation and reports True only when at least one row was removed.
    ''' </summary>
    <WebMethod(Description:="Borra las lineas documento")>
    Public Function DeleteCotizacionesLineStandAlone(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As Boolean
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "sp_NORVALOR_COTIZACIONLINE_DeleteRows_StandAlone"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumDoc
            cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            cms.Connection.Open()
            ' A document with no lines affects 0 rows and so returns False, the same answer as a
            ' database error. False alone does not show which of the two happened.
            If cms.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception, including a failed connection, is swallowed and reported as False.
            Return False
        Finally
            cn.Close()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Updates one quotation, identified by document number, register and opening, through a stored
    ''' procedure. It uses the same result strings as the outflow update.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro de la factura")> _
    Public Function UpdateCotizacionEnviadoStandAlone(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim cn As New Data.SqlClient.SqlConnection()
        Dim cms As New Data.SqlClient.SqlCommand
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cms.Connection = cn
            cms.CommandText = "NORVALOR_UpdateCOTIZACION_EnviadoStandAlone"
            cms.CommandType = CommandType.StoredProcedure
            cms.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cms.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cms.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            cms.Connection.Open()
            ' A run with no error that touches no row returns "UNSUCCESSFULL", while an exception
            ' returns its message. Three distinct outcomes therefore share one string result.
            If cms.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try
    End Function
#End Region

End Class
