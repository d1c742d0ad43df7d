Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

Imports System.Data.SqlClient
Imports System.Data
' Para serializar el objeto Ticket
Imports System.Xml.Serialization
Imports Newtonsoft.Json

Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq
Imports System.Net.Mail

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Profit Sincronizacion 2K8"
    ''' <summary>
    ''' Returns every table the stored procedure produces from the Profit database. The minimum date
    ''' is today plus DiasAnteriores days: on the 10th, -7 sends the 3rd and 0 sends today.
    ''' ProfitSincronizarArticulos2K8 reads Tables(0) of a DataSet of this kind by the columns
    ''' co_art, ref, uni_venta, co_cat, the cost columns and the unit columns.
    ''' </summary>
    <WebMethod(Description:="Obtiene los articulos de PROFIT 2K8")>
    Public Function ProfitGetArticulosAll2K8Transaccional(ByVal DiasAnteriores As Integer) As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        con.ConnectionString = Globales.KLKPOS_ConnectionString_PROFIT
        cmd.Connection = con
        cmd.CommandText = "NORVALOR_GET_ARTICULOS_TRANS"
        ' DateTime.Today has no time part and SqlDbType.Date sends only the calendar day, so the
        ' hour of the call does not change the filter. A negative DiasAnteriores moves the date
        ' into the past and a positive one into the future.
        cmd.Parameters.Add("@FechaMinima", SqlDbType.Date).Value = DateTime.Today.AddDays(DiasAnteriores)
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed here. Each result set of the procedure becomes one table in ds, in order.
        da.Fill(ds)
        ' Close on a connection that Fill has already closed does nothing. Dispose then releases
        ' the connection object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Reads, from the back-office database rather than from Profit, the categories whose articles
    ''' take Profit's average cost instead of its last cost. ProfitSincronizarArticulos2K8 calls
    ''' this once per batch and filters Tables(0) on a column named CodCategoria, so the procedure's
    ''' result must contain that column.
    ''' </summary>
    <WebMethod(Description:="Obtiene las categorias que deben utilizar el costo promedio proveniente de Profit")>
    Public Function GetCategoriasCostoProfit() As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "NORVALOR_GET_CATEGORIA_COSTOPROFIT"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Writes each row of Datos.Tables(0) into the POS back office through one insert-or-update
    ''' procedure call per article, all over a single opened connection. Profit columns are mapped
    ''' to POS parameters, and the many fields Profit does not supply get fixed defaults such as
    ''' "N/A", 0 or False. Returns "SUCCESSFULL" when every row succeeds or when there are no tables
    ''' or rows. On the first row that throws, it returns that row's co_art, a colon and the
    ''' exception message, and the remaining rows are not processed.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de PROFIT con el POS")>
    Public Function ProfitSincronizarArticulos2K8(Datos As DataSet, CodigoAlmacen As String, CodListaPrecio As String) As String
        Dim vcon As New SqlConnection
        Dim vcmd As New SqlCommand
        Dim vresult As String
        Dim vdsCategorias As DataSet
        ' Empty input skips all database work but still reaches the success assignment at the end,
        ' so a DataSet with no tables or no rows reports "SUCCESSFULL".
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                'obtenemos las categorias que usan costo promedio
                vdsCategorias = GetCategoriasCostoProfit()
                ' The categories are read before this connection is opened;
                ' GetCategoriasCostoProfit uses its own connection.
                vcon.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                vcmd.Connection = vcon
                ' One connection serves every row's call. It is closed either in the Catch, for
                ' the first failing row, or after the loop.
                vcmd.Connection.Open()
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        ' The same command object is reused for every row, so the previous row's
                        ' parameters are removed first. Otherwise each call would also carry the
                        ' parameters added for earlier rows.
                        vcmd.Parameters.Clear()
                        Dim vCodArticulo As String = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim
                        Dim vCodigoBarra As String = Datos.Tables(0).Rows(i).Item("ref").ToString.Trim
                        ' When Profit has no reference value, the article code also serves as the
                        ' barcode. For co_art "A100" with a blank ref, @CodBarra receives "A100".
                        If vCodigoBarra = "" Then vCodigoBarra = vCodArticulo
                        Dim vPesable As String = "NO"
                        ' Only a trimmed uni_venta of exactly "KG" marks the article as weighed
                        ' ("SI"). Any other unit, or a DBNull, leaves "NO".
                        If Not IsDBNull(Datos.Tables(0).Rows(i).Item("uni_venta")) Then
                            vPesable = IIf(Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim = "KG", "SI", "NO")
                        End If
                        Dim vCostoUnitTotalUSD As Decimal
                        Dim vCostoUnitTotalBs As Decimal
                        ' Last cost is the default. ult_cos_om feeds @CostoUSD and ult_cos_un
                        ' feeds @CostoBs, each converted implicitly to Decimal.
                        vCostoUnitTotalUSD = Datos.Tables(0).Rows(i).Item("ult_cos_om")
                        vCostoUnitTotalBs = Datos.Tables(0).Rows(i).Item("ult_cos_un")
                        'verificamos si se toma el costo promedio en profit o no
                        Dim vrowCstPro() As DataRow = vdsCategorias.Tables(0).Select(String.Format("CodCategoria = '{0}'", Datos.Tables(0).Rows(i).Item("co_cat").ToString.Trim))
                        ' The row's trimmed co_cat is looked up in the categories returned by
                        ' GetCategoriasCostoProfit. Any match switches both costs to the
                        ' average-cost columns: if category "05" is in that list, cos_pro_om and
                        ' cos_pro_un are sent instead of the last costs.
                        If vrowCstPro.Count > 0 Then
                            'leemos el costo promedio 
                            vCostoUnitTotalUSD = Datos.Tables(0).Rows(i).Item("cos_pro_om")
                            vCostoUnitTotalBs = Datos.Tables(0).Rows(i).Item("cos_pro_un")
                        End If
                        ' The command runs as a stored procedure, so SqlClient binds these
                        ' parameters by name and the order of the Add calls does not matter. The
                        ' names must match the procedure's declared parameters.
                        vcmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = vCodArticulo
                        vcmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("art_des").ToString.Trim
                        vcmd.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("co_lin").ToString.Trim
                        vcmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = vCodigoBarra
                        vcmd.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = CodigoAlmacen
                        vcmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
                        ' Existence 1, status False, sales unit factor 1 and the fixed
                        ' distribution values that follow are sent the same way for every article.
                        ' No Profit column is read for them.
                        vcmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                        vcmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                        ' A porc_vent of 0 marks the article as exempt: 0 gives True and 16 gives
                        ' False. The cell value is compared through late-bound conversion.
                        vcmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = (Datos.Tables(0).Rows(i).Item("porc_vent") = 0)
                        vcmd.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("tipo_imp").ToString.Trim
                        vcmd.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim
                        vcmd.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = 1
                        vcmd.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = vPesable
                        vcmd.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                        vcmd.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                        vcmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today
                        vcmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today
                        ' Globales.usuario is recorded as the user on every article written in
                        ' this batch.
                        vcmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                        vcmd.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("lin_des").ToString.Trim
                        vcmd.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = "0"
                        ' tipo is compared after ToUpper but is not trimmed. "S" or "s" gives
                        ' False (not inventoried), and any other value gives True.
                        vcmd.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = (Datos.Tables(0).Rows(i).Item("tipo").ToString.ToUpper <> "S")
                        vcmd.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                        vcmd.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = False
                        vcmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                        ' From here on, most POS attributes that Profit does not provide are sent
                        ' as the literal "N/A". Among these category fields, only @Categoria and
                        ' @NomCategoria carry Profit's own category code and description.
                        vcmd.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("co_cat").ToString.Trim
                        vcmd.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("cat_des").ToString.Trim
                        vcmd.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Color", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = "N/A"
                        ' manj_ser is used directly as the IIf condition, so it must convert to
                        ' Boolean. True gives "SI" and False gives "NO".
                        vcmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(i).Item("manj_ser"), "SI", "NO")
                        vcmd.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("co_subl").ToString.Trim
                        vcmd.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("subl_des").ToString.Trim
                        vcmd.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = "N/A"
                        vcmd.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = "N/A"
                        ' The article is sent as not perishable, with an empty batch and today as
                        ' its expiration date.
                        vcmd.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                        vcmd.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                        vcmd.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = DateTime.Today
                        ' The chosen costs go in @CostoUSD and @CostoBs. The aliquots, both total
                        ' unit costs and both prices are sent as 0, and @CodMoneda is sent as
                        ' "USD".
                        vcmd.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = vCostoUnitTotalUSD
                        vcmd.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = vCostoUnitTotalBs
                        vcmd.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                        vcmd.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                        vcmd.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                        vcmd.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                        vcmd.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0
                        ' The article code is reused as the unit group id and name.
                        ' ProfitSincronizarUnidadesConsolidado writes this same group key for the
                        ' same article.
                        vcmd.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = vCodArticulo
                        vcmd.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim
                        vcmd.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = 1
                        vcmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                        vcmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = 0
                        vcmd.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = 0
                        vcmd.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar).Value = vCodArticulo
                        vcmd.Parameters.Add("@NombreGrpUndMedida", SqlDbType.NVarChar).Value = vCodArticulo
                        ' A unit id is built as the article code, a hyphen and the Profit unit:
                        ' co_art "A100" with uni_venta "UND" gives "A100-UND".
                        ' ProfitSincronizarUnidadesConsolidado builds the same format, so the two
                        ' methods have to change together.
                        vcmd.Parameters.Add("@Id_UndMd1", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", vCodArticulo, Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim)
                        vcmd.Parameters.Add("@NombreUndMedida1", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni1").ToString.Trim
                        ' IIf evaluates both branches and yields 1 when equi_uni1 is 0, otherwise
                        ' the stored factor. A factor of 0 becomes 1 and 12 stays 12, so no unit
                        ' is sent with a factor of zero.
                        vcmd.Parameters.Add("@FactorUndMd1", SqlDbType.Decimal).Value = IIf(Datos.Tables(0).Rows(i).Item("equi_uni1") = 0, 1, Datos.Tables(0).Rows(i).Item("equi_uni1"))
                        vcmd.Parameters.Add("@Id_UMProfit1", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim

                        ' The second unit id stays empty when suni_venta is blank or "C".
                        ' Otherwise "CJ" for article "A100" gives "A100-CJ". The name, factor and
                        ' raw Profit unit are sent even when the id is empty.
                        Dim vId_UndMd2 As String = ""
                        If Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim <> ("") And Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim <> ("C") Then
                            vId_UndMd2 = String.Format("{0}-{1}", vCodArticulo, Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim)
                        End If
                        vcmd.Parameters.Add("@Id_UndMd2", SqlDbType.NVarChar).Value = vId_UndMd2
                        vcmd.Parameters.Add("@NombreUndMedida2", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni2").ToString.Trim
                        vcmd.Parameters.Add("@FactorUndMd2", SqlDbType.Decimal).Value = IIf(Datos.Tables(0).Rows(i).Item("equi_uni2") = 0, 1, Datos.Tables(0).Rows(i).Item("equi_uni2"))
                        vcmd.Parameters.Add("@Id_UMProfit2", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim

                        ' The third unit follows the same rule using tuni_venta, des_uni3 and
                        ' equi_uni3.
                        Dim vId_UndMd3 As String = ""
                        If Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim <> ("") And Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim <> ("C") Then
                            vId_UndMd3 = String.Format("{0}-{1}", vCodArticulo, Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim)
                        End If
                        vcmd.Parameters.Add("@Id_UndMd3", SqlDbType.NVarChar).Value = vId_UndMd3
                        vcmd.Parameters.Add("@NombreUndMedida3", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni3").ToString.Trim
                        vcmd.Parameters.Add("@FactorUndMd3", SqlDbType.Decimal).Value = IIf(Datos.Tables(0).Rows(i).Item("equi_uni3") = 0, 1, Datos.Tables(0).Rows(i).Item("equi_uni3"))
                        vcmd.Parameters.Add("@Id_UMProfit3", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim
                        'ejecutamos el sp
                        vcmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosProfit"
                        vcmd.CommandType = CommandType.StoredProcedure
                        ' Each article is written by its own call. Rows written before a failing
                        ' row stay as their calls left them.
                        vcmd.ExecuteNonQuery()
                    Catch ex As Exception
                        ' The failing row's code and the message become the result, for example
                        ' "A100: " followed by the message. The connection is closed here because
                        ' the jump below bypasses the normal close after the loop.
                        vresult = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim & ": " & ex.Message
                        vcon.Close()
                        vcon.Dispose()
                        ' Jumping to ext skips the success assignment, so the error text is what
                        ' gets returned.
                        GoTo ext
                    End Try
                Next
            End If
        End If
        ' This runs only when no row failed, including the empty-input case where the connection
        ' was never opened. Close on an unopened connection does nothing.
        vcon.Close()
        vcon.Dispose()
        vresult = "SUCCESSFULL"
ext:
        Return vresult
    End Function
    ''' <summary>
    ''' Writes the unit-of-measure structure of each Profit article into the back office. Each row
    ''' gets one unit group per article, then, for each usable unit, a unit record and a line
    ''' linking that unit to the group. All rows share one connection, and the run stops at the
    ''' first row that throws, returning that row's co_art, a colon and the message. Otherwise it
    ''' returns "SUCCESSFULL", also for empty input. Tables(0) must provide co_art, uni_venta,
    ''' suni_venta, tuni_venta, des_uni1 to des_uni3 and equi_uni1 to equi_uni3.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de PROFIT con el POS")>
    Public Function ProfitSincronizarUnidadesConsolidado(Datos As DataSet) As String
        Dim vcon As New SqlConnection
        Dim vcmd As New SqlCommand
        Dim vresult As String
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                vcon.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                vcmd.Connection = vcon
                ' The connection is opened only when there is at least one row, and it stays open
                ' for every procedure call of every row.
                vcmd.Connection.Open()
                For i = 0 To Datos.Tables(0).Rows.Count - 1
                    Try
                        vcmd.Parameters.Clear()
                        'parametros profit
                        '- GRUPO 
                        Dim cod_grupo As String = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim
                        ' The group id and name are both the trimmed article code, the same key
                        ' ProfitSincronizarArticulos2K8 sends as @Id_GrpUndMd and
                        ' @NombreGrpUndMedida.
                        vcmd.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar).Value = cod_grupo
                        vcmd.Parameters.Add("@NombreGrpUndMedida", SqlDbType.NVarChar).Value = cod_grupo
                        vcmd.Parameters.Add("@Bloquedo", SqlDbType.Bit).Value = False
                        vcmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DateTime.Today
                        vcmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Today
                        vcmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                        vcmd.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDAHDR_INSERTorUPDATE"
                        vcmd.CommandType = CommandType.StoredProcedure
                        ' Within each row the order is the group header first, then for each unit
                        ' the unit record followed by its link line. Each link names the group id
                        ' and unit id written by the calls just before it.
                        vcmd.ExecuteNonQuery()
                        ' The same command object runs three different procedures, each with its
                        ' own parameter set. The collection is therefore emptied before every
                        ' procedure's parameters are added.
                        vcmd.Parameters.Clear()
                        '- UNIDAD DE MEDIDA 1
                        vcmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", cod_grupo, Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim)
                        ' The first unit is written for every row without a check. A blank
                        ' uni_venta gives an id that ends in the hyphen, for example "A100-".
                        vcmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni1").ToString.Trim
                        ' The zero-factor rule matches the one in ProfitSincronizarArticulos2K8:
                        ' an equi_uni1 of 0 is stored as 1.
                        vcmd.Parameters.Add("@FactorUndMd", SqlDbType.Decimal).Value = IIf(Datos.Tables(0).Rows(i).Item("equi_uni1") = 0, 1, Datos.Tables(0).Rows(i).Item("equi_uni1"))
                        vcmd.Parameters.Add("@Bloquedo", SqlDbType.Bit).Value = False
                        vcmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DateTime.Today
                        vcmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Today
                        vcmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                        vcmd.Parameters.Add("@Id_UMProfit", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim
                        vcmd.CommandText = "NORVALOR_UNIDADMEDIDA_INSERTorUPDATE"
                        vcmd.CommandType = CommandType.StoredProcedure
                        vcmd.ExecuteNonQuery()
                        '- RELACION LINEA Y UNIDAD DE MEDIDA 1
                        vcmd.Parameters.Clear()
                        ' The link for the first unit repeats the exact id format of the unit
                        ' record just written, so both refer to the same unit.
                        vcmd.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar).Value = cod_grupo
                        vcmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", cod_grupo, Datos.Tables(0).Rows(i).Item("uni_venta").ToString.Trim)
                        vcmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni1").ToString.Trim
                        vcmd.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDALINE_INSERT"
                        vcmd.CommandType = CommandType.StoredProcedure
                        vcmd.ExecuteNonQuery()
                        ' The second unit is written only when suni_venta is non-blank and not
                        ' "C", the same test ProfitSincronizarArticulos2K8 uses before sending
                        ' @Id_UndMd2. And does not short-circuit, so both comparisons are always
                        ' evaluated.
                        If Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim <> ("") And Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim <> ("C") Then
                            '- UNIDAD DE MEDIDA 2
                            vcmd.Parameters.Clear()
                            vcmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", cod_grupo, Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim)
                            vcmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni2").ToString.Trim
                            ' The zero-factor rule applies again: an equi_uni2 of 0 is stored as
                            ' 1.
                            vcmd.Parameters.Add("@FactorUndMd", SqlDbType.Decimal).Value = IIf(Datos.Tables(0).Rows(i).Item("equi_uni2") = 0, 1, Datos.Tables(0).Rows(i).Item("equi_uni2"))
                            vcmd.Parameters.Add("@Bloquedo", SqlDbType.Bit).Value = False
                            vcmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DateTime.Today
                            vcmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Today
                            vcmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                            vcmd.Parameters.Add("@Id_UMProfit", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim
                            vcmd.CommandText = "NORVALOR_UNIDADMEDIDA_INSERTorUPDATE"
                            vcmd.CommandType = CommandType.StoredProcedure
                            vcmd.ExecuteNonQuery()
                            '- RELACION LINEA Y UNIDAD DE MEDIDA 2
                            vcmd.Parameters.Clear()
                            vcmd.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar).Value = cod_grupo
                            vcmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", cod_grupo, Datos.Tables(0).Rows(i).Item("suni_venta").ToString.Trim)
                            vcmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni2").ToString.Trim
                            vcmd.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDALINE_INSERT"
                            vcmd.CommandType = CommandType.StoredProcedure
                            vcmd.ExecuteNonQuery()
                        End If
                        ' The third unit uses the same test on tuni_venta. With both extra units
                        ' present, a row makes up to seven procedure calls.
                        If Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim <> ("") And Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim <> ("C") Then
                            '-UNIDAD DE MEDIDA 3
                            vcmd.Parameters.Clear()
                            vcmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", cod_grupo, Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim)
                            vcmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni3").ToString.Trim
                            vcmd.Parameters.Add("@FactorUndMd", SqlDbType.Decimal).Value = IIf(Datos.Tables(0).Rows(i).Item("equi_uni3") = 0, 1, Datos.Tables(0).Rows(i).Item("equi_uni3"))
                            vcmd.Parameters.Add("@Bloquedo", SqlDbType.Bit).Value = False
                            vcmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DateTime.Today
                            vcmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Today
                            vcmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                            vcmd.Parameters.Add("@Id_UMProfit", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim
                            vcmd.CommandText = "NORVALOR_UNIDADMEDIDA_INSERTorUPDATE"
                            vcmd.CommandType = CommandType.StoredProcedure
                            vcmd.ExecuteNonQuery()
                            '- RELACION LINEA Y UNIDAD DE MEDIDA 3
                            vcmd.Parameters.Clear()
                            vcmd.Parameters.Add("@Id_GrpUndMd", SqlDbType.NVarChar).Value = cod_grupo
                            vcmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar).Value = String.Format("{0}-{1}", cod_grupo, Datos.Tables(0).Rows(i).Item("tuni_venta").ToString.Trim)
                            vcmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("des_uni3").ToString.Trim
                            vcmd.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDALINE_INSERT"
                            vcmd.CommandType = CommandType.StoredProcedure
                            vcmd.ExecuteNonQuery()
                        End If
                    Catch ex As Exception
                        ' Any failure in any call for this row ends the whole run. Calls that
                        ' already succeeded for this row, such as the group header, are not undone
                        ' here.
                        vresult = Datos.Tables(0).Rows(i).Item("co_art").ToString.Trim & ": " & ex.Message
                        vcon.Close()
                        vcon.Dispose()
                        ' As in ProfitSincronizarArticulos2K8, the jump bypasses the success
                        ' assignment, so the error text is returned.
                        GoTo ext
                    End Try
                Next
            End If
        End If
        ' This runs only when no row failed, or when there was nothing to process and the
        ' connection was never opened.
        vcon.Close()
        vcon.Dispose()
        vresult = "SUCCESSFULL"
ext:
        Return vresult
    End Function
#End Region

End Class
