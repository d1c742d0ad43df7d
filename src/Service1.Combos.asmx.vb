Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.EnterpriseServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Services


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Saves a whole combo from a DataSet whose table 0 holds the header in row 0, table 1 the
    ''' component lines and table 3 the alternative-article rows. All writes share one connection
    ''' and one transaction, and nothing is committed until every step has run. The combo is also
    ''' upserted as a sellable article and given stock rows in each configured warehouse. The result
    ''' is "SUCCESSFULL" or "UNSUCCESSFULL", or an exception message followed by the label of the
    ''' step that failed.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la cabecera y linea")>
    Public Function CrearComboServicio1(ByVal Combos As DataSet) As String

        ' Every web method in this class reads the same back-office connection string from
        ' Globales, so all of them work against one database.
        Dim POS_ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Dim dbconnectionPOS As New SqlConnection(POS_ConnectionString)
        Dim dbcommandPOS As New SqlCommand
        Dim pedidodbcommand As New SqlCommand
        Dim daCombo As New SqlDataAdapter()
        Dim dsCombo As New DataSet()
        Dim ParametrizacionDataset As New DataSet

        'Conectar a la base de Datos
        dbcommandPOS.Connection = dbconnectionPOS
        ' The connection must be open before BeginTransaction is called further down; that call
        ' fails on a closed connection.
        dbcommandPOS.Connection.Open()

        ' The parameter set is loaded before the transaction starts. Table 0 row 0 supplies the
        ' price list, and the rows of table 1 supply the warehouse codes. Row 0 of table 1 is
        ' taken as the default warehouse, and every row gets a stock record.
        ParametrizacionDataset = GetParametrizacionSelectAll()

        Dim DBcodercombo As String
        ' DBcodercombo is reassigned at the start of each step. Whichever Catch fires appends it
        ' to the exception message, so the caller can see which step failed.
        Try
            DBcodercombo = "borrar lineas"
            ' Every ExecuteNonQuery below runs on this transaction, so no change is committed
            ' unless the Commit near the end is reached.
            dbcommandPOS.Transaction = dbconnectionPOS.BeginTransaction()
            'borrar lineas
            dbcommandPOS.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            ' All existing lines for the combo code are deleted before the lines are reinserted.
            ' The incoming table 1 therefore replaces the stored lines completely instead of being
            ' merged with them.
            dbcommandPOS.Parameters("@CodCombo").Value = Combos.Tables(0).Rows(0).Item("CodCombo")
            ' The command type is still the default Text here, so this delete runs as an inline
            ' parameterized statement. Only from the header step on does the command call stored
            ' procedures.
            dbcommandPOS.CommandText = "delete from NORVALOR_COMBOLINE Where CodCombo = @CodCombo"
            dbcommandPOS.ExecuteNonQuery()
            dbcommandPOS.Parameters.Clear()

            ' The header procedure gets the combo code, name, dollar and bolivar prices, and the
            ' Inactivo and PorExistencia flags, all taken from table 0 row 0.
            DBcodercombo = "Crear cabecera"
            dbcommandPOS.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@NombreCombo", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@PrecioComboDolares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@PrecioComboBolivares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@Inactivo", SqlDbType.Bit)
            dbcommandPOS.Parameters.Add("@PorExistencia", SqlDbType.Bit)

            dbcommandPOS.Parameters("@CodCombo").Value = Combos.Tables(0).Rows(0).Item("CodCombo")
            dbcommandPOS.Parameters("@NombreCombo").Value = Combos.Tables(0).Rows(0).Item("NombreCombo")
            dbcommandPOS.Parameters("@PrecioComboDolares").Value = Combos.Tables(0).Rows(0).Item("PrecioComboDolares")
            dbcommandPOS.Parameters("@PrecioComboBolivares").Value = Combos.Tables(0).Rows(0).Item("PrecioComboBolivares")
            ' The parameter was added as "@Inactivo"; this lookup by name still finds it only
            ' because SqlParameterCollection falls back to a case-insensitive match.
            dbcommandPOS.Parameters("@inactivo").Value = Combos.Tables(0).Rows(0).Item("Inactivo")
            dbcommandPOS.Parameters("@PorExistencia").Value = Combos.Tables(0).Rows(0).Item("PorExistencia")


            ' Setting StoredProcedure here carries over to every later command in this method,
            ' because nothing resets it to Text.
            dbcommandPOS.CommandType = CommandType.StoredProcedure
            dbcommandPOS.CommandText = "NORVALOR_INSERTAR_COMBOHDR"
            dbcommandPOS.ExecuteNonQuery()
            dbcommandPOS.Parameters.Clear()

            ' The line parameters are added once and their values are overwritten on each pass of
            ' the loop. This works because Parameters is not cleared inside the loop.
            DBcodercombo = "Crear lineas"
            dbcommandPOS.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@CodProducto", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@NombreProducto", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@PrecioComboDolares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@PrecioComboBolivares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@CodUbicacion", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            dbcommandPOS.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            dbcommandPOS.Parameters.Add("@HoraModificacion", SqlDbType.Time)
            dbcommandPOS.Parameters.Add("@PrecioVentaDolares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@PrecioventaBolivares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@SubTotalBolivares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@SubTotalDolares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@MontoImpuestoUsd", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@MontoImpuestoBs", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@IsSerial", SqlDbType.Bit)
            dbcommandPOS.Parameters.Add("@NroLinea", SqlDbType.Int)
            dbcommandPOS.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)

            For i = 0 To Combos.Tables(1).Rows.Count - 1
                ' Reading Item on a row in the Deleted state throws, so deleted lines are skipped.
                ' Since every old line was already deleted above, skipping is enough to remove
                ' them.
                If Combos.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                    dbcommandPOS.Parameters("@CodCombo").Value = Combos.Tables(1).Rows(i).Item("CodCombo")
                    dbcommandPOS.Parameters("@CodProducto").Value = Combos.Tables(1).Rows(i).Item("CodProducto")
                    dbcommandPOS.Parameters("@NombreProducto").Value = Combos.Tables(1).Rows(i).Item("NombreProducto")
                    dbcommandPOS.Parameters("@Cantidad").Value = Combos.Tables(1).Rows(i).Item("Cantidad")
                    dbcommandPOS.Parameters("@PrecioComboDolares").Value = Combos.Tables(1).Rows(i).Item("PrecioComboDolares")
                    dbcommandPOS.Parameters("@PrecioComboBolivares").Value = Combos.Tables(1).Rows(i).Item("PrecioComboBolivares")
                    dbcommandPOS.Parameters("@Codalmacen").Value = Combos.Tables(1).Rows(i).Item("CodAlmacen")
                    ' The location is always sent as an empty string, whatever the incoming line
                    ' holds.
                    dbcommandPOS.Parameters("@CodUbicacion").Value = ""
                    ' The creation and modification dates are set to the server's current date on
                    ' every save. The time of the save goes to HoraModificacion.
                    dbcommandPOS.Parameters("@FechaCreacion").Value = Date.Today
                    dbcommandPOS.Parameters("@FechaModificacion").Value = Date.Today
                    dbcommandPOS.Parameters("@HoraModificacion").Value = DateTime.Now.TimeOfDay
                    dbcommandPOS.Parameters("@PrecioVentaDolares").Value = Combos.Tables(1).Rows(i).Item("PrecioVentaDolares")
                    dbcommandPOS.Parameters("@PrecioventaBolivares").Value = Combos.Tables(1).Rows(i).Item("PrecioventaBolivares")
                    dbcommandPOS.Parameters("@SubTotalBolivares").Value = Combos.Tables(1).Rows(i).Item("SubTotalBolivares")
                    dbcommandPOS.Parameters("@SubTotalDolares").Value = Combos.Tables(1).Rows(i).Item("SubTotalDolares")
                    dbcommandPOS.Parameters("@PorcImpuesto").Value = Combos.Tables(1).Rows(i).Item("PorcImpuesto")
                    dbcommandPOS.Parameters("@MontoImpuestoUsd").Value = Combos.Tables(1).Rows(i).Item("MontoImpuestoUsd")
                    dbcommandPOS.Parameters("@MontoImpuestoBs").Value = Combos.Tables(1).Rows(i).Item("MontoImpuestoBs")
                    dbcommandPOS.Parameters("@CodBarra").Value = Combos.Tables(1).Rows(i).Item("CodBarra")
                    dbcommandPOS.Parameters("@IsSerial").Value = Combos.Tables(1).Rows(i).Item("IsSerial")
                    dbcommandPOS.Parameters("@NroLinea").Value = Combos.Tables(1).Rows(i).Item("NroLinea")
                    dbcommandPOS.Parameters("@CodListaArtAlt").Value = Combos.Tables(1).Rows(i).Item("CodListaArtAlt")
                    ' The command text is set on every pass, but its value never changes within
                    ' the loop.
                    dbcommandPOS.CommandText = "NORVALOR_INSERTAR_COMBOLINE"
                    dbcommandPOS.ExecuteNonQuery()
                End If
            Next


            ' Each alternative list named in table 3 is deleted before any alternative is
            ' inserted. This includes rows marked Deleted, so a list the client removed is also
            ' cleared from the database.
            DBcodercombo = "Borrar articulos alternativos pasados"
            dbcommandPOS.Parameters.Clear()

            For ia = 0 To Combos.Tables(3).Rows.Count - 1
                Dim CodListaArtAlt As String
                ' A deleted row raises an exception on its default version, so its code is read
                ' from the Original version instead. Other rows use the Default version, which is
                ' their current value.
                CodListaArtAlt = CStr(Combos.Tables(3).Rows(ia).Item("CodListaArtAlt", If(Combos.Tables(3).Rows(ia).RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Default)))

                dbcommandPOS.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar).Value = CodListaArtAlt
                dbcommandPOS.CommandText = "NORVALOR_BORRAR_COMBO_ARTICULOSALTERNATIVOS"
                dbcommandPOS.ExecuteNonQuery()
                dbcommandPOS.Parameters.Clear()
            Next

            dbcommandPOS.Parameters.Clear()
            ' The alternatives are rewritten from the non-deleted rows of table 3. Each row is
            ' inserted after the delete pass above, so the stored lists end up exactly matching
            ' the client's rows.
            DBcodercombo = "Crear Articulos Alternativos"
            dbcommandPOS.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@CodArtOrigen", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@NroLinea", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@CodArtAlt", SqlDbType.NVarChar)
            dbcommandPOS.Parameters.Add("@PrecioComboDolares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@PrecioComboBolivares", SqlDbType.Decimal)
            dbcommandPOS.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            dbcommandPOS.Parameters.Add("@FechaModificacion", SqlDbType.Date)

            For i = 0 To Combos.Tables(3).Rows.Count - 1
                If Combos.Tables(3).Rows(i).RowState <> DataRowState.Deleted Then
                    dbcommandPOS.Parameters("@CodListaArtAlt").Value = Combos.Tables(3).Rows(i).Item("CodListaArtAlt")
                    dbcommandPOS.Parameters("@CodCombo").Value = Combos.Tables(3).Rows(i).Item("CodCombo")
                    dbcommandPOS.Parameters("@CodArtOrigen").Value = Combos.Tables(3).Rows(i).Item("CodArtOrigen")
                    dbcommandPOS.Parameters("@NroLinea").Value = Combos.Tables(3).Rows(i).Item("NroLinea")
                    dbcommandPOS.Parameters("@CodArtAlt").Value = Combos.Tables(3).Rows(i).Item("CodArtAlt")
                    dbcommandPOS.Parameters("@PrecioComboDolares").Value = Combos.Tables(3).Rows(i).Item("PrecioComboDolares")
                    dbcommandPOS.Parameters("@PrecioComboBolivares").Value = Combos.Tables(3).Rows(i).Item("PrecioComboBolivares")
                    ' The creation date comes from the incoming row, so an alternative created in
                    ' an earlier save keeps its original date. The modification date is always
                    ' today.
                    dbcommandPOS.Parameters("@FechaCreacion").Value = Combos.Tables(3).Rows(i).Item("FechaCreacion")
                    dbcommandPOS.Parameters("@FechaModificacion").Value = Date.Today
                    dbcommandPOS.CommandText = "NORVALOR_INSERTAR_COMBO_ARTICULOSALTERNATIVOS"
                    dbcommandPOS.ExecuteNonQuery()
                End If
            Next


            ' Filas keeps the row count of the most recent ExecuteNonQuery, and that count decides
            ' the final status string.
            Dim Filas As Integer = 0
            ' This nested Try returns its own message and step label if the article upsert fails.
            ' The outer Catch is then never reached for this step.
            Try
                dbcommandPOS.Parameters.Clear()
                DBcodercombo = "Crear articulo cabecera"
                dbcommandPOS.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosCOMBO"
                dbcommandPOS.CommandType = CommandType.StoredProcedure


                ' The combo code is used both as the article code and as its barcode, so scanning
                ' the combo code at the point of sale resolves to this article.
                dbcommandPOS.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Combos.Tables(0).Rows(0).Item("CodCombo")
                dbcommandPOS.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Combos.Tables(0).Rows(0).Item("NombreCombo")
                dbcommandPOS.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = "COMBO"
                ' The price list comes from table 0 row 0 of the parameter set, and the default
                ' warehouse from table 1 row 0. An empty parameter table makes these indexers
                ' throw.
                dbcommandPOS.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ParametrizacionDataset.Tables(0).Rows(0).Item("CodListaPrecio")
                dbcommandPOS.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Combos.Tables(0).Rows(0).Item("CodCombo")
                dbcommandPOS.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = ParametrizacionDataset.Tables(1).Rows(0).Item("CodigoAlmacen")
                ' The article is registered as tax exempt ("IVA_EXE"), sold by the piece with a
                ' factor of 1, and created with zero stock. Stock is set separately in the
                ' warehouse loop below.
                dbcommandPOS.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                dbcommandPOS.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                dbcommandPOS.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                dbcommandPOS.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = "PZA"
                dbcommandPOS.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = 1
                dbcommandPOS.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = "NO"
                dbcommandPOS.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                dbcommandPOS.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 1
                ' @Precio takes the bolivar price and @PrecioUsd the dollar price, both from the
                ' combo header.
                dbcommandPOS.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Combos.Tables(0).Rows(0).Item("PrecioComboBolivares")
                dbcommandPOS.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Combos.Tables(0).Rows(0).Item("PrecioComboDolares")
                dbcommandPOS.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                dbcommandPOS.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                dbcommandPOS.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"
                dbcommandPOS.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = "COMBO"
                dbcommandPOS.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = "0"
                dbcommandPOS.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = False
                ' An active combo (Inactivo = False) is marked as sellable. An inactive one is
                ' marked as not sellable.
                If (Combos.Tables(0).Rows(0).Item("Inactivo")) = False Then
                    dbcommandPOS.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                Else
                    dbcommandPOS.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = False
                End If
                dbcommandPOS.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = False
                ' Bloqueado follows Inactivo directly, so an inactive combo is also blocked.
                If (Combos.Tables(0).Rows(0).Item("Inactivo")) = True Then
                    dbcommandPOS.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                Else
                    dbcommandPOS.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                End If
                ' None of the descriptive catalogue fields apply to a combo, so they are filled
                ' with fixed placeholders.
                dbcommandPOS.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Color", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                dbcommandPOS.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "NO"
                dbcommandPOS.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = False
                dbcommandPOS.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = "N/A"
                dbcommandPOS.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                dbcommandPOS.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                dbcommandPOS.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = Date.Today
                dbcommandPOS.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0
                dbcommandPOS.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = "DEFAULT"
                dbcommandPOS.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = "PZA"
                dbcommandPOS.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = 1
                dbcommandPOS.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"

                ' The returned count is kept in Filas. It becomes the final status only when the
                ' parameter set lists no warehouses, because the loop below then never overwrites
                ' it.
                Filas = dbcommandPOS.ExecuteNonQuery()
            Catch ex As Exception
                Return ex.Message & " " & DBcodercombo
            End Try


            'Guardar la existencia

            Try
                ' The stock procedure runs once per warehouse row in parameter table 1, and
                ' Parameters is cleared at the top of each pass. For example, with three
                ' warehouses it runs three times, and Filas holds the count from the third run.
                For iCantidadAlmacenes = 0 To ParametrizacionDataset.Tables(1).Rows.Count - 1
                    dbcommandPOS.Parameters.Clear()
                    DBcodercombo = "Crear existencia"
                    dbcommandPOS.CommandText = "NORVALOR_POS_UpdateArticulo_ExistenciaCOMBO"
                    dbcommandPOS.CommandType = CommandType.StoredProcedure


                    dbcommandPOS.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Combos.Tables(0).Rows(0).Item("CodCombo")
                    dbcommandPOS.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = ParametrizacionDataset.Tables(1).Rows(iCantidadAlmacenes).Item("CodigoAlmacen")
                    ' PorExistencia = True sends 0, so the combo starts with no stock and depends
                    ' on real quantities. Any other value sends 100000. IIf evaluates both branch
                    ' values before choosing, and that has no side effect here.
                    dbcommandPOS.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = IIf(Combos.Tables(0).Rows(0).Item("PorExistencia") = True, 0D, 100000D)
                    dbcommandPOS.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = Date.Today
                    dbcommandPOS.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = Date.Today
                    dbcommandPOS.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"
                    ' The flag itself is passed along with the quantity, so the procedure also
                    ' receives the PorExistencia value from the header.
                    dbcommandPOS.Parameters.Add("@PorExistencia", SqlDbType.Bit).Value = Combos.Tables(0).Rows(0).Item("PorExistencia")

                    Filas = dbcommandPOS.ExecuteNonQuery()
                Next

                ' Every step is committed together here, once the last warehouse row has been
                ' written. The status is decided only after the commit.
                dbcommandPOS.Transaction.Commit()
                If Filas > 0 Then
                    Return "SUCCESSFULL"
                Else
                    Return "UNSUCCESSFULL"
                End If

            Catch ex As Exception
                Return ex.Message & " " & DBcodercombo
            End Try


        Catch ex As Exception
            ' This Catch covers the deletes and inserts of the header, lines and alternatives.
            ' Like the inner Catches, it returns the message with the step label instead of
            ' rethrowing.
            Return ex.Message & " " & DBcodercombo
        Finally
            ' The connection is closed and disposed on every path, including the early Returns
            ' inside the nested Try blocks, because Finally runs when those Returns leave the
            ' block.
            dbconnectionPOS.Close()
            dbconnectionPOS.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Fills a DataSet from the stored procedure, passing the code as given. The procedure decides
    ''' how many tables come back and what they contain.
    ''' </summary>
    <WebMethod(Description:="devuelve dataset con informacion de los combos")>
    Public Function GetComboSelectAll(ByVal Codigo As String) As DataSet


        Dim POS_ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Dim dbconnectionPOS As New SqlConnection(POS_ConnectionString)
        Dim dbcommandPOS As New SqlCommand
        Dim daCombo As New SqlDataAdapter()
        Dim dsCombo As New DataSet()

        'Conectar a la base de Datos
        dbcommandPOS.Connection = dbconnectionPOS
        dbcommandPOS.CommandText = "sp_NORVALOR_COMBO_SELECT_ALL"
        dbcommandPOS.CommandType = CommandType.StoredProcedure
        dbcommandPOS.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo


        daCombo.SelectCommand = dbcommandPOS
        ' The connection is never opened here. SqlDataAdapter.Fill opens a closed connection and
        ' closes it again when the fill finishes.
        daCombo.Fill(dsCombo)
        ' Closing and disposing after Fill releases the connection object. If Fill throws, these
        ' lines are skipped and the exception reaches the caller.
        dbcommandPOS.Connection.Close()
        dbcommandPOS.Connection.Dispose()

        Return dsCombo
    End Function

    ''' <summary>
    ''' Passes an exchange rate to a stored procedure and returns "SUCCESSFULL" if the procedure
    ''' reports at least one affected row, otherwise "UNSUCCESSFULL". Any database exception reaches
    ''' the caller.
    ''' </summary>
    <WebMethod(Description:="recibe el codigo para devolver la linea")>
    Public Function UpdatePreciosCombo(ByVal TasaUSD As Decimal) As String

        Dim POS_ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Dim dbconnectionPOS As New SqlConnection(POS_ConnectionString)
        Dim dbcommandPOS As New SqlCommand
        Dim daCombo As New SqlDataAdapter()
        Dim dsCombo As New DataSet()

        'Conectar a la base de Datos
        dbcommandPOS.Connection = dbconnectionPOS
        dbcommandPOS.CommandText = "sp_NORVALOR_COMBO_UpdateCombo"
        dbcommandPOS.CommandType = CommandType.StoredProcedure
        ' The rate is sent as a Decimal parameter. How it is applied to combo prices is decided
        ' inside the procedure.
        dbcommandPOS.Parameters.Add("@TasaUSD", SqlDbType.Decimal).Value = TasaUSD


        ' ExecuteNonQuery needs an open connection, unlike Fill, so the connection is opened
        ' explicitly here.
        dbcommandPOS.Connection.Open()

        Try
        ' The affected-row count reported by the procedure decides the result. A procedure that
        ' reports zero or a negative count (for example with NOCOUNT on) yields "UNSUCCESSFULL".
        If dbcommandPOS.ExecuteNonQuery > 0 Then
            dbcommandPOS.Connection.Close()
            dbcommandPOS.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            dbcommandPOS.Connection.Close()
            dbcommandPOS.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Finally
            ' Finally also closes the connection when ExecuteNonQuery throws. On the normal paths
            ' the connection has already been closed before the Return.
            dbcommandPOS.Connection.Close()
            dbcommandPOS.Connection.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Looks up combo lines by the given code through a stored procedure and returns whatever
    ''' tables it produces. It follows the same fill-then-close pattern as GetComboSelectAll.
    ''' </summary>
    <WebMethod(Description:="recibe el codigo para devolver la linea")>
    Public Function ConsultarLineaCodigo(ByVal Codigo As String) As DataSet


        Dim POS_ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Dim dbconnectionPOS As New SqlConnection(POS_ConnectionString)
        Dim dbcommandPOS As New SqlCommand
        Dim daCombo As New SqlDataAdapter()
        Dim dsCombo As New DataSet()

        'Conectar a la base de Datos
        dbcommandPOS.Connection = dbconnectionPOS
        dbcommandPOS.CommandText = "sp_NORVALOR_ConsultarlineaCombo"
        dbcommandPOS.CommandType = CommandType.StoredProcedure
        dbcommandPOS.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo


        daCombo.SelectCommand = dbcommandPOS
        ' Fill opens and closes the connection itself, so no Open call is needed before it.
        daCombo.Fill(dsCombo)
        dbcommandPOS.Connection.Close()
        dbcommandPOS.Connection.Dispose()

        Return dsCombo
    End Function
    ''' <summary>
    ''' Returns the next combo number as a string, derived from the first column of the first row
    ''' returned by the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de formas de pago")>
    Public Function GetNextComboNumber() As String


        Dim POSConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Dim dbconnectionPOS As New SqlConnection(POSConnectionString)
        Dim DbcommandPOS As New SqlCommand
        Dim DataadapterPos As New SqlDataAdapter()
        Dim DatasetPOS As New DataSet()
        Dim NextNumber As String

        'Conectar a la base de Datos
        DbcommandPOS.Connection = dbconnectionPOS
        DbcommandPOS.CommandText = "NORVALOR_PosGetNextComboNumber"
        DbcommandPOS.CommandType = CommandType.StoredProcedure

        DataadapterPos.SelectCommand = DbcommandPOS
        ' The procedure must return at least one row. With no rows, the Rows(0) access below
        ' throws and the exception reaches the caller.
        DataadapterPos.Fill(DatasetPOS)

        ' A DBNull value means no number has been stored yet, so numbering starts at
        ' "CBO-00000001".
        If IsDBNull(DatasetPOS.Tables(0).Rows(0).Item(0)) Then
            NextNumber = "CBO-00000001"
        Else
            ' Otherwise the stored value is converted to a string and passed to IncDecFunc with
            ' the "SUMA" mode. Its result is returned unchanged.
            NextNumber = IncDecFunc(CStr(DatasetPOS.Tables(0).Rows(0).Item(0)), "SUMA")
        End If

        Return NextNumber
    End Function

End Class
