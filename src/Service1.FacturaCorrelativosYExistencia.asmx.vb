Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "POS"

    ''' <summary>
    ''' Runs the procedure with invoice number, register code and opening code, and returns True
    ''' only when the first result table has at least one row. No table or an empty table gives
    ''' False. There is no Try, so a database error reaches the caller as a web service fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
    Public Function GetFacturaExistePOS(Factura As String, Caja As String, CodApertura As String) As Boolean

        Dim ConectarBD As New SqlConnection
        Dim MiComando As New SqlCommand
        Dim MiAdaptador As New SqlDataAdapter
        Dim MiDataSet As New DataSet()

        ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        MiComando.Connection = ConectarBD
        MiComando.CommandText = "sp_NORVALOR_FACTURAHDR_Existe_POS"
        MiComando.CommandType = CommandType.StoredProcedure
        MiComando.Parameters.Add("@numfactura", SqlDbType.NVarChar).Value = Factura
        MiComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        MiComando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        MiAdaptador.SelectCommand = MiComando
        ' SqlDataAdapter.Fill opens the closed connection itself and closes it again when done, so
        ' no explicit Open is needed before this call.
        MiAdaptador.Fill(MiDataSet)
        MiComando.Connection.Close()
        MiComando.Connection.Dispose()
        ' The outer check is needed because a procedure that returns no result set leaves Tables
        ' empty, and Tables(0) would then throw.
        If (MiDataSet.Tables.Count > 0) Then
            If (MiDataSet.Tables(0).Rows.Count > 0) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Returns every result set the procedure produces, as tables in the order it produces them. It
    ''' takes the same three keys as GetFacturaExistePOS but in a different order (invoice, opening,
    ''' register). A procedure that returns nothing gives an empty DataSet, and database errors
    ''' propagate uncaught.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Function GetFacturaLineExistencia(NumFactura As String, CodApertura As String, Caja As String) As DataSet

        Dim ConectarBD As New SqlConnection
        Dim MiComando As New SqlCommand
        Dim MiComandoHDR As New SqlCommand
        Dim MiAdaptador As New SqlDataAdapter
        Dim MiDataSet As New DataSet()

        ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        MiComando.Connection = ConectarBD
        MiComando.CommandText = "sp_NORVALOR_FACTURALINE_EXISTENCIA"
        MiComando.CommandType = CommandType.StoredProcedure
        MiComando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        MiComando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        MiComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja

        MiAdaptador.SelectCommand = MiComando
        MiAdaptador.Fill(MiDataSet)
        MiComando.Connection.Close()
        MiComando.Connection.Dispose()
        Return (MiDataSet)

    End Function


	''' <summary>
	''' The stored value is the caller's number after IncDecFunc with "SUMA", not the number as
	''' passed. The result is "SUCCESSFULL" when at least one row is affected, "UNSUCCESSFULL" when
	''' none is, or the exception text, so callers must compare strings. IncDecFunc runs before the
	''' Try, so an error there is not turned into a returned message.
	''' </summary>
	<WebMethod(Description:="Actualiza correlativo factura")> _
	Function UpdateCorrelativoCajaFactura(CodCaja As String, NumActualFact As String) As String

		Dim ConectarBD As New SqlConnection
		Dim MiComando As New SqlCommand

		NumActualFact = IncDecFunc(NumActualFact, "SUMA")

		Try
			ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
			MiComando.Connection = ConectarBD
			MiComando.CommandText = "NORVALOR_UpdateCorrelativoCajaFactura"
			MiComando.CommandType = CommandType.StoredProcedure
			' A Nothing CodCaja makes Trim throw inside the Try, and the caller then receives the
			' exception message instead of a status word.
			MiComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
			MiComando.Parameters.Add("@NumActualFact", SqlDbType.NVarChar).Value = NumActualFact
			MiComando.Connection.Open()
			If (MiComando.ExecuteNonQuery() > 0) Then
				Return "SUCCESSFULL"
			Else
				Return "UNSUCCESSFULL"
			End If
		Catch ex As Exception
			Return ex.Message
		Finally
			' Finally runs on every path, including the early Returns inside the Try, so the
			' connection is released whatever the outcome.
			ConectarBD.Dispose()
		End Try

	End Function

	''' <summary>
	''' Advances two counters. The fiscal number goes through IncDecFunc. The POS number has the
	''' form code-series-number: its number part is advanced and rolls over into the series. The
	''' fiscal number, both POS parts, the recombined POS string and the Manual flag go to one
	''' procedure call, with the same status-string convention as UpdateCorrelativoCajaFactura.
	''' </summary>
	<WebMethod(Description:="Actualiza correlativo factura")> _
	Function UpdateCorrelativoCajaFacturaNew(CodCaja As String, NumActualFactPOS As String, NumActualFactFiscal As String, Manual As Boolean) As String

		Dim ConectarBD As New SqlConnection
		Dim MiComando As New SqlCommand
		Dim NumSeriePos As String
		Dim NumFactPos As String
		NumActualFactFiscal = IncDecFunc(NumActualFactFiscal, "SUMA")

		'Aumenta correlativo de Factura POS
		Try
			' Split on "-" must yield at least three parts. For example, "C01-001-00000005" gives
			' code "C01", series "001" and number "00000005". With fewer parts the empty Catch
			' leaves NumSeriePos and NumFactPos as Nothing and NumActualFactPOS unchanged. Parts
			' after the third are dropped when the string is rebuilt.
			Dim result As String() = NumActualFactPOS.Split("-")
			Dim codigo As String = result(0)
			NumSeriePos = result(1)
			NumFactPos = result(2)

			NumFactPos = IncDecFunc(NumFactPos, "SUMA")

			' Rollover: if the advanced number is above 99999999, it restarts at "00000001" and
			' the series is advanced instead. A non-numeric number part makes CInt throw, which
			' lands in the same empty Catch.
			If (CInt(NumFactPos) > 99999999) Then
				NumFactPos = "00000001"
				NumSeriePos = IncDecFunc(NumSeriePos, "SUMA")
			End If

			' The leading code is kept as received. Only the series and number parts change.
			NumActualFactPOS = codigo & "-" & NumSeriePos & "-" & NumFactPos
		Catch ex As Exception
		End Try

		Try
			ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
			MiComando.Connection = ConectarBD
			MiComando.CommandText = "NORVALOR_UpdateCorrelativoCajaFacturaNew"
			MiComando.CommandType = CommandType.StoredProcedure
			MiComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
			MiComando.Parameters.Add("@NumActualFactFiscal", SqlDbType.NVarChar).Value = NumActualFactFiscal
			MiComando.Parameters.Add("@NumSeriePos", SqlDbType.NVarChar).Value = NumSeriePos
			MiComando.Parameters.Add("@NumFactPos", SqlDbType.NVarChar).Value = NumFactPos
			MiComando.Parameters.Add("@NumActualFactPOS", SqlDbType.NVarChar).Value = NumActualFactPOS
			MiComando.Parameters.Add("@FactManual", SqlDbType.Bit).Value = Manual

			MiComando.Connection.Open()
			If (MiComando.ExecuteNonQuery() > 0) Then
				Return "SUCCESSFULL"
			Else
				Return "UNSUCCESSFULL"
			End If
		Catch ex As Exception
			Return ex.Message
		Finally
			ConectarBD.Dispose()
		End Try

	End Function

	''' <summary>
	''' Uses the same POS code-series-number advance and rollover as
	''' UpdateCorrelativoCajaFacturaNew. The second counter advanced here is NumFacturaNF, and it is
	''' written by a different procedure.
	''' </summary>
	<WebMethod(Description:="Actualiza correlativo factura")> _
	Function UpdateCorrelativoCajaNotaEntrega(CodCaja As String, NumActualFactPOS As String, NumFacturaNF As String, Manual As Boolean) As String

		Dim ConectarBD As New SqlConnection
		Dim MiComando As New SqlCommand
		Dim NumFactPos As String
		Dim NumSeriePos As String
		NumFacturaNF = IncDecFunc(NumFacturaNF, "SUMA")

		'Aumenta correlativo de Factura POS
		Try
			Dim result As String() = NumActualFactPOS.Split("-")
			Dim codigo As String = result(0)
			NumSeriePos = result(1)
			NumFactPos = result(2)

			NumFactPos = IncDecFunc(NumFactPos, "SUMA")

			' Same rule: an advanced number above 99999999 resets to "00000001" and advances the
			' series.
			If (CInt(NumFactPos) > 99999999) Then
				NumFactPos = "00000001"
				NumSeriePos = IncDecFunc(NumSeriePos, "SUMA")
			End If

			NumActualFactPOS = codigo & "-" & NumSeriePos & "-" & NumFactPos
		Catch ex As Exception

		End Try

		Try
			ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
			MiComando.Connection = ConectarBD
			MiComando.CommandText = "NORVALOR_UpdateCorrelativoCajaNotaEntrega"
			MiComando.CommandType = CommandType.StoredProcedure
			MiComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
			MiComando.Parameters.Add("@NumFacturaNF", SqlDbType.NVarChar).Value = NumFacturaNF
			MiComando.Parameters.Add("@NumSeriePos", SqlDbType.NVarChar).Value = NumSeriePos
			MiComando.Parameters.Add("@NumFactPos", SqlDbType.NVarChar).Value = NumFactPos
			MiComando.Parameters.Add("@NumActualFactPOS", SqlDbType.NVarChar).Value = NumActualFactPOS
			MiComando.Parameters.Add("@FactManual", SqlDbType.Bit).Value = Manual

			MiComando.Connection.Open()
			If (MiComando.ExecuteNonQuery() > 0) Then
				Return "SUCCESSFULL"
			Else
				Return "UNSUCCESSFULL"
			End If
		Catch ex As Exception
			Return ex.Message
		Finally
			ConectarBD.Dispose()
		End Try

	End Function

	''' <summary>
	''' Takes no parameters and returns the procedure's result sets unchanged. Errors are not caught
	''' here.
	''' </summary>
	<WebMethod(Description:="Devuelve DataSet con las facturas por cobro")> _
	Function GetFacturaCobroAll() As DataSet

		Dim ConectarBD As New SqlConnection
		Dim MiComando As New SqlCommand
		Dim MiAdaptador As New SqlDataAdapter
		Dim MiDataSet As New DataSet

		ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

		MiComando.Connection = ConectarBD
		MiComando.CommandText = "NORVALOR_FACTURACOBRO_SelectAll"
		MiComando.CommandType = CommandType.StoredProcedure

		MiAdaptador.SelectCommand = MiComando

		MiAdaptador.Fill(MiDataSet)
		MiComando.Connection.Close()
		MiComando.Connection.Dispose()
		Return (MiDataSet)

	End Function

	''' <summary>
	''' Uses the same return convention as the other updates: a row count above zero gives
	''' "SUCCESSFULL", zero gives "UNSUCCESSFULL", and an exception gives its message.
	''' </summary>
	<WebMethod(Description:="Actualiza existencia")> _
	Function UpdateExistencia(CodArticulo As String, CodigoAlmacen As String, Existencia As Decimal) As String

		Dim ConectarBD As New SqlConnection
		Dim MiComando As New SqlCommand

		Try
			ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
			MiComando.Connection = ConectarBD
			MiComando.CommandText = "NORVALOR_UpdateExistencia"
			MiComando.CommandType = CommandType.StoredProcedure
			MiComando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
			MiComando.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
			MiComando.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
			MiComando.Connection.Open()
			If (MiComando.ExecuteNonQuery() > 0) Then
				Return "SUCCESSFULL"
			Else
				Return "UNSUCCESSFULL"
			End If
		Catch ex As Exception
			Return ex.Message
		Finally
			ConectarBD.Dispose()
		End Try

	End Function

	''' <summary>
	''' Unlike the update methods, this ignores the affected-row count. It returns "SUCCESSFULL"
	''' whenever the procedure runs without throwing, even if no held invoice matched the three
	''' keys.
	''' </summary>
	<WebMethod(Description:="Elimina una factura en espera")> _
	Function DeleteFacturasEnEspera(NumFactura As String, Rif As String, CodApertura As String) As String

		Dim ConectarBD As New SqlConnection
		Try

			Dim MiComando As New SqlCommand

			ConectarBD.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

			MiComando.Connection = ConectarBD
			MiComando.CommandText = "NORVALOR_DELETE_FACTURA_EnEspera"
			MiComando.CommandType = CommandType.StoredProcedure
			MiComando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
			MiComando.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
			MiComando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
			MiComando.Connection.Open()
			MiComando.ExecuteNonQuery()
			MiComando.Connection.Close()
			MiComando.Connection.Dispose()
			Return "SUCCESSFULL"

		Catch ex As Exception
			Return ex.Message
		Finally
			ConectarBD.Dispose()
		End Try

	End Function

#End Region

End Class
