Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Math
Imports System.Data.OracleClient
Imports System.Web.Script.Services

Imports System.Transactions
Imports System.EnterpriseServices

Imports System.Data.SqlClient
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization





Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs one stored procedure with the invoice number, register code and opening code, and
    ''' returns every result set it produces as a table of the DataSet. A query that matches no rows
    ''' still yields its table, only empty, so callers should test Rows.Count rather than Nothing.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetFacturaLineEnEsperaEliminar(NDocumento As String, CodCaja As String, CodApertura As String) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim DbCmdLineas As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        ' The connection is never opened explicitly here: SqlDataAdapter.Fill opens a closed
        ' connection itself and closes it again when it finishes, so the Close and Dispose after
        ' Fill only release the object.
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_FACTURALINE_SelectRowEnEsperaEliminar"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        DbCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Lists records between two dates for every register. Both DateTime values are sent with their
    ''' time portions exactly as given, and the DataSet takes whatever shape the procedure returns.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoFacturasEnEspera(FechaInicio As DateTime, FechaFin As DateTime) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORMEENESPERA"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DbCmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin


        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoFacturasDetalles(Caja As String, FechaInicio As DateTime, FechaFin As DateTime) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_FACTURAHDR_SelectDETALLE"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        DbCmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DbCmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoFacturasDetallesTodas(FechaInicio As DateTime, FechaFin As DateTime) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_FACTURAHDR_SelectDETALLETodas"
        DbCmd.CommandType = CommandType.StoredProcedure

        DbCmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DbCmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function
    ''' <summary>
    ''' Fetches the record for one opening code. The method does no row check of its own, so callers
    ''' must test the row count before reading Rows(0).
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetAperturaCajaSelect(CodApertura As String) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "NORVALOR_APERTURACAJA_SelectRow"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Reduces the procedure's result to a single string: the first column of the first row when
    ''' one exists, otherwise "". GetApertura_VerifyCajaAbierta_DataSet calls the same procedure
    ''' when a caller needs the other columns or rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetApertura_VerifyCajaAbierta(CodCaja As String) As String
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "NORVALOR_APERTURACAJA_VerifyCajaAbierta"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        If Ds.Tables.Count > 0 Then
            If Ds.Tables(0).Rows.Count > 0 Then
                ' The cell is converted implicitly to String through the function's return type. A
                ' DBNull in this cell raises an InvalidCastException instead of returning "".
                Return Ds.Tables(0).Rows(0).Item(0)
            Else
                ' The no-rows case and the no-table case both map to the same empty string, so ""
                ' is the only signal that no row came back for CodCaja.
                Return ""
            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Calls the same procedure as GetApertura_VerifyCajaAbierta but returns the whole DataSet, so
    ''' callers can read every column and row instead of only the first cell.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetApertura_VerifyCajaAbierta_DataSet(CodCaja As String) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "NORVALOR_APERTURACAJA_VerifyCajaAbierta"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Returns the first cell of the procedure's first result row as a string for the given opening
    ''' code. The _Datos method below runs a companion procedure and returns all of its data.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetArqueoCaja_VerifyCajaArqueoAbierto(CodApertura As String) As String
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "NORVALOR_ARQUEOCAJA_VerifyArqueoAbierto"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        ' Tables(0) and Rows(0) are read without a check, unlike GetApertura_VerifyCajaAbierta. An
        ' empty result throws here and the exception reaches the web service caller. A DBNull cell
        ' also throws when it is converted to String.
        Return Ds.Tables(0).Rows(0).Item(0)
    End Function

    ''' <summary>
    ''' Returns the full result of the _Datos procedure for one opening code, with no row checks.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos basicos de una apertur de caja")> _
    Public Function GetArqueoCaja_VerifyCajaArqueoAbierto_Datos(CodApertura As String) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "NORVALOR_ARQUEOCAJA_VerifyArqueoAbierto_Datos"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Derives the next customer number from the single value the procedure returns in the first
    ''' cell of its first row.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de cliente")> _
    Public Function GetNextClienteNumber() As String
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "NORVALOR_POSGetNextClienteNumber"
        DbCmd.CommandType = CommandType.StoredProcedure
        Da.SelectCommand = DbCmd
        Da.Fill(Ds)

        ' Rows(0) is read without a check, so a procedure that returns no row throws before this
        ' test. A DBNull first cell starts the sequence at the fixed ten-character string
        ' "0000000001".
        If IsDBNull(Ds.Tables(0).Rows(0).Item(0)) Then
            Return "0000000001"
        Else

            ' Any non-null value is passed to IncDecFunc together with "SUMA", and that function's
            ' result is returned unchanged as the new number.
            Return IncDecFunc(Ds.Tables(0).Rows(0).Item(0), "SUMA")

        End If

    End Function
    ''' <summary>
    ''' Returns the user list produced by the parameterless procedure, unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Id_Usuario,Nombre de la Tabla Maestra Usuarios cerrados")> _
    Public Function GetUsuariosAllClose() As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_USUARIOS_SelectAllClose"
        DbCmd.CommandType = CommandType.StoredProcedure

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Deletes one opening by code and reports the outcome as text: "SUCCESSFULL" when at least one
    ''' row was affected, "UNSUCCESSFULL" otherwise, or the exception message on failure. Callers
    ''' must therefore compare strings rather than catch exceptions.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro apertura caja")> _
    Public Function DeleteAperturaCaja(CodApertura As String) As String
        Dim DbConn As New SqlConnection
        Try

            Dim DbCmd As New SqlCommand
            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "NORVALOR_APERTURACAJA_DeleteRow"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            DbCmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count. A procedure that suppresses counts
            ' with SET NOCOUNT ON makes it return -1, which lands in the UNSUCCESSFULL branch even
            ' when rows were deleted.
            If DbCmd.ExecuteNonQuery > 0 Then
                DbCmd.Parameters.Clear()
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                DbCmd.Parameters.Clear()
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' DbConn is declared outside the Try so this handler can close it whichever step
            ' failed. The exception is turned into the return value instead of being propagated.
            DbConn.Close()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns False as soon as the procedure returns any row for the opening, and True otherwise.
    ''' True therefore means no transactions were found, and a missing result set counts the same as
    ''' an empty one.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro apertura caja")> _
    Public Function AperturaCaja_VerifyTransactions(CodApertura As String) As Boolean
        Dim DbConn As New SqlConnection
        Try
            Dim DbCmd As New SqlCommand
            Dim Da As New SqlDataAdapter
            Dim Ds As New DataSet

            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "NORVALOR_APERTURACAJA_VerifyTransactions"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            ' Here the connection is opened before Fill, and Fill leaves an already-open
            ' connection open, so the explicit Close after Fill is what releases it.
            DbCmd.Connection.Open()
            Da.SelectCommand = DbCmd
            Da.Fill(Ds)
            DbCmd.Connection.Close()
            DbCmd.Connection.Dispose()

            If Ds.Tables.Count > 0 Then

                If Ds.Tables(0).Rows.Count > 0 Then
                    'encontro transaccion
                    Return False
                Else

                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            DbConn.Close()
            ' Unlike the Delete methods, this handler rethrows after closing, so a database
            ' failure never comes back disguised as True or False.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Applies the same True-when-empty rule as AperturaCaja_VerifyTransactions, restricted to one
    ''' POS seller through the extra parameter.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro apertura caja")> _
    Public Function AperturaCaja_VerifyUserTransactions(CodApertura As String, CodigoVendedorPOS As String) As Boolean
        Dim DbConn As New SqlConnection
        Try
            Dim DbCmd As New SqlCommand
            Dim Da As New SqlDataAdapter
            Dim Ds As New DataSet

            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "NORVALOR_APERTURACAJA_VerifyUserTransactions"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            DbCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            DbCmd.Connection.Open()
            Da.SelectCommand = DbCmd
            Da.Fill(Ds)
            DbCmd.Connection.Close()
            DbCmd.Connection.Dispose()

            If Ds.Tables.Count > 0 Then

                If Ds.Tables(0).Rows.Count > 0 Then
                    'encontro transaccion
                    Return False
                Else

                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            DbConn.Close()
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same shape again: True when the procedure returns no row for the opening and seller, False
    ''' when it returns any row, and errors rethrown after the connection is closed.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro apertura caja")> _
    Public Function ArqueoCaja_UserConnected(CodApertura As String, CodigoVendedorPOS As String) As Boolean
        Dim DbConn As New SqlConnection
        Try
            Dim DbCmd As New SqlCommand
            Dim Da As New SqlDataAdapter
            Dim Ds As New DataSet

            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "NORVALOR_ARQUEOCAJA_VerifyUserConnected"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            DbCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            DbCmd.Connection.Open()
            Da.SelectCommand = DbCmd
            Da.Fill(Ds)
            DbCmd.Connection.Close()
            DbCmd.Connection.Dispose()

            If Ds.Tables.Count > 0 Then

                If Ds.Tables(0).Rows.Count > 0 Then
                    'encontro transaccion
                    Return False
                Else

                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            DbConn.Close()
            Throw
        End Try
    End Function

    <WebMethod(Description:="Elimina un Elemento del Maestro apertura caja")> _
    Public Function AperturaCaja_VerifyUserAllocate(CodigoVendedorPOS As String, Cerrado As Boolean) As DataSet
        Dim Ds As New DataSet
        Dim DbConn As New SqlConnection
        Try
            Dim DbCmd As New SqlCommand
            Dim Da As New SqlDataAdapter
            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "NORVALOR_APERTURACAJA_VerifyUserAllocate"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
            DbCmd.Parameters.Add("@Arqueo", SqlDbType.NVarChar).Value = Cerrado
            DbCmd.Connection.Open()
            Da.SelectCommand = DbCmd
            Da.Fill(Ds)
            DbCmd.Connection.Close()
            DbCmd.Connection.Dispose()
            Return Ds
        Catch ex As Exception
            DbConn.Close()
            Return Ds
        End Try

    End Function

    ''' <summary>
    ''' Follows the same text-result contract as DeleteAperturaCaja, for one customer code.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Clientes")> _
    Public Function DeleteCliente(CodCliente As String) As String
        Dim DbConn As New SqlConnection
        Try

            Dim DbCmd As New SqlCommand
            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "sp_NORVALOR_CLIENTE_DeleteRow"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            DbCmd.Connection.Open()
            If DbCmd.ExecuteNonQuery > 0 Then
                DbCmd.Parameters.Clear()
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                DbCmd.Parameters.Clear()
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            DbConn.Close()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Deletes every customer listed in the first column of the first table, running one command
    ''' per row over a single open connection.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Clientes")> _
    Public Function DeleteClienteporDataset(Data_Cliente As DataSet) As String
        Try

            Dim DbConn As New SqlConnection
            Dim DbCmd As New SqlCommand
            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "sp_NORVALOR_CLIENTE_DeleteRow"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)

            DbCmd.Connection.Open()
            ' The inner Try/Finally closes the connection even when a delete fails. No transaction
            ' surrounds the loop, so customers deleted before the failing row stay deleted, and
            ' the outer handler returns the error text.
            Try
                ' An empty table skips the loop and still returns "SUCCESSFULL". The result never
                ' reflects how many rows each call affected.
                For I As Integer = 0 To Data_Cliente.Tables(0).Rows.Count - 1
                    DbCmd.Parameters("@CodCliente").Value = Data_Cliente.Tables(0).Rows(I).Item(0)
                    DbCmd.ExecuteNonQuery()
                Next
            Finally
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
            End Try

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Also catches an absent Tables(0) or a failure to open the connection, returning the
            ' message instead of throwing.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Deletes customers by last-transaction date. The value is sent as SqlDbType.Date, so any time
    ''' of day on FechaUltimaTrans is dropped before the procedure sees it. The outcome strings
    ''' follow DeleteAperturaCaja.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Clientes")> _
    Public Function DeleteClienteFechaUltTrans(FechaUltimaTrans As Date) As String
        Dim DbConn As New SqlConnection
        Try

            Dim DbCmd As New SqlCommand
            DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            DbCmd.Connection = DbConn
            DbCmd.CommandText = "sp_NORVALOR_CLIENTE_DeleteFechaUltTrans"
            DbCmd.CommandType = CommandType.StoredProcedure
            ' Filtros 
            DbCmd.Parameters.Add("@FechaUltimaTrans", SqlDbType.Date).Value = FechaUltimaTrans
            DbCmd.Connection.Open()
            If DbCmd.ExecuteNonQuery > 0 Then
                DbCmd.Parameters.Clear()
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                DbCmd.Parameters.Clear()
                DbCmd.Connection.Close()
                DbCmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            DbConn.Close()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reads branches through NORVALOR_BACKOFICE_ConnectionString_Sucursal. It is the one method in
    ''' this file that does not use NORVALOR_BACKOFICE_ConnectionString, so it can point at a
    ''' different database.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra sucursales")> _
    Public Function GetSucursalesSelectAll() As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_SUCURSALES_SelectAll"
        DbCmd.CommandType = CommandType.StoredProcedure

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function
    ''' <summary>
    ''' Report query over a date range. GetListadoSubReporteIOD takes the same two dates for its
    ''' companion procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla del reporte IOD, Recibe como Parametro Fecha desde - hasta")> _
    Public Function GetListadoReporteIOD(FechaInicio As DateTime, FechaFin As DateTime) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_REPORTE_IOD"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DbCmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Companion of GetListadoReporteIOD, with identical parameters and handling.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla del Sub reporte IOD, Recibe como Parametro Fecha desde - hasta")> _
    Public Function GetListadoSubReporteIOD(FechaInicio As DateTime, FechaFin As DateTime) As DataSet
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        DbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' Datos Generales 
        DbCmd.Connection = DbConn
        DbCmd.CommandText = "sp_NORVALOR_SUB_REPORTE_IOD"
        DbCmd.CommandType = CommandType.StoredProcedure
        DbCmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DbCmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        Da.SelectCommand = DbCmd
        Da.Fill(Ds)
        DbCmd.Connection.Close()
        DbCmd.Connection.Dispose()
        Return Ds
    End Function

End Class
