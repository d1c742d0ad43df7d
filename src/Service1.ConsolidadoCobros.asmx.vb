Option Strict On

Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Gets"
    '---------------Consolidado-------------

    '-----------Cobros-------------
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Facturas")>
    Public Function GetTablaCobrosHDRConsolidado() As DataSet
        ' Returns the collection header rows from the consolidation procedure in default-named
        ' tables. Each row's number, box and opening codes are the keys taken by
        ' GetTablaCobrosByCodigoConsolidado and UpdateCobroEnviadoASAPConsolidado.
        Dim Conexion As New SqlConnection
        Dim Comando As New SqlCommand
        Dim Comando2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_COBRO_HDR_CONSOLIDADO"
        Comando.CommandType = CommandType.StoredProcedure

        da.SelectCommand = Comando
        ' Fill opens the connection for the query and closes it when it finishes; the Close and
        ' Dispose that follow release it.
        da.Fill(ds)

        Comando.Connection.Close()
        Comando.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Fetches one collection by number, box and opening code and names the first two result sets
    ''' HDR and LINE. This is the header-then-lines order that CreateUpdateCobroConsolidado reads by
    ''' position as Tables(0) and Tables(1).
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Facturas")>
    Public Function GetTablaCobrosByCodigoConsolidado(ByVal NDocumento As String,
                                         ByVal CodCaja As String,
                                         ByVal CodApertura As String) As DataSet
        Dim Conexion As New SqlConnection
        Dim Comando As New SqlCommand
        Dim Comando2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet


        Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_COBRO_SelectRowConsolidado"
        Comando.CommandType = CommandType.StoredProcedure
        ' This procedure's key parameter is @NroCobro, while the existence and update procedures
        ' take @NumCobro. Each name must match the procedure it is sent to.
        Comando.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura


        da.SelectCommand = Comando
        da.Fill(ds)

        ' The procedure must return at least two result sets, or renaming the second one throws
        ' IndexOutOfRangeException.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        Comando.Connection.Close()
        Comando.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Returns True only when the first result set holds at least one row for the collection, box,
    ''' opening and branch; any other outcome gives False. CreateUpdateCobroConsolidado calls it
    ''' before writing, so its answer decides whether an insert happens.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetCobroExisteConsolidado(ByVal Cobro As String,
                                ByVal Caja As String,
                                ByVal CodApertura As String,
                                ByVal Sucursal As String) As Boolean
        Dim Conexion As New SqlConnection
        Dim Comando As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_COBROHDR_Existe_Consolidado"
        Comando.CommandType = CommandType.StoredProcedure

        Comando.Parameters.Add("@NumCobro", SqlDbType.NVarChar).Value = Cobro
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Comando.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = Sucursal

        da.SelectCommand = Comando
        da.Fill(ds)


        Comando.Connection.Close()
        Comando.Connection.Dispose()
        If Not ds.Tables Is Nothing Then
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Marks one collection as sent. It returns "SUCCESSFULL" when more than zero rows were
    ''' affected, and "UNSUCCESSFULL" for zero or for -1, which is what ExecuteNonQuery returns when
    ''' the procedure suppresses counts. On any exception it returns the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de envio al consolidado")>
    Public Function UpdateCobroEnviadoASAPConsolidado(ByVal NumCobro As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim Conexion As New SqlConnection
        Dim Comando As New SqlCommand

        Try

            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = Conexion
            Comando.CommandText = "NORVALOR_UpdateCobroEnviadoASAPConsolidado"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.Parameters.Add("@NumCobro", SqlDbType.NVarChar).Value = NumCobro
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            Comando.Connection.Open()
            If Comando.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception

            Return ex.Message

        Finally
            Conexion.Dispose()

        End Try

    End Function
#End Region

#Region "Creates"


    ''' <summary>
    ''' Writes a collection header and all its lines to the consolidated database in one
    ''' transaction. Cobro must hold the header in row 0 of Tables(0) and the lines in Tables(1).
    ''' The IDSucursal and Sucursal arguments supply those values for the header and for every line.
    ''' Any failure is rethrown as a new Exception whose message ends with the stage name held in
    ''' strError.
    ''' </summary>
    <WebMethod(Description:="Envia Cobro al Consolidado")>
    Public Function CreateUpdateCobroConsolidado(ByVal Cobro As DataSet,
                                   ByVal IDSucursal As String,
                                   ByVal Sucursal As String) As String
        Dim Conexion As SqlConnection = Nothing
        Dim Comando As SqlCommand
        Dim strError As String = Nothing

        Try

            ' If the collection already exists for this branch, the method returns "SUCCESSFULL"
            ' without writing, so sending the same collection twice stores it once. The check runs
            ' through GetCobroExisteConsolidado on its own connection, outside the transaction
            ' opened below. Under Option Strict On the keys need CStr, and a DBNull key throws
            ' InvalidCastException while strError is still Nothing.
            If GetCobroExisteConsolidado(CStr(Cobro.Tables(0).Rows(0)("NroCobro")), CStr(Cobro.Tables(0).Rows(0)("CodCaja")), CStr(Cobro.Tables(0).Rows(0)("CodApertura")), IDSucursal) = True Then
                Return "SUCCESSFULL"
            End If

            Conexion = New SqlConnection
            Comando = New SqlCommand

            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            ' strError names the current stage for the error message. COBROHDR covers opening the
            ' connection and building the header parameters, COBROSHDR covers the header insert,
            ' and COBROSLINE covers the line parameters and every line insert. For example, a
            ' failing third line produces the description followed by " COBROSLINE".
            strError = "COBROHDR"
            Comando.Connection = Conexion
            Comando.Connection.Open()
            ' The transaction must also be assigned to the command, because SqlCommand will not
            ' execute on a connection with a pending local transaction unless its Transaction
            ' property is set.
            Comando.Transaction = Comando.Connection.BeginTransaction()

            Comando.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Fecha", SqlDbType.Date)
            Comando.Parameters.Add("@Rif", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Cliente", SqlDbType.NVarChar)
            Comando.Parameters.Add("@MontoCobro", SqlDbType.Decimal)
            Comando.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            Comando.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Orden", SqlDbType.Int)
            Comando.Parameters.Add("@Contado", SqlDbType.Bit)
            Comando.Parameters.Add("@NumCobroConsPOS", SqlDbType.Int)
            Comando.Parameters.Add("@Error", SqlDbType.NVarChar)
            Comando.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            Comando.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            Comando.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            Comando.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Hora", SqlDbType.Time)
            Comando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            Comando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            Comando.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            Comando.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            ' Every header value comes from row 0 of Tables(0), and each listed column must exist
            ' there. A missing column throws ArgumentException inside the transaction, so nothing
            ' is kept.
            Comando.Parameters("@NroCobro").Value = Cobro.Tables(0).Rows(0)("NroCobro")
            Comando.Parameters("@Fecha").Value = Cobro.Tables(0).Rows(0)("Fecha")
            Comando.Parameters("@Rif").Value = Cobro.Tables(0).Rows(0)("Rif")
            Comando.Parameters("@CodCliente").Value = Cobro.Tables(0).Rows(0)("CodCliente")
            Comando.Parameters("@Cliente").Value = Cobro.Tables(0).Rows(0)("Cliente")
            Comando.Parameters("@MontoCobro").Value = Cobro.Tables(0).Rows(0)("MontoCobro")
            Comando.Parameters("@NFactura").Value = Cobro.Tables(0).Rows(0)("NFactura")
            Comando.Parameters("@NCorteZ").Value = Cobro.Tables(0).Rows(0)("NCorteZ")
            Comando.Parameters("@CodCaja").Value = Cobro.Tables(0).Rows(0)("CodCaja")
            Comando.Parameters("@NomCaja").Value = Cobro.Tables(0).Rows(0)("NomCaja")
            Comando.Parameters("@EnviadoASAP").Value = Cobro.Tables(0).Rows(0)("EnviadoASAP")
            Comando.Parameters("@CodApertura").Value = Cobro.Tables(0).Rows(0)("CodApertura")
            Comando.Parameters("@CodigoVendedorPOS").Value = Cobro.Tables(0).Rows(0)("CodigoVendedorPOS")
            Comando.Parameters("@Orden").Value = Cobro.Tables(0).Rows(0)("Orden")
            Comando.Parameters("@NumCobroConsPOS").Value = Cobro.Tables(0).Rows(0)("NumCobroConsPOS")
            Comando.Parameters("@Contado").Value = Cobro.Tables(0).Rows(0)("Contado")
            Comando.Parameters("@Error").Value = Cobro.Tables(0).Rows(0)("Error")
            Comando.Parameters("@FechaCreacion").Value = Cobro.Tables(0).Rows(0)("FechaCreacion")
            Comando.Parameters("@FechaModificacion").Value = Cobro.Tables(0).Rows(0)("FechaModificacion")
            Comando.Parameters("@Usuario").Value = Cobro.Tables(0).Rows(0)("Usuario")
            ' The branch id and name come from the arguments rather than the dataset, both here
            ' and for each line.
            Comando.Parameters("@IDSucursal").Value = IDSucursal
            Comando.Parameters("@Sucursal").Value = Sucursal
            Comando.Parameters("@Hora").Value = Cobro.Tables(0).Rows(0)("Hora")
            Comando.Parameters("@TasaUSD").Value = Cobro.Tables(0).Rows(0)("TasaUSD")
            Comando.Parameters("@TasaEUR").Value = Cobro.Tables(0).Rows(0)("TasaEUR")
            Comando.Parameters("@TasaCOP").Value = Cobro.Tables(0).Rows(0)("TasaCOP")
            Comando.Parameters("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0)("NumFactFiscal")


            Comando.CommandType = CommandType.StoredProcedure
            Comando.CommandText = "NORVALOR_INSERTAR_COBROSHDR_CONSOLIDADO"
            strError = "COBROSHDR"

            Comando.ExecuteNonQuery()
            ' Clearing removes the header parameter set, so the line procedure receives only the
            ' parameters added next. The command, its connection and its transaction are reused.
            Comando.Parameters.Clear()

            strError = "COBROSLINE"
            Comando.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NroLinea", SqlDbType.Int)
            Comando.Parameters.Add("@Fecha", SqlDbType.Date)
            Comando.Parameters.Add("@NFactura", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Monto", SqlDbType.Decimal)
            Comando.Parameters.Add("@FormadePago", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CuentaSAP", SqlDbType.VarChar)
            Comando.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            Comando.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            Comando.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NTransaccion", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NombreBanco", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Orden", SqlDbType.Int)
            Comando.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar)
            Comando.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar)
            Comando.Parameters.Add("@PorcISLR", SqlDbType.NVarChar)
            Comando.Parameters.Add("@MontoISLR", SqlDbType.Decimal)
            Comando.Parameters.Add("@PorcITF", SqlDbType.NVarChar)
            Comando.Parameters.Add("@MontoITF", SqlDbType.Decimal)
            Comando.Parameters.Add("@Tasa", SqlDbType.Decimal)
            Comando.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
            Comando.Parameters.Add("@BancotransferenciaUSD", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NTransaccionUSD", SqlDbType.NVarChar)
            Comando.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar)
            Comando.Parameters.Add("@MontoCambio", SqlDbType.Decimal)
            Comando.Parameters.Add("@CorteX", SqlDbType.Bit)
            Comando.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            Comando.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            Comando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            Comando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            Comando.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            Comando.Parameters.Add("@IDpagoOM", SqlDbType.NVarChar)
            Comando.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar)
            Comando.Parameters.Add("@FormadePagoIGTF", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CuentaSAPIGTF", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodFPagoIGTF", SqlDbType.NVarChar)
            Comando.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoCuentaBancaria", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoTarjeta", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoBancoFPago", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodigoCajaERP", SqlDbType.NVarChar)
            Comando.Parameters.Add("@FormaPagoERP", SqlDbType.NVarChar)



            ' CommandType is still StoredProcedure from the header step, so only the procedure
            ' name needs to change.
            Comando.CommandText = "NORVALOR_INSERTAR_COBROSLINE_CONSOLIDADO"

            ' Runs one ExecuteNonQuery per line, reusing the same parameter objects with new
            ' values on each pass. If Tables(1) has zero rows, only the header is committed. If
            ' the dataset has no second table, indexing it throws and the header is not kept.
            For Cont As Integer = 0 To Cobro.Tables(1).Rows.Count - 1

                Comando.Parameters("@NroCobro").Value = Cobro.Tables(1).Rows(Cont)("NroCobro")
                Comando.Parameters("@NroLinea").Value = Cobro.Tables(1).Rows(Cont)("NroLinea")
                Comando.Parameters("@Fecha").Value = Cobro.Tables(1).Rows(Cont)("Fecha")
                Comando.Parameters("@NFactura").Value = Cobro.Tables(1).Rows(Cont)("NFactura")
                Comando.Parameters("@Monto").Value = Cobro.Tables(1).Rows(Cont)("Monto")
                Comando.Parameters("@FormadePago").Value = Cobro.Tables(1).Rows(Cont)("FormadePago")
                Comando.Parameters("@CuentaSAP").Value = Cobro.Tables(1).Rows(Cont)("CuentaSAP")
                Comando.Parameters("@CodFPago").Value = Cobro.Tables(1).Rows(Cont)("CodFPago")
                Comando.Parameters("@NCorteZ").Value = Cobro.Tables(1).Rows(Cont)("NCorteZ")
                Comando.Parameters("@CodCaja").Value = Cobro.Tables(1).Rows(Cont)("CodCaja")
                Comando.Parameters("@NomCaja").Value = Cobro.Tables(1).Rows(Cont)("NomCaja")
                Comando.Parameters("@Usuario").Value = Cobro.Tables(1).Rows(Cont)("Usuario")
                Comando.Parameters("@EnviadoASAP").Value = Cobro.Tables(1).Rows(Cont)("EnviadoASAP")
                Comando.Parameters("@TipoCobro").Value = Cobro.Tables(1).Rows(Cont)("TipoCobro")
                Comando.Parameters("@NTransaccion").Value = Cobro.Tables(1).Rows(Cont)("NTransaccion")
                Comando.Parameters("@CodigoBanco").Value = Cobro.Tables(1).Rows(Cont)("CodigoBanco")
                Comando.Parameters("@NombreBanco").Value = Cobro.Tables(1).Rows(Cont)("NombreBanco")
                Comando.Parameters("@CodApertura").Value = Cobro.Tables(1).Rows(Cont)("CodApertura")
                Comando.Parameters("@CodigoVendedorPOS").Value = Cobro.Tables(1).Rows(Cont)("CodigoVendedorPOS")
                Comando.Parameters("@Orden").Value = Cobro.Tables(1).Rows(Cont)("Orden")
                Comando.Parameters("@IdFPagoSAP").Value = Cobro.Tables(1).Rows(Cont)("IdFPagoSAP")
                Comando.Parameters("@TarjetaCredito").Value = Cobro.Tables(1).Rows(Cont)("TarjetaCredito")
                Comando.Parameters("@PorcISLR").Value = Cobro.Tables(1).Rows(Cont)("PorcISLR")
                Comando.Parameters("@MontoISLR").Value = Cobro.Tables(1).Rows(Cont)("MontoISLR")
                Comando.Parameters("@PorcITF").Value = Cobro.Tables(1).Rows(Cont)("PorcITF")
                Comando.Parameters("@MontoITF").Value = Cobro.Tables(1).Rows(Cont)("MontoITF")
                Comando.Parameters("@Tasa").Value = Cobro.Tables(1).Rows(Cont)("Tasa")
                Comando.Parameters("@MontoUSD").Value = Cobro.Tables(1).Rows(Cont)("MontoUSD")
                Comando.Parameters("@BancotransferenciaUSD").Value = Cobro.Tables(1).Rows(Cont)("BancotransferenciaUSD")
                Comando.Parameters("@NTransaccionUSD").Value = Cobro.Tables(1).Rows(Cont)("NTransaccionUSD")
                Comando.Parameters("@ComentarioUSD").Value = Cobro.Tables(1).Rows(Cont)("ComentarioUSD")
                Comando.Parameters("@MontoCambio").Value = Cobro.Tables(1).Rows(Cont)("MontoCambio")
                Comando.Parameters("@CorteX").Value = Cobro.Tables(1).Rows(Cont)("CorteX")
                Comando.Parameters("@NCorteX").Value = Cobro.Tables(1).Rows(Cont)("NCorteX")
                Comando.Parameters("@IDSucursal").Value = IDSucursal
                Comando.Parameters("@Sucursal").Value = Sucursal
                Comando.Parameters("@TasaUSD").Value = Cobro.Tables(1).Rows(Cont)("TasaUSD")
                Comando.Parameters("@TasaEUR").Value = Cobro.Tables(1).Rows(Cont)("TasaEUR")
                Comando.Parameters("@TasaCOP").Value = Cobro.Tables(1).Rows(Cont)("TasaCOP")
                Comando.Parameters("@IDpagoOM").Value = Cobro.Tables(1).Rows(Cont)("IDpagoOM")
                Comando.Parameters("@TipoCobroIGTF").Value = Cobro.Tables(1).Rows(Cont)("TipoCobroIGTF")
                Comando.Parameters("@FormadePagoIGTF").Value = Cobro.Tables(1).Rows(Cont)("FormadePagoIGTF")
                Comando.Parameters("@CuentaSAPIGTF").Value = Cobro.Tables(1).Rows(Cont)("CuentaSAPIGTF")
                Comando.Parameters("@CodFPagoIGTF").Value = Cobro.Tables(1).Rows(Cont)("CodFPagoIGTF")
                Comando.Parameters("@NumFactFiscal").Value = Cobro.Tables(1).Rows(Cont)("NumFactFiscal")
                Comando.Parameters("@CodigoCuentaBancaria").Value = Cobro.Tables(1).Rows(Cont)("CodigoCuentaBancaria")
                Comando.Parameters("@CodigoTarjeta").Value = Cobro.Tables(1).Rows(Cont)("CodigoTarjeta")
                Comando.Parameters("@CodigoBancoFPago").Value = Cobro.Tables(1).Rows(Cont)("CodigoBancoFPago")
                Comando.Parameters("@CodigoCajaERP").Value = Cobro.Tables(1).Rows(Cont)("CodigoCajaERP")
                Comando.Parameters("@FormaPagoERP").Value = Cobro.Tables(1).Rows(Cont)("FormaPagoERP")
                Comando.ExecuteNonQuery()

            Next

            ' The commit happens only after the header and every line have succeeded. On any
            ' exception the transaction is never committed, and disposing the connection in
            ' Finally rolls it back, so no partial collection remains.
            Comando.Transaction.Commit()
            Comando.Connection.Close()
            Comando.Connection.Dispose()


            Return "SUCCESSFULL"

        Catch ex As Exception
            ' The rethrown exception carries only the description text and the stage name, not the
            ' original exception type, and it reaches the SOAP caller as a fault.
            Throw New Exception(Err.Description & " " & strError)

        Finally
            ' Conexion is still Nothing when the existence check returns early, so the guard
            ' prevents a NullReferenceException.
            If Not Conexion Is Nothing Then
                Conexion.Dispose()
            End If

        End Try

    End Function

#End Region

#Region "NCredito"

    '---------------Consolidado-------------

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNCHDRConsolidado() As DataSet
        ' Returns credit note header rows from the consolidation procedure in default-named
        ' tables. It follows the same fill, close and dispose pattern as the other header queries,
        ' with no parameters.
        Dim Conexion As New SqlConnection
        Dim Comando As New SqlCommand
        Dim Comando2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_NOTACREDITO_Consolidado"
        Comando.CommandType = CommandType.StoredProcedure

        da.SelectCommand = Comando
        da.Fill(ds)

        Comando.Connection.Close()
        Comando.Connection.Dispose()
        Return ds

    End Function

#End Region

End Class
