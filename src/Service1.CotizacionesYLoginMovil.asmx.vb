Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.Web
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Data.OracleClient
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "MetodosMovil"



	''' <summary>
	''' Exposes web methods for a mobile client that insert a single quotation line, read a cash
	''' register, get the next quotation number, list pending invoices and quotations, log a user
	''' in, and read that user's permissions. Each method builds its own SqlConnection from
	''' NORVALOR_BACKOFICE_ConnectionString and runs one stored procedure. Each one writes its
	''' result directly into the HTTP response and ends the request, so the declared String return
	''' value is never what the client receives. The line insert first loads article data and a
	''' warehouse code through other methods of the same class, then fills the procedure's
	''' parameters. No state is shared between calls apart from the database.
	''' </summary>
	<WebMethod(Description:="Envia factura en espera al POS")>
	Public Function CreateUpdateCotizacionMovilLINE(ByVal NumFactura As String, ByVal Tipo As Integer, ByVal CodCliente As String, ByVal CodigoVendedorSAP As String, ByVal NombreVendedorSAP As String, ByVal CodigoVendedorPOS As String, ByVal NombreVendedorPOS As String, ByVal CodCaja As String, ByVal Articulo As String, ByVal Nombre As String, ByVal Cantidad As Integer, ByVal Precio As Decimal, ByVal PrecioUSD As Decimal, ByVal Serial As String, ByVal indice As Integer, ByVal TasaUSD As Decimal, ByVal TasaEUR As Decimal, ByVal TasaCOP As Decimal, ByVal PorcDescuento As Decimal, ByVal MontoDescuento As Decimal, ByVal MontoImpuesto As Decimal, ByVal CodImpuesto As String, ByVal PorcImpuesto As Decimal, ByVal TipoFacturacion As String, ByVal NoFiscal As Boolean, ByVal ListaPrecio As String) As String
		'Function crea factura en plataforma movil
		Dim DS As New DataSet
		Dim ApraturaCaja As New DataSet
		Dim InsertaFactura As String

		'Traemos parametros para saber si descontamos existencia
		DS = GetParametrizacionSelectAll()

		' The connection is opened before any parameter work. Both the success path and the Catch
		' close it, so every exception raised further down still releases it.
		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Try
			conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
			comm.Connection = conn
			comm.Connection.Open()


			'Variables

			comm.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
			' The parameters are declared here without values and assigned by name further down.
			' Each name must match a parameter of NORVALOR_INSERTAR_COTIZACIONLINE, and if a name
			' is missing when it is assigned, the Parameters indexer throws.
			comm.Parameters.Add("@NumLineas", SqlDbType.Int)
			comm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
			comm.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
			comm.Parameters.Add("@Cantidad", SqlDbType.Decimal)
			comm.Parameters.Add("@Precio", SqlDbType.Decimal)
			comm.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
			comm.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
			comm.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
			comm.Parameters.Add("@Exento", SqlDbType.Decimal)
			comm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
			comm.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
			comm.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
			comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
			comm.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
			comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
			comm.Parameters.Add("@Orden", SqlDbType.Int)
			comm.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
			comm.Parameters.Add("@Devolucion", SqlDbType.Bit)
			comm.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
			comm.Parameters.Add("@FechaFactura", SqlDbType.Date)
			comm.Parameters.Add("@CodTecnico", SqlDbType.Int)
			comm.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
			comm.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
			comm.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
			comm.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
			comm.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
			comm.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
			comm.Parameters.Add("@Serial", SqlDbType.NVarChar)
			comm.Parameters.Add("@Imei", SqlDbType.NVarChar)
			comm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
			comm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
			comm.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
			comm.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
			comm.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
			comm.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
			comm.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
			comm.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
			comm.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
			comm.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
			comm.Parameters.Add("@CostoBs", SqlDbType.Decimal)
			comm.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
			comm.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
			comm.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
			comm.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
			comm.Parameters.Add("@AutorizaDesc", SqlDbType.NVarChar)
			comm.Parameters.Add("@AutorizaCambioPrecio", SqlDbType.NVarChar)
			comm.Parameters.Add("@ArtMedible", SqlDbType.Bit)
			comm.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
			comm.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
			comm.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
			comm.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
			comm.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
			comm.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.NVarChar)
			comm.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
			comm.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
			comm.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
			comm.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)

			'End Variables

			'Factura en Espera

			InsertaFactura = "FACTURALINE"

			Dim ds2 As New DataSet
			ds2 = GetClienteSelectRif(CodCliente)

			Dim DSParam As New DataSet
			DSParam = GetParametrizacionSelectAll()

			Dim DSCaja As New DataSet
			DSCaja = GetCajaSelect(CodCaja)

			Dim ConCodAlm As String

			Dim DSArticulo As New DataSet
			' The article lookup is read from two tables: table 0 holds the article's attributes
			' (barcode, Serial, HasImei, Pesable, UMVenta, FactorUM), and table 1 holds a fallback
			' CodigoAlmacen. If table 0 has no rows, the first access below throws and the outer
			' Catch handles it.
			DSArticulo = GetArticuloConsultaPrecio(Articulo)

			' The warehouse code comes from the first stock row for the article. If the stock
			' query returns no rows or throws, the code falls back to the first row of the article
			' lookup's second table. If that fallback also fails, the exception reaches the outer
			' Catch.
			Try
				Dim dsCodAlm As New DataSet
				dsCodAlm = GetExistenciaPOSArticulo(Articulo)
				If dsCodAlm.Tables(0).Rows.Count > 0 Then
					ConCodAlm = dsCodAlm.Tables(0).Rows(0).Item("CodigoAlmacen")
				Else
					ConCodAlm = DSArticulo.Tables(1).Rows(0).Item("CodigoAlmacen")
				End If
			Catch ex As Exception
				ConCodAlm = DSArticulo.Tables(1).Rows(0).Item("CodigoAlmacen")
			End Try


			comm.Parameters("@NumFactura").Value = NumFactura
			' indice is the caller's line number within the quotation, and it is stored as-is.
			' Sending the same indice twice for one NumFactura passes two rows with equal numbers
			' to the procedure.
			comm.Parameters("@NumLineas").Value = indice
			comm.Parameters("@CodArticulo").Value = Articulo
			comm.Parameters("@Descripcion").Value = Nombre
			comm.Parameters("@Cantidad").Value = CDec(Replace(CStr(Cantidad), ".", ","))
			comm.Parameters("@Precio").Value = Precio
			comm.Parameters("@PorcDescuento").Value = PorcDescuento
			comm.Parameters("@MontoDescuento").Value = MontoDescuento
			' The line total is the quantity times the gross price. The discount is sent
			' separately and is not subtracted here: Cantidad 3 at Precio 10 gives 30 whatever
			' MontoDescuento is.
			comm.Parameters("@TotalLinea").Value = Cantidad * Precio
			comm.Parameters("@Exento").Value = 0
			comm.Parameters("@CodigoAlmacen").Value = ConCodAlm
			comm.Parameters("@CodBarra").Value = DSArticulo.Tables(0).Rows(0).Item("CodBarra")
			comm.Parameters("@MontoImpuesto").Value = MontoImpuesto
			comm.Parameters("@CodCaja").Value = CodCaja
			comm.Parameters("@CodImpuesto").Value = CodImpuesto
			' The opening code, order, return flag, technician, and promotion and cost fields are
			' fixed values. A mobile quotation line therefore never carries these from the caller.
			comm.Parameters("@CodApertura").Value = "000001"
			comm.Parameters("@Orden").Value = 1
			comm.Parameters("@PorcImpuesto").Value = PorcImpuesto
			comm.Parameters("@Devolucion").Value = False
			comm.Parameters("@NumNotaCredito").Value = ""
			comm.Parameters("@FechaFactura").Value = Date.Today
			comm.Parameters("@CodTecnico").Value = 0
			comm.Parameters("@NomTecnico").Value = ""
			comm.Parameters("@TipoFacturacion").Value = TipoFacturacion
			comm.Parameters("@PrecioUSD").Value = PrecioUSD
			' The USD amounts are the local amounts divided by TasaUSD, for example a 30 total at
			' a rate of 5 gives 6. A TasaUSD of 0 makes the Decimal division throw, and the client
			' then receives the exception text from the Catch.
			comm.Parameters("@TotalLineaUSD").Value = (Cantidad * Precio) / TasaUSD
			comm.Parameters("@IvaUSD").Value = MontoImpuesto / TasaUSD
			comm.Parameters("@DescuentoUSD").Value = MontoDescuento / TasaUSD
			comm.Parameters("@Serial").Value = Serial
			comm.Parameters("@Imei").Value = ""
			comm.Parameters("@TasaUSD").Value = TasaUSD
			comm.Parameters("@TasaEUR").Value = TasaEUR
			comm.Parameters("@TasaCOP").Value = TasaCOP
			comm.Parameters("@TienePromocion").Value = ""
			comm.Parameters("@ModPromocion").Value = "0"
			comm.Parameters("@CodPromocion").Value = ""
			comm.Parameters("@PorcDescPro").Value = 0
			comm.Parameters("@CantidadLlevar").Value = 0
			comm.Parameters("@CantidadPagar").Value = 0
			comm.Parameters("@CantidadMaximaExistencia").Value = 0
			comm.Parameters("@CostoBs").Value = 0
			comm.Parameters("@CostoUsd").Value = 0
			' Any Serial value other than "NO", in any letter case, marks the article as
			' serialized. The same rule is applied to Pesable for ArtMedible further down.
			comm.Parameters("@ArtSerializado").Value = IIf(DSArticulo.Tables(0).Rows(0).Item("Serial").ToUpper = "NO", False, True)
			comm.Parameters("@ArtIMEI").Value = DSArticulo.Tables(0).Rows(0).Item("HasImei")
			comm.Parameters("@CodCombo").Value = ""
			comm.Parameters("@AutorizaDesc").Value = ""
			comm.Parameters("@AutorizaCambioPrecio").Value = ""
			comm.Parameters("@ArtMedible").Value = IIf(DSArticulo.Tables(0).Rows(0).Item("Pesable").ToUpper = "NO", False, True)
			comm.Parameters("@ArtUMVenta").Value = DSArticulo.Tables(0).Rows(0).Item("UMVenta")
			comm.Parameters("@ArtFactorUM").Value = DSArticulo.Tables(0).Rows(0).Item("FactorUM")
			comm.Parameters("@CodigoListaPrecio").Value = ListaPrecio
			comm.Parameters("@CodVendedorPOS").Value = CodigoVendedorPOS
			comm.Parameters("@NumFactFiscal").Value = CodCliente
			comm.Parameters("@AplicoDescuentoEspecial").Value = False
			' The unit prices include tax: Precio 100 with PorcImpuesto 16 gives 100 + 100 × 0.16
			' = 116. The USD price is treated the same way.
			comm.Parameters("@PrecioUnt").Value = Precio + (Precio * (PorcImpuesto / 100))
			comm.Parameters("@PrecioUntUSD").Value = PrecioUSD + (PrecioUSD * (PorcImpuesto / 100))
			comm.Parameters("@CodListaArtAlt").Value = ""
			' The total in base units is the quantity times the article's unit-of-measure factor,
			' for example 2 units with FactorUM 12 give 24.
			comm.Parameters("@TotalCantidadXUndMed").Value = CDec(Replace(CStr(Cantidad), ".", ",")) * DSArticulo.Tables(0).Rows(0).Item("FactorUM")

			comm.CommandType = CommandType.StoredProcedure
			comm.CommandText = "NORVALOR_INSERTAR_COTIZACIONLINE"
			comm.ExecuteNonQuery()
			comm.Connection.Close()

			comm.Connection.Dispose()

			'End Factura


			'Return JSON

			HttpContext.Current.Response.ContentType = "application/json"
			' On success the body is the JSON string "SUCCESSFUL" rather than a serialized result.
			' After the flush, SuppressContent and CompleteRequest stop ASP.NET from appending the
			' web-service framework's own output for the function's Nothing return.
			HttpContext.Current.Response.Write(JsonConvert.SerializeObject("SUCCESSFULL"))
			HttpContext.Current.Response.Flush()
			HttpContext.Current.Response.SuppressContent = True
			HttpContext.Current.ApplicationInstance.CompleteRequest()

			'End Return JSON

		Catch ex As Exception

			' On any failure, including missing lookup rows or a zero rate, the connection is
			' closed and the full exception text, stack included, is sent back as a JSON string
			' through the same flush-and-suppress sequence.
			conn.Close()
			conn.Dispose()
			HttpContext.Current.Response.ContentType = "application/json"
			HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ex.ToString))
			HttpContext.Current.Response.Flush()
			HttpContext.Current.Response.SuppressContent = True
			HttpContext.Current.ApplicationInstance.CompleteRequest()

		End Try

	End Function


	<WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cajas, Recibe como Parametro Id. de la caja")>
	<ScriptMethod([ResponseFormat]:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
	Public Function GetCajaSelectMovil(ByVal CodCaja As String) As String

		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Dim ds As New DataSet
		Dim da As New SqlDataAdapter

		' The connection is never opened explicitly. SqlDataAdapter.Fill opens a closed connection
		' for the query and closes it again afterwards.
		conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
		comm.Connection = conn
		comm.CommandText = "sp_NORVALOR_CAJA_SelectRow"
		comm.CommandType = CommandType.StoredProcedure
		comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
		da.SelectCommand = comm
		da.Fill(ds)
		comm.Connection.Close()
		comm.Connection.Dispose()

		' Almacenamos el DataSet en el Objeto de Contexto para 
		' que la Aplicación que consuma el WebService pueda
		' accederlo desde la propiedad Context.Current.Response
		HttpContext.Current.Response.ContentType = "application/json"
		HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
		' Response.End ends the request at this point, so the function never reaches a Return. The
		' serialized DataSet written just before is the whole reply.
		HttpContext.Current.Response.End()
	End Function

	<WebMethod(Description:="Devuelve DataSet con Proximo Numero  de nota de entrega")>
	<ScriptMethod([ResponseFormat]:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
	Public Function GetNextCorrelativoCotizacionMovil(ByVal CodCaja As String) As String

		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Dim ds As New DataSet
		Dim da As New SqlDataAdapter
		Dim result As String

		conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
		comm.Connection = conn
		comm.CommandText = "NORVALOR_POSGetNextCotizacion"
		comm.CommandType = CommandType.StoredProcedure
		comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
		da.SelectCommand = comm
		da.Fill(ds)
		' There are three outcomes. With no rows, the reply is an empty string. With a NULL first
		' value, meaning no quotation exists yet for the register, the reply is the first number,
		' CT-00000001. Otherwise the procedure's value is passed through unchanged.
		If ds.Tables(0).Rows.Count > 0 Then
			If IsDBNull(ds.Tables(0).Rows(0)(0)) = True Then
				result = "CT-" + "00000001"
			Else
				result = ds.Tables(0).Rows(0)(0)
			End If
		Else
			result = ""
		End If
		comm.Connection.Close()
		comm.Connection.Dispose()

		' Almacenamos el resultado en el Objeto de Contexto para 
		' que la Aplicación que consuma el WebService pueda
		' accederlo desde la propiedad Context.Current.Response
		HttpContext.Current.Response.ContentType = "application/json"
		' The number is written as raw text and is not passed through JsonConvert. The body is
		' therefore the bare string, for example CT-00000001, without JSON quotes, unlike the
		' other methods, which serialize.
		HttpContext.Current.Response.Write(result)
		HttpContext.Current.Response.End()
	End Function

	<WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
	<ScriptMethod([ResponseFormat]:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
	Public Function FacturasenEsperaMovil(ByVal NumFactura As String) As String
		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Dim command As New SqlCommand()
		Dim ds As New DataSet
		Dim da As New SqlDataAdapter

		conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
		comm.Connection = conn
		' The procedure receives the invoice number, and all of its result sets are returned to
		' the client as tables of the serialized DataSet.
		comm.CommandText = "NORVALOR_FACTURAHDR_en_Espera_SelectCedula"
		comm.CommandType = CommandType.StoredProcedure
		comm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura

		da.SelectCommand = comm
		da.Fill(ds)
		comm.Connection.Close()
		comm.Connection.Dispose()

		' Almacenamos el DataSet en el Objeto de Contexto para 
		' que la Aplicación que consuma el WebService pueda
		' accederlo desde la propiedad Context.Current.Response
		HttpContext.Current.Response.ContentType = "application/json"
		HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
		HttpContext.Current.Response.End()

	End Function

	<WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
	<ScriptMethod([ResponseFormat]:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
	Public Function GetCotizacionMovil(ByVal NumCotizacion As String) As String
		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Dim command As New SqlCommand()
		Dim ds As New DataSet
		Dim da As New SqlDataAdapter

		conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
		comm.Connection = conn
		' This method has the same flow as FacturasenEsperaMovil but queries the quotation header
		' procedure, keyed by quotation number instead of invoice number.
		comm.CommandText = "NORVALOR_COTIZACIONHDR_en_Espera_SelectCedula"
		comm.CommandType = CommandType.StoredProcedure
		comm.Parameters.Add("@NumCotizacion", SqlDbType.NVarChar).Value = NumCotizacion

		da.SelectCommand = comm
		da.Fill(ds)
		comm.Connection.Close()
		comm.Connection.Dispose()

		' Almacenamos el DataSet en el Objeto de Contexto para 
		' que la Aplicación que consuma el WebService pueda
		' accederlo desde la propiedad Context.Current.Response
		HttpContext.Current.Response.ContentType = "application/json"
		HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
		HttpContext.Current.Response.End()

	End Function

	' Metodo para el login en app
	<WebMethod(Description:="Recibe ID de Usuario y Devuelve Dataset si existe o no")>
	<ScriptMethod([ResponseFormat]:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
	Public Function LoginMovilNORVALOR(ByVal Pass As String) As String

		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Dim ds As New DataSet
		Dim da As New SqlDataAdapter

		conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
		comm.Connection = conn
		comm.CommandText = "SPLogin"
		comm.CommandType = CommandType.StoredProcedure
		' The plain password is passed through Encripta before it is sent. The stored procedure
		' therefore compares the transformed value and never sees the text the client typed.
		comm.Parameters.Add("@Pass", SqlDbType.NVarChar).Value = Encripta(Pass)
		' This method opens the connection itself, unlike the others, and the Finally ensures it
		' is closed even when Fill throws. The exception then propagates without a JSON reply.
		comm.Connection.Open()
		da.SelectCommand = comm
		Try
			da.Fill(ds)
		Finally
			comm.Connection.Close()
		End Try
		comm.Connection.Dispose()

		' Almacenamos el DataSet en el Objeto de Contexto para 
		' que la Aplicación que consuma el WebService pueda
		' accederlo desde la propiedad Context.Current.Response
		HttpContext.Current.Response.ContentType = "application/json"
		' The client receives whatever tables SPLogin returns and must interpret them itself to
		' decide whether the login succeeded. This method applies no check of its own.
		HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
		HttpContext.Current.Response.End()

	End Function
	'--------------------------
	' Metodo para obtener los permisos de un usuario en especifico
	<WebMethod(Description:="Devuelve DataSet con la consulta de un los permisos de un usuario en especifico")>
	<ScriptMethod([ResponseFormat]:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
	Public Function GetPermisosUsuarioMovil(ByVal UserID As String) As String
		Dim conn As New SqlConnection()
		Dim comm As New SqlCommand()
		Dim ds As New DataSet
		Dim da As New SqlDataAdapter

		conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
		comm.Connection = conn
		comm.CommandText = "NORVALOR_GET_SEGURIDADFRONT_By_UserID"
		comm.CommandType = CommandType.StoredProcedure
		' UserID is passed through as text. Which permissions come back depends entirely on the
		' rows NORVALOR_GET_SEGURIDADFRONT_By_UserID returns for that ID.
		comm.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = UserID
		da.SelectCommand = comm
		da.Fill(ds)
		comm.Connection.Close()
		comm.Connection.Dispose()

		' Almacenamos el DataSet en el Objeto de Contexto para 
		' que la Aplicación que consuma el WebService pueda
		' accederlo desde la propiedad Context.Current.Response
		HttpContext.Current.Response.ContentType = "application/json"
		HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
		HttpContext.Current.Response.End()
	End Function
#End Region

End Class
