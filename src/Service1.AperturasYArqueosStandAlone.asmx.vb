Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Math
Imports Newtonsoft.Json
Imports System.Data.OracleClient
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Data.Odbc
Imports System.Xml.Serialization
Imports System.Web.UI

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Checks whether a record exists for the opening and register pair: True when the procedure
    ''' returns at least one row, False when it returns none or no result set at all.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetAperturaExisteStandAlone(ByVal CodApertura As String, ByVal Caja As String) As Boolean
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim daSQL As New SqlDataAdapter
        Dim dsDatos As New DataSet
        conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdSQL.Connection = conSQL
        cmdSQL.CommandText = "sp_NORVALOR_APERTURACAJA_Existe_StandAlone"
        cmdSQL.CommandType = CommandType.StoredProcedure
        cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        daSQL.SelectCommand = cmdSQL
        daSQL.Fill(dsDatos)
        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()
        ' VB evaluates "> 0 = True" left to right as (Count > 0) = True, so the test is the same
        ' as Count > 0.
        If dsDatos.Tables.Count > 0 = True Then
            If dsDatos.Tables(0).Rows.Count > 0 = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Inserts or updates one opening record from the first row of the first table in
    ''' DatosApertura; any further rows are ignored. Every parameter is read by column name, so a
    ''' column absent from the table raises an ArgumentException, which the handler returns as text.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function InsertOrUpdate_AperturaCajaStandAlone(ByVal DatosApertura As DataSet) As String
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Try
            conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdSQL.Connection = conSQL
            cmdSQL.CommandText = "sp_NORVALOR_APERTURACAJA_InsertOrUpdate_StandAlone"
            cmdSQL.CommandType = CommandType.StoredProcedure
            ' A DBNull cell passes through as a database NULL. Values are converted to the
            ' declared SqlDbType only when the command runs, so a cell that cannot be converted,
            ' such as text in a Decimal column, fails at ExecuteNonQuery and comes back as the
            ' error message.
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("CodApertura")
            cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("CodCaja")
            cmdSQL.Parameters.Add("@NomCaja", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("NomCaja")
            cmdSQL.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("Departamento")
            cmdSQL.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("MontoApertura")
            ' SqlDbType.Date keeps only the date part, so any time of day in FechaApertura,
            ' FechaCreacion and FechaModificacion is dropped. The arqueo upsert sends its dates as
            ' DateTime and keeps the time.
            cmdSQL.Parameters.Add("@FechaApertura", SqlDbType.Date).Value = DatosApertura.Tables(0).Rows(0)("FechaApertura")
            cmdSQL.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("CodigoVendedor")
            cmdSQL.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("NombreVendedor")
            cmdSQL.Parameters.Add("@NCierre", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("NCierre")
            cmdSQL.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("Comentario")
            cmdSQL.Parameters.Add("@TotalEfectivo", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalEfectivo")
            cmdSQL.Parameters.Add("@TotalCheque", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalCheque")
            cmdSQL.Parameters.Add("@TotalTDebito", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTDebito")
            cmdSQL.Parameters.Add("@TotalTCredito", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTCredito")
            cmdSQL.Parameters.Add("@TotalTAlimentacion", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTAlimentacion")
            cmdSQL.Parameters.Add("@TotalNCredito", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalNCredito")
            cmdSQL.Parameters.Add("@TotalVales", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalVales")
            cmdSQL.Parameters.Add("@TotalRetiros", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalRetiros")
            cmdSQL.Parameters.Add("@TotalEfectivoContabilizado", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalEfectivoContabilizado")
            cmdSQL.Parameters.Add("@TotalTrans", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTrans")
            ' Bit parameters take the Boolean cells as they are, so True is stored as 1 and False
            ' as 0.
            cmdSQL.Parameters.Add("@UsuarioConectado", SqlDbType.Bit).Value = DatosApertura.Tables(0).Rows(0)("UsuarioConectado")
            cmdSQL.Parameters.Add("@Cerrado", SqlDbType.Bit).Value = DatosApertura.Tables(0).Rows(0)("Cerrado")
            cmdSQL.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DatosApertura.Tables(0).Rows(0)("FechaCreacion")
            cmdSQL.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DatosApertura.Tables(0).Rows(0)("FechaModificacion")
            cmdSQL.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = DatosApertura.Tables(0).Rows(0)("Usuario")
            cmdSQL.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalPagoNotaCredito")

            ' The currency and payment-channel totals from here down are passed the same way as
            ' the earlier totals. Adding one means adding the column to the DataSet, a parameter
            ' here, and a matching parameter in the procedure, since SQL Server rejects a
            ' parameter the procedure does not declare.
            cmdSQL.Parameters.Add("@TotalDolares", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalDolares")
            cmdSQL.Parameters.Add("@TotalTransferenciaUSD", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTransferenciaUSD")
            cmdSQL.Parameters.Add("@TotalTarjetaUSD", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTarjetaUSD")
            cmdSQL.Parameters.Add("@TotalEuros", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalEuros")
            cmdSQL.Parameters.Add("@TotalTransferenciaEuros", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTransferenciaEuros")
            cmdSQL.Parameters.Add("@TotalTarjetaEuros", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTarjetaEuros")
            cmdSQL.Parameters.Add("@TotalPesos", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalPesos")
            cmdSQL.Parameters.Add("@TotalTransferenciaPesos", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTransferenciaPesos")
            cmdSQL.Parameters.Add("@TotalTarjetaPesos", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalTarjetaPesos")
            cmdSQL.Parameters.Add("@VueltoEfectivoUSD", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("VueltoEfectivoUSD")
            cmdSQL.Parameters.Add("@VueltoEfectivoEUR", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("VueltoEfectivoEUR")
            cmdSQL.Parameters.Add("@VueltoEfectivoCOP", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("VueltoEfectivoCOP")
            cmdSQL.Parameters.Add("@PaseaBoveda", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("PaseaBoveda")
            cmdSQL.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalMerchant")
            cmdSQL.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalMegaSoft")
            cmdSQL.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = DatosApertura.Tables(0).Rows(0)("TotalPagoMovil")

            ' The connection opens only after every parameter has been built, so a column absent
            ' from the table fails before any database round trip.
            cmdSQL.Connection.Open()
            cmdSQL.ExecuteNonQuery()
            ' "SUCCESSFULL" is returned whenever ExecuteNonQuery does not throw, whatever the
            ' affected row count.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Err.Description holds the message of the caught exception, so this returns the same
            ' text ex.Message would.
            Return Err.Description
        Finally
            ' Finally runs after either Return, so the connection is closed on success and on
            ' error alike. Closing a connection that never opened does nothing.
            conSQL.Close()
            conSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the update for the register and opening pair and returns "SUCCESSFULL" only when at
    ''' least one row was affected. Zero rows, or -1 from a procedure using SET NOCOUNT ON, give
    ''' "UNSUCCESSFULL", and exceptions come back as their message.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateAperturaCajaEnviadoStandAlone(ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Try
            conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdSQL.Connection = conSQL
            cmdSQL.CommandText = "NORVALOR_UpdateAperturaCajaEnviadoStandAlone"
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmdSQL.Connection.Open()
            If cmdSQL.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            conSQL.Close()
            conSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns every row the parameterless arqueo procedure selects. No filter is sent, so the
    ''' procedure alone decides which rows come back. Fill opens and closes the connection itself.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetArqueoStandAlone() As DataSet
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim cmdSQL2 As New SqlCommand
        Dim daSQL As New SqlDataAdapter
        Dim dsDatos As New DataSet
        conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdSQL.Connection = conSQL
        cmdSQL.CommandText = "sp_NORVALOR_ARQUEOCAJA_SelectRow_StandAlone"
        cmdSQL.CommandType = CommandType.StoredProcedure
        daSQL.SelectCommand = cmdSQL
        daSQL.Fill(dsDatos)
        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()
        Return dsDatos
    End Function

    ''' <summary>
    ''' Same existence test as GetAperturaExisteStandAlone, keyed on the opening code alone.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetArqueoExisteStandAlone(ByVal CodApertura As String) As Boolean
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim daSQL As New SqlDataAdapter
        Dim dsDatos As New DataSet
        conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdSQL.Connection = conSQL
        cmdSQL.CommandText = "sp_NORVALOR_ARQUEOCAJA_Existe_StandAlone"
        cmdSQL.CommandType = CommandType.StoredProcedure
        cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        daSQL.SelectCommand = cmdSQL
        daSQL.Fill(dsDatos)
        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()
        If dsDatos.Tables.Count > 0 = True Then
            If dsDatos.Tables(0).Rows.Count > 0 = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Inserts or updates one arqueo record from the first row of the first table in DatosArqueo.
    ''' It follows the same column-name, DBNull and error-text rules as
    ''' InsertOrUpdate_AperturaCajaStandAlone.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function InsertOrUpdate_NORVALOR_ArqueoCajaStandAlone(ByVal DatosArqueo As DataSet) As String
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Try
            conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdSQL.Connection = conSQL
            cmdSQL.CommandText = "sp_NORVALOR_ARQUEOCAJA_InsertOrUpdate_StandAlone"
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("CodApertura")
            cmdSQL.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("CodigoVendedorSAP")
            cmdSQL.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("NombreVendedorSAP")
            cmdSQL.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("CodigoVendedorPOS")
            cmdSQL.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("NombreVendedorPOS")
            cmdSQL.Parameters.Add("@Orden", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("Orden")
            ' Arqueo, UsuarioConectado and Contabilizado are sent as Bit, so Boolean cells map to
            ' 1 and 0 and a DBNull sends NULL.
            cmdSQL.Parameters.Add("@Arqueo", SqlDbType.Bit).Value = DatosArqueo.Tables(0).Rows(0)("Arqueo")
            ' The date fields in this method are DateTime and keep the time of day, unlike the
            ' opening upsert, which sends Date.
            cmdSQL.Parameters.Add("@FechaHoraArqueo", SqlDbType.DateTime).Value = DatosArqueo.Tables(0).Rows(0)("FechaHoraArqueo")
            cmdSQL.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("MontoApertura")
            cmdSQL.Parameters.Add("@TotalEfectivo", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalEfectivo")
            cmdSQL.Parameters.Add("@TotalCheque", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalCheque")
            cmdSQL.Parameters.Add("@TotalTDebito", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTDebito")
            cmdSQL.Parameters.Add("@TotalTCredito", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTCredito")
            cmdSQL.Parameters.Add("@TotalTAlimentacion", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTAlimentacion")
            cmdSQL.Parameters.Add("@TotalNCredito", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalNCredito")
            cmdSQL.Parameters.Add("@TotalVales", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalVales")
            cmdSQL.Parameters.Add("@TotalRetiros", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalRetiros")
            cmdSQL.Parameters.Add("@TotalEfectivoContabilizado", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalEfectivoContabilizado")
            cmdSQL.Parameters.Add("@TotalTrans", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTrans")
            cmdSQL.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("Comentario")
            cmdSQL.Parameters.Add("@UsuarioConectado", SqlDbType.Bit).Value = DatosArqueo.Tables(0).Rows(0)("UsuarioConectado")
            cmdSQL.Parameters.Add("@Contabilizado", SqlDbType.Bit).Value = DatosArqueo.Tables(0).Rows(0)("Contabilizado")
            cmdSQL.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DatosArqueo.Tables(0).Rows(0)("FechaCreacion")
            cmdSQL.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DatosArqueo.Tables(0).Rows(0)("FechaModificacion")
            cmdSQL.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = DatosArqueo.Tables(0).Rows(0)("Usuario")
            cmdSQL.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalPagoNotaCredito")

            cmdSQL.Parameters.Add("@TotalDolares", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalDolares")
            cmdSQL.Parameters.Add("@TotalTransferenciaUSD", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTransferenciaUSD")
            cmdSQL.Parameters.Add("@TotalTarjetaUSD", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTarjetaUSD")
            cmdSQL.Parameters.Add("@TotalEuros", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalEuros")
            cmdSQL.Parameters.Add("@TotalTransferenciaEuros", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTransferenciaEuros")
            cmdSQL.Parameters.Add("@TotalTarjetaEuros", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTarjetaEuros")
            cmdSQL.Parameters.Add("@TotalPesos", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalPesos")
            cmdSQL.Parameters.Add("@TotalTransferenciaPesos", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTransferenciaPesos")
            cmdSQL.Parameters.Add("@TotalTarjetaPesos", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalTarjetaPesos")
            cmdSQL.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalPagoMovil")
            cmdSQL.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalMegaSoft")
            cmdSQL.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = DatosArqueo.Tables(0).Rows(0)("TotalMerchant")
            ' As in the opening upsert, the connection opens only after all parameters are built.
            ' The Finally below closes it on every path.
            cmdSQL.Connection.Open()
            cmdSQL.ExecuteNonQuery()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Returns the caught exception's message instead of throwing, so callers must treat
            ' any string other than "SUCCESSFULL" as a failure.
            Return Err.Description
        Finally
            conSQL.Close()
            conSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates by opening code alone and uses the same outcome strings as
    ''' UpdateAperturaCajaEnviadoStandAlone, including the -1 case under SET NOCOUNT ON.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateArqueoCajaEnviadoStandAlone(ByVal CodApertura As String) As String
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Try
            conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmdSQL.Connection = conSQL
            cmdSQL.CommandText = "NORVALOR_UpdateARQUEOCAJA_EnviadoStandAlone"
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmdSQL.Connection.Open()
            If cmdSQL.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            conSQL.Close()
            conSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read like GetArqueoStandAlone, but it calls the egresos procedure. Fill opens
    ''' and closes the connection itself.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetArqueoEgresosStandAlone() As DataSet
        Dim conSQL As New SqlConnection
        Dim cmdSQL As New SqlCommand
        Dim cmdSQL2 As New SqlCommand
        Dim daSQL As New SqlDataAdapter
        Dim dsDatos As New DataSet
        conSQL.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmdSQL.Connection = conSQL
        cmdSQL.CommandText = "sp_NORVALOR_ARQUEOCAJA_EGRESOS_SelectRow_StandAlone"
        cmdSQL.CommandType = CommandType.StoredProcedure
        daSQL.SelectCommand = cmdSQL
        daSQL.Fill(dsDatos)
        cmdSQL.Connection.Close()
        cmdSQL.Connection.Dispose()
        Return dsDatos
    End Function

End Class
