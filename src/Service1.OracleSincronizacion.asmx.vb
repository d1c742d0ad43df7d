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

    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim CodListaPrecio As String
        Dim TasaDolar As Decimal
        Dim PuertoLibreImpuesto As Boolean = False


        CodListaPrecio = GetParametrizacionSelectAll.Tables(0).Rows(0)("CodListaPrecio")
        TasaDolar = GetParametrizacionSelectAll.Tables(0).Rows(0)("TasaDolar")
        PuertoLibreImpuesto = GetParametrizacionSelectAll.Tables(0).Rows(0)("PuertoLibreImpuesto")


        Dim DBNorvalorBackOffice As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter
        Dim Ds As New Data.DataSet
        Dim DS2 As New Data.DataSet
        Dim Query As String


        Dim DBSap As New SqlConnection
        Dim SapCmd As New SqlCommand
        Dim SapAdapter As New SqlDataAdapter

        DBSap.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SapCmd.Connection = DBSap

        DBNorvalorBackOffice.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = DBSap

        SapCmd.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        SapCmd.CommandType = CommandType.StoredProcedure

        SapAdapter.SelectCommand = SapCmd
        SapAdapter.Fill(Ds)


        Query = ""

        If Datos.Tables.Count > 0 Then

            SapCmd.Connection.Open()
            Try
                Dim indice As Integer
                For indice = 0 To Datos.Tables(0).Rows.Count - 1 Step 1

                    SapCmd.Parameters.Clear()
                    SapCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("NO_ARTI")
                    SapCmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("DESCRIPCION")
                    SapCmd.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("GRUPO")
                    SapCmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = "01"
                    If Datos.Tables(0).Rows(indice)("UPC") = "0" Or Datos.Tables(0).Rows(indice)("UPC") = "" Then
                        SapCmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("NO_ARTI")
                    Else
                        SapCmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("UPC")
                    End If

                    SapCmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = GetParametrizacionSelectAll.Tables(1).Rows(0)("CodigoAlmacen")

                    If Datos.Tables(0).Rows(indice)("UPC") = "0" Or Datos.Tables(0).Rows(indice)("UPC") = "" Then
                        SapCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                    Else
                        SapCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                    End If
                    SapCmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                    Dim Precio As Decimal
                    DatosIVA = GetImpuestoPos()

                    If Datos.Tables(0).Rows(indice)("APLICA_IMPUESTO") = "G" Then
                        Precio = FormatNumber(Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",") / FormatNumber(((CDec(DatosIVA.Tables(0).Rows(0)(0)) / 100) + 1), 2), 2)

                        SapCmd.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                        SapCmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                    Else
                        Precio = Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",")
                        SapCmd.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                        SapCmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                    End If

                    SapCmd.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = "PZA"
                    SapCmd.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = "1"
                    SapCmd.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = "NO"
                    SapCmd.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                    SapCmd.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                    SapCmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio * TasaDolar
                    SapCmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Precio
                    SapCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SapCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SapCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                    SapCmd.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Clase")

                    SapCmd.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = 0
                    SapCmd.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = True
                    SapCmd.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                    SapCmd.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = True
                    SapCmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                    SapCmd.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Clase")
                    SapCmd.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    SapCmd.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    SapCmd.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    SapCmd.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Color", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = "UNIDAD"
                    SapCmd.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                    SapCmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "NO"
                    SapCmd.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = False
                    SapCmd.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    SapCmd.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Categoria")
                    SapCmd.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = "N/A"
                    SapCmd.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                    SapCmd.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                    SapCmd.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = Date.Today
                    SapCmd.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0
                    SapCmd.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = "DEFAULT"
                    SapCmd.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = "PZA"
                    SapCmd.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = 1
                    SapCmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                    SapCmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosOracle"
                    SapCmd.CommandType = CommandType.StoredProcedure
                    SapCmd.ExecuteNonQuery()
                Next

                SapCmd.Connection.Close()
                SapCmd.Connection.Dispose()
                Ds.Tables.Clear()

            Catch ex As Exception
                SapCmd.Connection.Close()
                SapCmd.Connection.Dispose()
                Return "UNSUCCESSFULL" + ex.ToString
            End Try
        End If
        Return "SUCCESSFULL"
    End Function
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
                SqlCmd.Transaction = SqlCmd.Connection.BeginTransaction()
                Try

                SqlCmd.CommandText = "DELETE NORVALOR_SAP_ALMACEN"
                SqlCmd.ExecuteNonQuery()


                For indice As Decimal = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    SqlCmd.Parameters.Clear()
                    SqlCmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Codigo")
                    SqlCmd.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Descripcion")
                    SqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    SqlCmd.Parameters.Add("@EsTienda", SqlDbType.Bit).Value = IIf(IsDBNull(Datos.Tables(0).Rows(indice)("IND_TIENDA_NORVALOR")), True, Datos.Tables(0).Rows(indice)("IND_TIENDA_NORVALOR").ToString.ToUpper <> "S")
                    SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.ExecuteNonQuery()
                Next
                SqlCmd.Transaction.Commit()
                Finally
                    SqlCmd.Connection.Close()
                End Try

            End If

        End If

        If SqlCmd.Connection IsNot Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"
    End Function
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

                For indice As Decimal = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    SqlCmd.Parameters.Clear()
                    SqlCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("No_Arti")
                    SqlCmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Bodega")
                    SqlCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(indice)("Existencia"), ".", ",")
                    SqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistencia"
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.ExecuteNonQuery()
                Next
                Finally
                    SqlCmd.Connection.Close()
                    SqlCmd.Connection.Dispose()
                End Try

            End If

        End If

        If SqlCmd.Connection IsNot Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"
    End Function

    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosOraclePrecios(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As Data.DataSet) As String
        'Declaracion de Objetos para la conexion
        Dim CodListaPrecio As String
        Dim TasaDolar As Decimal


        CodListaPrecio = GetParametrizacionSelectAll.Tables(0).Rows(0)("CodListaPrecio")
        TasaDolar = GetParametrizacionSelectAll.Tables(0).Rows(0)("TasaDolar")

        Dim DBNorvalorBackOffice As New SqlConnection
        Dim SqlCmd As New SqlCommand
        Dim DataAdaptor As New SqlDataAdapter
        Dim Ds As New Data.DataSet
        Dim DS2 As New Data.DataSet
        Dim Query As String

        Dim DBSap As New SqlConnection
        Dim SapCmd As New SqlCommand
        Dim SapAdapter As New SqlDataAdapter


        DBSap.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SapCmd.Connection = DBSap

        DBNorvalorBackOffice.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SqlCmd.Connection = DBSap
        SapCmd.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        SapCmd.CommandType = CommandType.StoredProcedure

        SapAdapter.SelectCommand = SapCmd
        SapAdapter.Fill(Ds)


        Query = ""

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then

                SapCmd.Connection.Open()
                Try
                    Dim indice As Integer

                    For indice = 0 To Datos.Tables(0).Rows.Count - 1 Step 1


                        SapCmd.Parameters.Clear()
                        Dim Precio As Decimal
                        DatosIVA = GetImpuestoPos()


                        If Datos.Tables(0).Rows(indice)("APLICA_IMPUESTO") = "G" Then
                            Precio = FormatNumber(Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",") / FormatNumber(((CDec(DatosIVA.Tables(0).Rows(0)(0)) / 100) + 1), 2), 2)
                        Else
                            Precio = Replace(Datos.Tables(0).Rows(indice)("PRECIO"), ".", ",")

                        End If

                        SapCmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = "01"
                        SapCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("NO_ARTI")
                        SapCmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio * TasaDolar
                        SapCmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Precio
                        SapCmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                        SapCmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                        SapCmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = GetParametrizacionSelectAll.Tables(1).Rows(0)("CodigoAlmacen")
                        SapCmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = DateTime.Now
                        SapCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "ADMIN"
                        SapCmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        SapCmd.CommandType = CommandType.StoredProcedure
                        SapCmd.ExecuteNonQuery()
                    Next

                    SapCmd.Connection.Close()
                    SapCmd.Connection.Dispose()
                    Ds.Tables.Clear()

                Catch ex As Exception
                    SapCmd.Connection.Close()
                    SapCmd.Connection.Dispose()
                    Return "UNSUCCESSFULL" + ex.ToString
                End Try
            End If
        End If
        Return "SUCCESSFULL"
    End Function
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
                SqlCmd.Transaction = SqlCmd.Connection.BeginTransaction()
                Try

                SqlCmd.CommandText = "DELETE NORVALOR_SAP_PLANDECUENTA"
                SqlCmd.ExecuteNonQuery()


                For indice As Decimal = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    SqlCmd.Parameters.Clear()
                    SqlCmd.Parameters.Add("@CodigoCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Cuenta")
                    SqlCmd.Parameters.Add("@DescripcionCuenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(indice)("Descri")
                    SqlCmd.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar).Value = "0"
                    SqlCmd.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar).Value = "0"
                    SqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    SqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    SqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdatePlandeCuenta"
                    SqlCmd.CommandType = CommandType.StoredProcedure
                    SqlCmd.ExecuteNonQuery()
                Next
                SqlCmd.Transaction.Commit()
                Finally
                    SqlCmd.Connection.Close()
                End Try

            End If

        End If

        If SqlCmd.Connection IsNot Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"
    End Function
#End Region


End Class
