' Exposes SOAP web methods that move invoices, collections (cobros) and credit notes one document
' at a time from the back-office SQL Server database toward SAP Business One. Each document type
' follows the same cycle: a list method returns what is pending, a detail method returns one
' document's rows by its number, cash register, register opening and branch, and an update method
' marks it as sent. The log-error methods record a failure text against the same key instead.
' Every method opens its own connection, runs one stored procedure or query, and shares no state
' with the others, so the calling integrator alone decides the order of calls. One method reads
' piece counts straight from the SAP B1 database through a separate connection string.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports Newtonsoft.Json

Imports typesMercancia
Imports customsDIN
Imports customsDNA

Imports System.Data.OracleClient
Imports WSPOS.DistribucionOS
Imports System.Data.OleDb
Imports System.Data
Imports System.Globalization.CultureInfo
Imports System.Net.Mail
Imports Newtonsoft.Json.Linq


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Integrador OPENSAP 1 a 1"

    ''' <summary>
    ''' Returns the header and line data of one pending invoice, identified by the four-part key of
    ''' invoice number, register, opening and branch. All four values are sent as NVarChar whatever
    ''' their content, so the stored procedure does any conversion.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos de una factura por integrar especifica")>
    Public Function GetDatosFacturaPorEnviarSAPB1_Individual(ByVal NumFactura As String, ByVal Caja As String, ByVal Apertura As String, ByVal IdSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Each call builds a fresh connection from the shared back-office connection string, so no
        ' connection or transaction lasts between web method calls.
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_FACTURA_PORENVIAR_SAP_INDIVIDUAL_LINE"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again when it finishes, so no
        ' explicit Open is needed here. If the procedure fails, the exception goes back to the
        ' SOAP caller as a fault and the lines below do not run.
        da.Fill(ds)
        ' Close and Dispose after Fill release the connection object. Every other DataSet method
        ' in this region repeats the same pattern.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the article lines of one invoice, keyed the same way as the invoice detail, so the
    ''' integrator can check warehouse stock before posting the document.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Datos de los articulos en la factura para la verificacion de existencia en el almacen")>
    Public Function GetArticulosFacturaPorEnviarSAP_Individual(ByVal NumFactura As String, ByVal Caja As String, ByVal Apertura As String, ByVal IdSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_FACTURA_PORENVIAR_SAP_INDIVIDUAL_ARTICULOLINE"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmd.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Marks one invoice as sent to SAP. The result is a plain string: "SUCCESSFULL" if the
    ''' procedure reported at least one affected row, "UNSUCCESSFULL" if it reported none, or else
    ''' the exception message. Callers must therefore compare against the exact success text and
    ''' treat any other value as failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza la factura enviada a SAP")>
    Public Function UpdateFacturaEnviadoASAPB1Integrador_Individual(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IdSucursal As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UpdateFactura_Individual_EnviadoASAP"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

            ' Unlike the Fill-based readers, ExecuteNonQuery needs an open connection, so it is
            ' opened explicitly here.
            cmd.Connection.Open()
            ' The row count comes from the procedure. If it reports no count (for example with
            ' NOCOUNT on), ExecuteNonQuery returns -1 and the result is "UNSUCCESSFULL" even
            ' though the update may have run.
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors are not rethrown. The message text becomes the return value, so a SOAP client
            ' sees a normal response rather than a fault.
            Return ex.Message
        Finally
            ' Finally runs even after the Return statements inside Try, so the connection is
            ' closed and disposed on success, on zero rows and on error alike.
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes no parameters and returns whatever list of collections the procedure considers
    ''' pending. The caller then fetches each one's details with the five-part key of the next
    ''' method.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Lista de Cobros por integrar a SAP B1 del modelo 1 a 1")>
    Public Function GetListaCobroPorEnviarSAPB1_Individual() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_COBROS_PORENVIAR_SAP_INDIVIDUAL"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' A collection is keyed by its own number together with the invoice it pays and that invoice's
    ''' register, opening and branch.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos del cobro por integrar a SAP B1")>
    Public Function GetDatosCobroPorEnviarSAPB1_Individual(ByVal NroCobro As String, ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IdSucursal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_COBROS_PORENVIAR_SAP_INDIVIDUAL_LINE"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NroCobro
        cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        cmd.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds


    End Function

    ''' <summary>
    ''' Same contract as the invoice update: the exact text "SUCCESSFULL", "UNSUCCESSFULL", or an
    ''' exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza Status del cobro enviado A SAP B1")>
    Public Function UpdateCobroEnviadoASAPB1Integrador_Individual(ByVal NroCobro As String, ByVal NumFactura As String, ByVal Caja As String, ByVal Apertura As String, ByVal Sucursal As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UpdateCobro_Individual_EnviadoASAP"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NroCobro
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
            cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = Sucursal

            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Passes the invoice key plus DocEntryAsiento to the procedure named below and returns the
    ''' same three kinds of result string as the other update methods.
    ''' </summary>
    <WebMethod(Description:="Actualiza Log de Error Integrador del Cobro")>
    Public Function UpdateDocEntryIGTF_Factura(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IDSucursal As String, ByVal DocEntryAsiento As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            ' The procedure name is set before CommandType. The order does not matter, as long as
            ' both are set before ExecuteNonQuery.
            cmd.CommandText = "NORVALOR_COBROHDR_UpdateLogErrorIntegrador"

            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
            cmd.Parameters.Add("@DocEntryAsiento", SqlDbType.NVarChar).Value = DocEntryAsiento
            ' Without StoredProcedure the name would be sent as plain SQL text and the parameters
            ' would not be bound as procedure arguments.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists the credit notes waiting to be sent. Each one is later fetched and marked by its note
    ''' number, register, opening and branch.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las  notas de credito a enviar a SAP B1")>
    Public Function GetListaNotasCreditoPorEnviarSAPB1_Individual() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_NOTACREDITO_PORENVIAR_SAP_INDIVIDUAL"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the data of one credit note. It is keyed by NumNota instead of an invoice number,
    ''' but otherwise uses the same key as the invoice detail.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Datos de la nota de Credito por Integrar a SAP B1")>
    Public Function GetDatosNotaCreditoPorEnviarSAPB1_Individual(ByVal NumNota As String, ByVal Caja As String, ByVal Apertura As String, ByVal IdSucursal As String) As DataSet
        Dim cnn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "sp_NORVALOR_NOTACREDITO_PORENVIAR_SAP_INDIVIDUAL_LINE"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmd.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal


        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Marks one credit note as sent, with the same string result as the invoice and collection
    ''' updates.
    ''' </summary>
    <WebMethod(Description:="Actualiza Status del Nota de Credito enviado A SAP B1")>
    Public Function UpdateNotasEnviadoASAPB1Integrador_Individual(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IdSucursal As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UpdateNotaCredito_Individual_EnviadoASAP"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Stores an integration error text against one invoice, with the same "SUCCESSFULL" /
    ''' "UNSUCCESSFULL" / exception-message result as the status updates.
    ''' </summary>
    <WebMethod(Description:="Actualiza Log de Error Integrador de la Factura")>
    Public Function UpdateLogErrorFact(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IDSucursal As String, ByVal LogError As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            ' Single quotes in the error text become spaces before it is stored, e.g. "can't post"
            ' is saved as "can t post". Any caller searching logged text must expect this change.
            LogError = Replace(LogError, "'", " ")
            cmd.CommandText = "NORVALOR_FACTURAHDR_UpdateLogErrorIntegrador"

            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
            cmd.Parameters.Add("@LogError", SqlDbType.NVarChar).Value = LogError
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Credit-note counterpart of UpdateLogErrorFact, keyed by note number instead of invoice
    ''' number.
    ''' </summary>
    <WebMethod(Description:="Actualiza Log de Error Integrador de la Nota de Credito")>
    Public Function UpdateLogErrorNC(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IDSucursal As String, ByVal LogError As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            ' Same quote-to-space replacement as the invoice log, so logged texts from both
            ' methods look alike.
            LogError = Replace(LogError, "'", " ")
            cmd.CommandText = "NORVALOR_NCREDITOHDR_UpdateLogErrorIntegrador"

            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
            cmd.Parameters.Add("@LogError", SqlDbType.NVarChar).Value = LogError
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Collection counterpart of the error-log methods. It needs both the collection number and the
    ''' invoice key, matching the key used by the collection detail and update methods.
    ''' </summary>
    <WebMethod(Description:="Actualiza Log de Error Integrador del Cobro")>
    Public Function UpdateLogErrorCobro(ByVal NumCobro As String, ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal IDSucursal As String, ByVal LogError As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            ' Apostrophes are replaced by spaces here as well, before the text is bound to
            ' @LogError.
            LogError = Replace(LogError, "'", " ")
            cmd.CommandText = "NORVALOR_COBROHDR_UpdateLogErrorIntegrador"

            cmd.Parameters.Add("@NumCobro", SqlDbType.NVarChar).Value = NumCobro
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
            cmd.Parameters.Add("@LogError", SqlDbType.NVarChar).Value = LogError
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer found in the first column of the first row of the stock-audit check, or
    ''' 0 when there is nothing to read. A caller cannot tell a stored 0 apart from an empty or
    ''' failed result.
    ''' </summary>
    <WebMethod(Description:="Verifica que el documento no se repita en la auditoria de stock")>
    Public Function GetVerificaDocumento(ByVal DocNum As String, ItemCode As String, ByVal TipoDoc As String, ByVal TipoDoc2 As String, ByVal NumLinea As Integer) As Integer
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Existe As Integer = 0

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_AUDITORIA_STOCK_VERIFICA_DOCUMENTO"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DocNum
        cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ItemCode
        cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
        cmd.Parameters.Add("@TipoDoc2", SqlDbType.NVarChar).Value = TipoDoc2
        ' NumLinea is an Integer but is bound as NVarChar, so it reaches the procedure as its text
        ' form, e.g. 5 becomes "5".
        cmd.Parameters.Add("@NumLinea", SqlDbType.NVarChar).Value = NumLinea

        da.SelectCommand = cmd
        ' Unlike the code below, Fill is outside the Try, so a database error propagates to the
        ' caller instead of becoming 0.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' If the procedure returns no result set at all, neither Return inside the If runs and the
        ' function ends with Integer's default value, 0.
        Try
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ' CInt converts the cell, e.g. "3" or 3 gives 3. A DBNull or non-numeric value
                    ' throws, and the Catch turns that into 0.
                    Existe = CInt(ds.Tables(0).Rows(0)(0))
                    Return Existe
                Else
                    ' An empty result table counts as "not found".
                    Return 0
                End If
            End If
        Catch
            ' Any conversion error is swallowed and reported as 0, the same value as "not found".
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Returns rows of BaseQty for one item, read directly from SAP B1 tables rather than through a
    ''' back-office procedure. An unknown item code gives an empty table, not an error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la cantidad de piezas segun la unidad de medida del articulo de  SAP B1")>
    Public Function GetPiezasPorUnidadSAPB1(CodArticulo As String) As DataSet
        Dim OCN As New SqlClient.SqlConnection
        Dim OCM As New SqlClient.SqlCommand
        Dim ODA As New SqlClient.SqlDataAdapter
        Dim ODS As New DataSet


        With OCN
            ' Uses the SAP database connection string, not the back-office one used by every other
            ' method in this region.
            .ConnectionString = KLKPOS_ConnectionStringSAP
        End With


        With OCM
            .Connection = OCN
            .Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = CodArticulo
            ' The single @Articulo parameter is bound once but used twice: once to pick the item
            ' and once in the subquery that limits UGP1 rows to the item's own unit group. The
            ' query can return several rows when more than one unit matches.
            .CommandText = "Select ugp1.BaseQty from OITM inner join OUGP On oitm.UgpEntry= ougp.UgpEntry inner join OUOM On OUGP.UgpCode = ouom.UomCode inner join ugp1 On " & _
              "ouom.uomentry = ugp1.UomEntry where oitm.ItemCode = @Articulo and ugp1.ugpentry =(select UgpEntry from oitm where ItemCode = @Articulo)"
            .CommandType = CommandType.Text
        End With

        With ODA
            .SelectCommand = OCM
            ' As in the other readers, Fill opens and closes the connection itself.
            .Fill(ODS)
        End With

        ' OCM.Connection is the same object as OCN, so this closes and releases the SAP connection
        ' created above.
        OCM.Connection.Close()
        OCM.Connection.Dispose()

        Return ODS
    End Function

#End Region

End Class
