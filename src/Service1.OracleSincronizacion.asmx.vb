Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Web.Script.Serialization
Imports System.Data.OracleClient
Imports System.Math
Imports System.Drawing
Imports WSPOS.Utility
Imports System.Web.UI.WebControls

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "SINCRONIZACION ORACLE"

    ''' <summary>
    ''' Upserts one POS article for each row of the first table in Datos, with fixed defaults for
    ''' most catalog fields. It returns "SUCCESSFULL", or "UNSUCCESSFULL" followed directly by the
    ''' exception text when any row fails. Rows written before the failure stay written, because the
    ''' loop runs without a transaction.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim CodListaPrecio As String
        Dim TasaDolar As Decimal
        Dim PuertoLibreImpuesto As Boolean = False


        ' The first row of parametrization table 0 supplies the settings used below. TasaDolar is
        ' the factor that turns each USD price into the local-currency @Precio.
        CodListaPrecio = GetParametrizacionSelectAll.Tables(0).Rows(0)("CodListaPrecio")
        TasaDolar = GetParametrizacionSelectAll.Tables(0).Rows(0)("TasaDolar")
        PuertoLibreImpuesto = GetParametrizacionSelectAll.Tables(0).Rows(0)("PuertoLibreImpuesto")


        Dim DBNorvalorBackOffice As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter
        Dim Ds As New Data.DataSet
        Dim DS2 As New Data.DataSet
        Dim Query As String


        Dim DBBackOffice As New SqlConnection
        Dim BackOfficeCmd As New SqlCommand
        Dim BackOfficeAdapter As New SqlDataAdapter

        ' Both connection objects get the same back-office connection string. Every command in
        ' this method actually runs on DBBackOffice through BackOfficeCmd.
        DBBackOffice.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        BackOfficeCmd.Connection = DBBackOffice

        DBNorvalorBackOffice.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = DBBackOffice

        BackOfficeCmd.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        BackOfficeCmd.CommandType = CommandType.StoredProcedure

        BackOfficeAdapter.SelectCommand = BackOfficeCmd
        ' Fill opens and closes the connection by itself when it starts closed. That leaves the
        ' connection closed again, so the explicit Open before the loop does not fail.
        BackOfficeAdapter.Fill(Ds)


        Query = ""

        ' When Datos has no tables, no article is written and the method still reports success. A
        ' first table with zero rows also skips the loop.
        If Datos.Tables.Count > 0 Then

            ' One open connection serves every row of the loop. Each upsert commits on its own as
            ' soon as it executes.
            BackOfficeCmd.Connection.Open()
            Try
                Dim indice As Integer
                For indice = 0 To Datos.Tables(0).Rows.Count - 1 Step 1

                    ' The command object is reused for every row, so its parameters must be
                    ' cleared. Without this, the parameters from the previous row would stay and
                    ' be added again under the same names.
                    BackOfficeCmd.Parameters.Clear()
                    BackOfficeCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("NO_ARTI")
                    BackOfficeCmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("DESCRIPCION")
                    BackOfficeCmd.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("GRUPO")
                    BackOfficeCmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = "01"
                    ' A UPC of "0" or empty makes the article code serve as the barcode. The same
                    ' test further down sets @Existencia to 1 for such rows and to 0 for rows with
                    ' a real UPC.
                    If Datos.Tables(0).Rows(indice)("UPC").ToString = "0" Or Datos.Tables(0).Rows(indice)("UPC").ToString = "" Then
                        BackOfficeCmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("NO_ARTI")
                    Else
                        BackOfficeCmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("UPC")
                    End If

                    ' The default warehouse code comes from the first row of the parametrization's
                    ' second table. It is read again for each article.
                    BackOfficeCmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = GetParametrizacionSelectAll.Tables(1).Rows(0)("CodigoAlmacen")

                    If Datos.Tables(0).Rows(indice)("UPC").ToString = "0" Or Datos.Tables(0).Rows(indice)("UPC").ToString = "" Then
                        BackOfficeCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                    Else
                        BackOfficeCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                    End If
                    BackOfficeCmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                    Dim Precio As Decimal
                    ' DatosIVA is assigned here but declared outside this method. The first cell
                    ' of its first table is treated as a tax percentage.
                    DatosIVA = GetImpuestoPos()

                    ' Only rows whose APLICA_IMPUESTO is "G" get the tax taken out of the price
                    ' and are sent as "IVA" and not exempt. Every other value counts as "IVA_EXE"
                    ' and exempt, with the price kept as sent.
                    If Datos.Tables(0).Rows(indice)("APLICA_IMPUESTO") = "G" Then
                        ' Example: PRECIO "11.60" becomes "11,60". With a tax of 16, the divisor
                        ' is FormatNumber(1.16, 2). 11.60 / 1.16 = 10, and the result is rounded
                        ' to 2 decimals, so Precio = 10. The point-to-comma swap lets the text
                        ' convert as a decimal under a culture whose decimal separator is the
                        ' comma.
                        Precio = FormatNumber(Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",") / FormatNumber(((CDec(DatosIVA.Tables(0).Rows(0)(0)) / 100) + 1), 2), 2)

                        BackOfficeCmd.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                        BackOfficeCmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                    Else
                        Precio = Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",")
                        BackOfficeCmd.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                        BackOfficeCmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                    End If

                    BackOfficeCmd.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = "PZA"
                    BackOfficeCmd.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = "1"
                    BackOfficeCmd.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = "NO"
                    BackOfficeCmd.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                    BackOfficeCmd.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                    ' Example: Precio 10 with TasaDolar 36.5 sends @Precio 365 in local currency.
                    ' @PrecioUsd keeps the 10, and @CodMoneda marks the row as USD.
                    BackOfficeCmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio * TasaDolar
                    BackOfficeCmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Precio
                    BackOfficeCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    BackOfficeCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    BackOfficeCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    BackOfficeCmd.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Clase")

                    BackOfficeCmd.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = 0
                    BackOfficeCmd.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = True
                    BackOfficeCmd.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                    BackOfficeCmd.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = True
                    BackOfficeCmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                    BackOfficeCmd.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Clase")
                    BackOfficeCmd.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    BackOfficeCmd.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    BackOfficeCmd.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    BackOfficeCmd.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Color", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = "UNIDAD"
                    BackOfficeCmd.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                    BackOfficeCmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "NO"
                    BackOfficeCmd.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = False
                    BackOfficeCmd.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    BackOfficeCmd.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    BackOfficeCmd.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = "N/A"
                    BackOfficeCmd.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                    BackOfficeCmd.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                    ' The expiry date is set to the current day even though the article is marked
                    ' non-perishable with an empty lot.
                    BackOfficeCmd.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = Date.Today
                    BackOfficeCmd.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0
                    BackOfficeCmd.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = "DEFAULT"
                    BackOfficeCmd.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = "PZA"
                    BackOfficeCmd.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = 1
                    BackOfficeCmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                    ' CommandText must be set again for each row. The same command first ran the
                    ' warehouse-parametrization procedure, and the type is reset with it.
                    BackOfficeCmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosOracle"
                    BackOfficeCmd.CommandType = CommandType.StoredProcedure
                    BackOfficeCmd.ExecuteNonQuery()
                Next

                ' The connection is closed and disposed only after the last row. The catch block
                ' repeats this so that a failing row also releases it.
                BackOfficeCmd.Connection.Close()
                BackOfficeCmd.Connection.Dispose()
                Ds.Tables.Clear()

            Catch ex As Exception
                BackOfficeCmd.Connection.Close()
                BackOfficeCmd.Connection.Dispose()
                ' The exception text is appended right after the status word with no separator,
                ' and it includes the stack trace. A caller can only tell the two outcomes apart
                ' by the prefix.
                Return "UNSUCCESSFULL" + ex.ToString
            End Try
        End If
        Return "SUCCESSFULL"
    End Function
    ''' <summary>
    ''' Replaces the whole NORVALOR_SAP_ALMACEN table with the warehouses in the first table of
    ''' Datos. The delete and every upsert run in a single transaction. An exception is not caught,
    ''' so it reaches the caller.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Public Function SincronizarAlmacenOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim NORVALOR_BACKOFICE As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter

        If Datos.Tables.Count > 0 Then

            If Datos.Tables(0).Rows.Count > 0 Then

                NORVALOR_BACKOFICE.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                SqlCmd.Connection = NORVALOR_BACKOFICE
                SqlCmd.Connection.Open()
                ' The transaction covers the delete and all inserts. If any row fails, Commit is
                ' never reached, and closing the connection in Finally discards the pending work,
                ' so the old warehouse list survives intact.
                SqlCmd.Transaction = SqlCmd.Connection.BeginTransaction()
                Try

                ' The delete runs first so that warehouses missing from the incoming data
                ' disappear. The per-row upsert procedure would otherwise only add or update them.
                SqlCmd.CommandText = "DELETE NORVALOR_SAP_ALMACEN"
                SqlCmd.ExecuteNonQuery()


                ' The loop counter is a Decimal, which is converted to an integer row index on
                ' each access.
                For indice As Decimal = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    SqlCmd.Parameters.Clear()
                    SqlCmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Codigo")
                    SqlCmd.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Descripcion")
                    SqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ' A DBNull flag gives EsTienda True. Otherwise EsTienda is True unless the
                    ' flag is "S" in any case: "s" or "S" gives False, and "N" gives True. IIf
                    ' evaluates both branches, but DBNull.ToString returns an empty string, so the
                    ' null case does not throw.
                    SqlCmd.Parameters.Add("@EsTienda", SqlDbType.Bit).Value = IIf(IsDBNull(Datos.Tables(0).Rows(indice)("IND_TIENDA_NORVALOR")), True, Datos.Tables(0).Rows(indice)("IND_TIENDA_NORVALOR").ToString.ToUpper <> "S")
                    SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.ExecuteNonQuery()
                Next
                ' Commit happens only after every row has succeeded, so the table is never left
                ' half-loaded.
                SqlCmd.Transaction.Commit()
                Finally
                    SqlCmd.Connection.Close()
                End Try

            End If

        End If

        ' When Datos is empty, the connection was never assigned and stays Nothing, so this check
        ' is needed. After the Finally block it closes an already closed connection, which has no
        ' effect, and then disposes it.
        If SqlCmd.Connection IsNot Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"
    End Function
    ''' <summary>
    ''' Upserts stock quantities per article and warehouse from the first table of Datos. There is
    ''' no transaction, so rows processed before a failure remain. Any exception propagates to the
    ''' caller after the connection is released.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")>
    Public Function SincronizarExistenciaOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim NORVALOR_BACKOFICE As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter

        If Datos.Tables.Count > 0 Then

            If Datos.Tables(0).Rows.Count > 0 Then

                NORVALOR_BACKOFICE.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                SqlCmd.Connection = NORVALOR_BACKOFICE
                SqlCmd.Connection.Open()
                Try

                ' Each row carries the article code, the warehouse code ("Bodega") and the
                ' quantity. The stored procedure decides whether each one inserts or updates.
                For indice As Decimal = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    SqlCmd.Parameters.Clear()
                    SqlCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("No_Arti")
                    SqlCmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Bodega")
                    ' The quantity text has its point swapped for a comma, as with prices, before
                    ' it is bound to the decimal parameter.
                    SqlCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(indice)("Existencia"), ".", ",")
                    SqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistencia"
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.ExecuteNonQuery()
                Next
                Finally
                    ' The connection is disposed in Finally. This is the only cleanup when a row
                    ' throws, because no Catch block exists and the exception leaves the method
                    ' from here.
                    SqlCmd.Connection.Close()
                    SqlCmd.Connection.Dispose()
                End Try

            End If

        End If

        ' The connection is still Nothing when Datos has no tables or rows. In the other cases it
        ' was already closed and disposed above, and closing it again has no effect.
        If SqlCmd.Connection IsNot Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Updates only the price-list entries for each article, using the same tax removal and dollar
    ''' conversion as the full article sync. It does not touch the catalog fields and reports
    ''' failures the same way.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosOraclePrecios(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim CodListaPrecio As String
        Dim TasaDolar As Decimal


        ' This method reads only the dollar rate from the parametrization to convert prices. It
        ' does not read the free-port flag.
        CodListaPrecio = GetParametrizacionSelectAll.Tables(0).Rows(0)("CodListaPrecio")
        TasaDolar = GetParametrizacionSelectAll.Tables(0).Rows(0)("TasaDolar")

        Dim DBNorvalorBackOffice As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter
        Dim Ds As New Data.DataSet
        Dim DS2 As New Data.DataSet
        Dim Query As String

        Dim DBBackOffice As New SqlConnection
        Dim BackOfficeCmd As New SqlCommand
        Dim BackOfficeAdapter As New SqlDataAdapter


        DBBackOffice.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        BackOfficeCmd.Connection = DBBackOffice

        DBNorvalorBackOffice.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = DBBackOffice
        BackOfficeCmd.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        BackOfficeCmd.CommandType = CommandType.StoredProcedure

        BackOfficeAdapter.SelectCommand = BackOfficeCmd
        ' The parametrization procedure runs once through the adapter before the loop reuses the
        ' same command for the price procedure.
        BackOfficeAdapter.Fill(Ds)


        Query = ""

        If Datos.Tables.Count > 0 Then
            ' Unlike the full article sync, this method also skips the loop when the first table
            ' has zero rows.
            If Datos.Tables(0).Rows.Count > 0 Then

                BackOfficeCmd.Connection.Open()
                Try
                    Dim indice As Integer

                    For indice = 0 To Datos.Tables(0).Rows.Count - 1 Step 1


                        BackOfficeCmd.Parameters.Clear()
                        Dim Precio As Decimal
                        ' The tax percentage is fetched again for every row, and the price is
                        ' derived before any parameter is bound.
                        DatosIVA = GetImpuestoPos()


                        If Datos.Tables(0).Rows(indice)("APLICA_IMPUESTO") = "G" Then
                            ' This uses the same formula as the full sync. For example, "23.20"
                            ' with a tax of 16 gives 23.20 / 1.16 = 20.00.
                            Precio = FormatNumber(Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",") / FormatNumber(((CDec(DatosIVA.Tables(0).Rows(0)(0)) / 100) + 1), 2), 2)
                        Else
                            Precio = Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",")

                        End If

                        ' Every price goes to list "01" in USD, with a zero cost. The current
                        ' time, not just the date, is stamped on the row.
                        BackOfficeCmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = "01"
                        BackOfficeCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("NO_ARTI")
                        BackOfficeCmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio * TasaDolar
                        BackOfficeCmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Precio
                        BackOfficeCmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                        BackOfficeCmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                        BackOfficeCmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = GetParametrizacionSelectAll.Tables(1).Rows(0)("CodigoAlmacen")
                        BackOfficeCmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = DateTime.Now
                        BackOfficeCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                        ' CommandText is set inside the loop because the command last ran the
                        ' parametrization procedure.
                        BackOfficeCmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        BackOfficeCmd.CommandType = CommandType.StoredProcedure
                        BackOfficeCmd.ExecuteNonQuery()
                    Next

                    BackOfficeCmd.Connection.Close()
                    BackOfficeCmd.Connection.Dispose()
                    Ds.Tables.Clear()

                Catch ex As Exception
                    BackOfficeCmd.Connection.Close()
                    BackOfficeCmd.Connection.Dispose()
                    ' A failing row stops the loop. Prices already written stay, and the caller
                    ' receives the exception text after "UNSUCCESSFULL".
                    Return "UNSUCCESSFULL" + ex.ToString
                End Try
            End If
        End If
        Return "SUCCESSFULL"
    End Function
    ''' <summary>
    ''' Replaces the whole chart of accounts in NORVALOR_SAP_PLANDECUENTA with the accounts in
    ''' Datos, using the same delete-then-upsert transaction as the warehouse sync. Any failure
    ''' rolls everything back and propagates.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las cuentas contables de SAP B1 con el POS")>
    Public Function SincronizarPlandeCuentaOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim NORVALOR_BACKOFICE As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter

        If Datos.Tables.Count > 0 Then

            If Datos.Tables(0).Rows.Count > 0 Then

                NORVALOR_BACKOFICE.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                SqlCmd.Connection = NORVALOR_BACKOFICE
                SqlCmd.Connection.Open()
                ' The delete and all the inserts share this transaction, so a failure part-way
                ' through leaves the previous chart of accounts in place.
                SqlCmd.Transaction = SqlCmd.Connection.BeginTransaction()
                Try

                SqlCmd.CommandText = "DELETE NORVALOR_SAP_PLANDECUENTA"
                SqlCmd.ExecuteNonQuery()


                For indice As Decimal = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    SqlCmd.Parameters.Clear()
                    SqlCmd.Parameters.Add("@CodigoCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Cuenta")
                    SqlCmd.Parameters.Add("@DescripcionCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Descri")
                    ' Every incoming account is stored with credit-card flag and payment-form id
                    ' "0". Any existing value is lost, because the table was emptied first.
                    SqlCmd.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar).Value = "0"
                    SqlCmd.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar).Value = "0"
                    SqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdatePlandeCuenta"
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.ExecuteNonQuery()
                Next
                ' Commit is reached only when every account row has executed without an exception.
                SqlCmd.Transaction.Commit()
                Finally
                    SqlCmd.Connection.Close()
                End Try

            End If

        End If

        ' This guards the case where no connection was assigned because Datos was empty. Otherwise
        ' it only disposes the connection that Finally already closed.
        If SqlCmd.Connection IsNot Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"
    End Function
#End Region


End Class
