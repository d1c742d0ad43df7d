Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Web
Imports System.Drawing.Imaging
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "RECIBO DE COBRO STAND ALONE"
    <WebMethod(Description:="Devuelve Dataset con las Recibo de Cobro por integrar al servidor central")>
    Public Function GetReciboCobroHDRStandAlone() As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBROHDR_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de ReciboCobro")>
    Public Function GetTablasReciboCobroByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBRO_SelectRowStandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd

        da.Fill(ds)

        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetReciboCobroExisteStandAlone(ByVal NumDoc As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBROHDR_Existe_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NumDoc
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If Not ds.Tables.Count = 0 Then
            If Not ds.Tables(0).Rows.Count = 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    <WebMethod(Description:="Actualiza el status de envio del registro del Recibo de Cobro")>
    Public Function UpdateReciboCobroEnviadoStandAlone(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdateReciboCobroEnviadoStandAlone"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NroRecibo", SqlDbType.NVarChar).Value = NumDoc
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Connection.Open()

            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Close()
            conn.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")>
    Public Function CreateUpdateReciboCobroTransStandAlone(ByVal Recibo As DataSet) As String

        Dim Tabla As String
        Dim connOracle As New SqlConnection
        Dim tranOracle As SqlTransaction = Nothing

        Try

            Dim cmdOracle As New SqlCommand

            connOracle.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Tabla = "RECIBOCOBROHDR"
            cmdOracle.Connection = connOracle
            cmdOracle.Connection.Open()
            tranOracle = connOracle.BeginTransaction()
            cmdOracle.Transaction = tranOracle

            cmdOracle.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@Fecha", SqlDbType.Date)
            cmdOracle.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmdOracle.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmdOracle.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmdOracle.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmdOracle.Parameters.Add("@Hora", SqlDbType.Time)

            cmdOracle.Parameters("@NroRecibo").Value = Recibo.Tables(0).Rows(0).Item("NroRecibo")
            cmdOracle.Parameters("@CodCliente").Value = Recibo.Tables(0).Rows(0).Item("CodCliente")
            cmdOracle.Parameters("@NomCliente").Value = Recibo.Tables(0).Rows(0).Item("NomCliente")
            cmdOracle.Parameters("@TotalDeuda").Value = Recibo.Tables(0).Rows(0).Item("TotalDeuda")
            cmdOracle.Parameters("@TotalAbonado").Value = Recibo.Tables(0).Rows(0).Item("TotalAbonado")
            cmdOracle.Parameters("@MontoSinAplicar").Value = Recibo.Tables(0).Rows(0).Item("MontoSinAplicar")
            cmdOracle.Parameters("@TotalDeudaUSD").Value = Recibo.Tables(0).Rows(0).Item("TotalDeudaUSD")
            cmdOracle.Parameters("@TotalAbonadoUSD").Value = Recibo.Tables(0).Rows(0).Item("TotalAbonadoUSD")
            cmdOracle.Parameters("@MontoSinAplicarUSD").Value = Recibo.Tables(0).Rows(0).Item("MontoSinAplicarUSD")
            cmdOracle.Parameters("@Fecha").Value = Recibo.Tables(0).Rows(0).Item("Fecha")
            cmdOracle.Parameters("@CodCaja").Value = Recibo.Tables(0).Rows(0).Item("CodCaja")
            cmdOracle.Parameters("@NomCaja").Value = Recibo.Tables(0).Rows(0).Item("NomCaja")
            cmdOracle.Parameters("@EnviadoASAP").Value = Recibo.Tables(0).Rows(0).Item("EnviadoASAP")
            cmdOracle.Parameters("@CodApertura").Value = Recibo.Tables(0).Rows(0).Item("CodApertura")
            cmdOracle.Parameters("@NomVendedorPOS").Value = Recibo.Tables(0).Rows(0).Item("NomVendedorPOS")
            cmdOracle.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cmdOracle.Parameters("@Anulado").Value = Recibo.Tables(0).Rows(0).Item("Anulado")
            cmdOracle.Parameters("@TasaUsd").Value = Recibo.Tables(0).Rows(0).Item("TasaUsd")
            cmdOracle.Parameters("@TasaEUR").Value = Recibo.Tables(0).Rows(0).Item("TasaEUR")
            cmdOracle.Parameters("@TasaCOP").Value = Recibo.Tables(0).Rows(0).Item("TasaCOP")
            cmdOracle.Parameters("@FechaCreacion").Value = Recibo.Tables(0).Rows(0).Item("FechaCreacion")
            cmdOracle.Parameters("@FechaModificacion").Value = Recibo.Tables(0).Rows(0).Item("FechaModificacion")
            cmdOracle.Parameters("@Hora").Value = Recibo.Tables(0).Rows(0).Item("Hora")

            cmdOracle.CommandType = CommandType.StoredProcedure
            cmdOracle.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROHDR_STANDALONE"
            cmdOracle.ExecuteNonQuery()
            cmdOracle.Parameters.Clear()

            cmdOracle.Parameters.Add("@NroRecibo", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@TotalDeuda", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TotalAbonado", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TotalDeudaUSD", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TotalAbonadoUSD", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@Fecha", SqlDbType.Date)
            cmdOracle.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmdOracle.Parameters.Add("@CodCajaFactura", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@CodAperturaFactura", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmdOracle.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmdOracle.Parameters.Add("@TasaUsd", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmdOracle.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmdOracle.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmdOracle.Parameters.Add("@Hora", SqlDbType.Time)
            cmdOracle.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            Dim x As Integer

            Tabla = "RECIBOCOBROLINE"
            cmdOracle.CommandText = "NORVALOR_INSERTAR_RECIBOCOBROLINE_STANDALONE"

            For x = 0 To Recibo.Tables(1).Rows.Count - 1

                cmdOracle.Parameters("@NroRecibo").Value = Recibo.Tables(1).Rows(x).Item("NroRecibo")
                cmdOracle.Parameters("@NFactura").Value = Recibo.Tables(1).Rows(x).Item("NFactura")
                cmdOracle.Parameters("@NroCobro").Value = Recibo.Tables(1).Rows(x).Item("NroCobro")
                cmdOracle.Parameters("@RefFactCredito").Value = Recibo.Tables(1).Rows(x).Item("RefFactCredito")
                cmdOracle.Parameters("@TotalDeuda").Value = Recibo.Tables(1).Rows(x).Item("TotalDeuda")
                cmdOracle.Parameters("@TotalAbonado").Value = Recibo.Tables(1).Rows(x).Item("TotalAbonado")
                cmdOracle.Parameters("@MontoSinAplicar").Value = Recibo.Tables(1).Rows(x).Item("MontoSinAplicar")
                cmdOracle.Parameters("@TotalDeudaUSD").Value = Recibo.Tables(1).Rows(x).Item("TotalDeudaUSD")
                cmdOracle.Parameters("@TotalAbonadoUSD").Value = Recibo.Tables(1).Rows(x).Item("TotalAbonadoUSD")
                cmdOracle.Parameters("@MontoSinAplicarUSD").Value = Recibo.Tables(1).Rows(x).Item("MontoSinAplicarUSD")
                cmdOracle.Parameters("@Fecha").Value = Recibo.Tables(1).Rows(x).Item("Fecha")
                cmdOracle.Parameters("@CodCaja").Value = Recibo.Tables(1).Rows(x).Item("CodCaja")
                cmdOracle.Parameters("@NomCaja").Value = Recibo.Tables(1).Rows(x).Item("NomCaja")
                cmdOracle.Parameters("@CodApertura").Value = Recibo.Tables(1).Rows(x).Item("CodApertura")
                cmdOracle.Parameters("@FechaFactura").Value = Recibo.Tables(1).Rows(x).Item("FechaFactura")
                cmdOracle.Parameters("@CodCajaFactura").Value = Recibo.Tables(1).Rows(x).Item("CodCajaFactura")
                cmdOracle.Parameters("@CodAperturaFactura").Value = Recibo.Tables(1).Rows(x).Item("CodAperturaFactura")
                cmdOracle.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(1).Rows(x).Item("CodigoVendedorPOS")
                cmdOracle.Parameters("@Anulado").Value = Recibo.Tables(1).Rows(x).Item("Anulado")
                cmdOracle.Parameters("@TasaUsd").Value = Recibo.Tables(1).Rows(x).Item("TasaUsd")
                cmdOracle.Parameters("@TasaEUR").Value = Recibo.Tables(1).Rows(x).Item("TasaEUR")
                cmdOracle.Parameters("@TasaCOP").Value = Recibo.Tables(1).Rows(x).Item("TasaCOP")
                cmdOracle.Parameters("@FechaCreacion").Value = Recibo.Tables(1).Rows(x).Item("FechaCreacion")
                cmdOracle.Parameters("@FechaModificacion").Value = Recibo.Tables(1).Rows(x).Item("FechaModificacion")
                cmdOracle.Parameters("@Hora").Value = Recibo.Tables(1).Rows(x).Item("Hora")
                cmdOracle.Parameters("@NumFactFiscal").Value = Recibo.Tables(1).Rows(x).Item("NumFactFiscal")

                cmdOracle.ExecuteNonQuery()
            Next

            cmdOracle.Parameters.Clear()
            tranOracle.Commit()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Dim msgError As String = Err.Description & " " & Tabla
            If tranOracle IsNot Nothing AndAlso tranOracle.Connection IsNot Nothing Then tranOracle.Rollback()
            Throw New Exception(msgError)

        Finally
            connOracle.Close()
            connOracle.Dispose()
        End Try

    End Function
#End Region

#Region "PASE A BOVEDA STAND ALONE"
    <WebMethod(Description:="Devuelve Dataset con las Pase a Boveda por integrar al servidor central")>
    Public Function GetPaseBovedaHDRStandAlone() As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_BOVEDAHDR_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Boveda")>
    Public Function GetTablasPaseBovedaByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_BOVEDA_SelectRowStandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd

        da.Fill(ds)

        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetPaseBovedaExisteStandAlone(ByVal NumDoc As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_BOVEDAHDR_Existe_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NumDoc
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If Not ds.Tables.Count = 0 Then
            If Not ds.Tables(0).Rows.Count = 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    <WebMethod(Description:="Actualiza el status de envio del registro del Pase a Boveda")>
    Public Function UpdatePaseBovedaEnviadoStandAlone(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand

        Try

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdatePaseBovedaEnviadoStandAlone"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NroPase", SqlDbType.NVarChar).Value = NumDoc
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Connection.Open()

            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            conn.Close()
            conn.Dispose()
        End Try


    End Function

#End Region

End Class
