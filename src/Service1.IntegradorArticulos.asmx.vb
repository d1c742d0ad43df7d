Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.Services.WebService
Imports System.Data.SqlDbType
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports System.Data.OracleClient
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Takes a DataSet whose first table holds SAP B1 item rows and upserts each row into the back
    ''' office through NORVALOR_POS_InsertOrUpdateArticulos. The rows must carry the columns read
    ''' below, such as ItemCode, Price, PorcImpueto, TaxCodeAR and invntItem. The method returns
    ''' "SUCCESSFULL" when every row is written, or the message of the first row that fails. Rows
    ''' written before a failure stay written, because no transaction wraps the loop, and rows after
    ''' it are not attempted. A DataSet with no table or no rows returns "SUCCESSFULL" without
    ''' opening the connection.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosSAPB1Integrador(ByVal Datos As System.Data.DataSet) As String
        ' The outer handler covers the setup steps. A parametrization with no rows, a missing
        ' parametrization column or a failed warehouse query ends here, and the error description
        ' comes back as the result string instead of raising a fault.
        Try
            'DATOS POR DEFAULT DE LA SUCURSAL
            Dim CodListaPrecio As String
            ' The dollar rate converts prices between dollars and bolivars in both directions
            ' below, and it is read from the first parametrization row only.
            Dim TasaDolar As Decimal
            ' When True, every item is sent as tax exempt with tax code IVA_EXE, whatever its SAP
            ' tax code is.
            Dim PuertoLibreImpuesto As Boolean = False

            Dim DatosDefault As DataSet = New DataSet
            ' Only two rows are read from the parametrization. Row 0 of table 0 supplies the price
            ' list codes, the dollar rate and the free-port flag. Row 0 of table 1 supplies the
            ' default warehouse code that is sent with every item.
            DatosDefault = GetParametrizacionSelectAll()
            CodListaPrecio = DatosDefault.Tables(0).Rows(0).Item("CodListaPrecio")
            TasaDolar = DatosDefault.Tables(0).Rows(0).Item("TasaDolar")
            PuertoLibreImpuesto = DatosDefault.Tables(0).Rows(0).Item("PuertoLibreImpuesto")

            'INICIALIZO BACKOFICE

            Dim cn As New SqlClient.SqlConnection
            Dim cmd As New SqlClient.SqlCommand
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet
            Dim ds1 As New DataSet

            ' cn2 and cmd2 carry all the database work here. The same command first fills the
            ' warehouse list, then is reused for every item upsert with its parameters and command
            ' text reset.
            Dim cn2 As New SqlClient.SqlConnection
            Dim cmd2 As New SqlClient.SqlCommand
            Dim da2 As New SqlClient.SqlDataAdapter
            'OBTENGO LAS BODEGAS PARAMETRIZADAS
            cn2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd2.Connection = cn2
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn2
            cmd2.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
            cmd2.CommandType = CommandType.StoredProcedure
            da2.SelectCommand = cmd2
            ' Fill opens and closes the connection by itself. That is why the explicit Open
            ' further down is still needed before the per-row ExecuteNonQuery calls.
            da2.Fill(ds)

            Dim codigos_almacen As String
            codigos_almacen = ""
            Dim i As Decimal
            ' Builds a quoted, comma-separated list from the parametrized warehouses. Warehouses
            ' 01 and 02 give "'01','02',", which the Left call below trims and wraps as
            ' "('01','02')". With no warehouses the string stays empty.
            For i = 0 To ds.Tables(0).Rows.Count - 1
                codigos_almacen = codigos_almacen & "'" & ds.Tables(0).Rows(i).Item("CodigoAlmacen") & "',"
            Next
            If codigos_almacen.Length > 0 Then
                codigos_almacen = "(" & Left(codigos_almacen, codigos_almacen.Length - 1) & ")"
            End If

            If codigos_almacen.Length >= 0 Then
                If Datos.Tables.Count > 0 Then
                    If Datos.Tables(0).Rows.Count > 0 Then
                        ' The connection is opened once and kept open for the whole loop. It is
                        ' closed either after the last row or inside the row handler when a row
                        ' fails.
                        cmd2.Connection.Open()
                        For i = 0 To Datos.Tables(0).Rows.Count - 1
                            Try
                                ' Parameters are cleared at the start of each row so that the
                                ' values of the previous item never reach the stored procedure.
                                ' Each branch below then adds every named parameter exactly once.
                                cmd2.Parameters.Clear()
                                cmd2.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                                cmd2.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemName")
                                cmd2.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpCod")
                                cmd2.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("PriceList")
                                ' A barcode of "0" is what the consolidated item query in this
                                ' document returns when SAP has no barcode. Such an item sends its
                                ' item code as the barcode, and its existence is set to 1 instead
                                ' of 0.
                                If Datos.Tables(0).Rows(i).Item("CodBarra") = "0" Then
                                    cmd2.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                                Else
                                    cmd2.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodBarra")
                                End If

                                ' If parametrization table 1 has no rows, this line throws. The
                                ' row handler then closes the connection and returns that message.
                                cmd2.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = DatosDefault.Tables(1).Rows(0).Item("CodigoAlmacen")
                                If Datos.Tables(0).Rows(i).Item("CodBarra") = "0" Then
                                    cmd2.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                                Else
                                    cmd2.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                                End If
                                cmd2.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                                ' Outside the free port, an empty TaxCodeAR becomes "IVA" and is
                                ' not exempt. "IVA_EXE" is passed through and flagged exempt, and
                                ' any other code is passed through as not exempt. In the free
                                ' port, every item gets "IVA_EXE" and is flagged exempt.
                                If PuertoLibreImpuesto = False Then
                                    If Datos.Tables(0).Rows(i).Item("TaxCodeAR") = "" Then
                                        cmd2.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                                        cmd2.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                    Else
                                        cmd2.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("TaxCodeAR")
                                        If Datos.Tables(0).Rows(i).Item("TaxCodeAR") = "IVA_EXE" Then
                                            cmd2.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                        Else
                                            cmd2.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                        End If
                                    End If
                                Else
                                    cmd2.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                                    cmd2.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                End If

                                cmd2.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("SalUnitMsr")
                                cmd2.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("NumInSale")
                                cmd2.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Pesable")
                                cmd2.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                                ' Inventory items ("Y") get CANTVENT_AUT 0, and every other value
                                ' gives 1. The same column is read again below to set ArtInv.
                                If Datos.Tables(0).Rows(i).Item("invntItem") = "Y" Then
                                    cmd2.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                                Else
                                    cmd2.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 1
                                End If
                                Dim PrecioUsd As Decimal
                                PrecioUsd = 0
                                Dim PrecioBs As Decimal
                                PrecioBs = 0
                                Dim PrecioUsdConIVA As Decimal
                                ' The row's price list decides, further down, whether Price is
                                ' already in bolivars (when it equals CodListaBs from the
                                ' parametrization) or in the foreign currency.
                                Dim CodListMonedaExt As String = Datos.Tables(0).Rows(i).Item("PriceList")
                                'Verifico si el precio está en Bs ó en Dolares
                                PrecioUsd = Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",")
                                ' Replace turns the decimal point into a comma before the string
                                ' is converted to a number. The conversion therefore expects a
                                ' culture that reads the comma as the decimal separator. This
                                ' first bolivar value is overwritten after rounding.
                                PrecioBs = FormatNumber((Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",") * TasaDolar), 2)
                                ' Adds the tax to the dollar price. Price 10 with PorcImpueto 16
                                ' gives 10 + 10 × 16 / 100 = 11.6.
                                PrecioUsdConIVA = PrecioUsd + (PrecioUsd * (Replace((Datos.Tables(0).Rows(i).Item("PorcImpueto")), ".", ",") / 100))
                                ' When IsRedondearMonto reports True, the gross amount is passed
                                ' through Picardecimales with 2 and raised by one cent. In every
                                ' case it goes through Picardecimales with 2 once more.
                                If IsRedondearMonto(PrecioUsdConIVA) = True Then
                                    PrecioUsdConIVA = Picardecimales(PrecioUsdConIVA, 2)
                                    PrecioUsdConIVA = PrecioUsdConIVA + 0.01D
                                End If
                                PrecioUsdConIVA = Picardecimales(PrecioUsdConIVA, 2)
                                'Verifico si el precio está en Bs ó en Dolares
                                PrecioUsd = PrecioUsdConIVA / (1 + (Replace((Datos.Tables(0).Rows(i).Item("PorcImpueto")), ".", ",") / 100))
                                PrecioBs = PrecioUsd * TasaDolar
                                ' For the bolivar price list, Price is sent unchanged as @Precio,
                                ' and @PrecioUsd is Price divided by the rate, formatted to two
                                ' decimals: Price 360 at rate 36 gives 10.00. Every other list
                                ' sends the PrecioBs and PrecioUsd computed above, so the rounding
                                ' only affects those lists.
                                If CodListMonedaExt = DatosDefault.Tables(0).Rows(0).Item("CodListaBs") Then
                                    cmd2.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",")
                                    cmd2.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = FormatNumber((Replace(Datos.Tables(0).Rows(i).Item("Price"), ".", ",") / TasaDolar), 2)
                                Else
                                    cmd2.Parameters.Add("@Precio", SqlDbType.Decimal).Value = PrecioBs
                                    cmd2.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioUsd
                                    If Datos.Tables(0).Rows(i).Item("U_PRECIOFIJO") = "Y" Then
                                    End If
                                End If
                                ' Both dates are set to today on every sync, for new items and
                                ' existing items alike.
                                cmd2.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                                cmd2.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                                cmd2.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"
                                cmd2.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItmsGrpNam")
                                cmd2.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("U_Tipo_umv")
                                If Datos.Tables(0).Rows(i).Item("invntItem") = "Y" Then
                                    cmd2.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = True
                                Else
                                    cmd2.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = False
                                End If
                                If Datos.Tables(0).Rows(i).Item("SellItem") = "Y" Then
                                    cmd2.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                                Else
                                    cmd2.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = False
                                End If
                                If Datos.Tables(0).Rows(i).Item("PrchseItem") = "Y" Then
                                    cmd2.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = True
                                Else
                                    cmd2.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = False
                                End If
                                ' An item that cannot be sold is always sent as blocked. A
                                ' sellable item is blocked only when frozenFor is "Y".
                                If Datos.Tables(0).Rows(i).Item("SellItem") = "Y" Then
                                    If Datos.Tables(0).Rows(i).Item("frozenFor") = "Y" Then
                                        cmd2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                                    Else
                                        cmd2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                                    End If
                                Else
                                    cmd2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                                End If
                                cmd2.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Categoria")
                                cmd2.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = "N/A"
                                cmd2.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Categoria")
                                cmd2.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("NomCategoria")
                                cmd2.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Tipo")
                                cmd2.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("NomTipo")

                                cmd2.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Composicion")
                                cmd2.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("NomComposicion")
                                cmd2.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("FormGeom")
                                cmd2.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("NomFormGeom")
                                cmd2.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Textura")
                                cmd2.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("NomTextura")
                                cmd2.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("DescAdicional")
                                cmd2.Parameters.Add("@Color", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Color")
                                cmd2.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("NomColor")
                                cmd2.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Medida")
                                cmd2.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("UNMED")
                                cmd2.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CBM")
                                ' These fixed values apply to every synced item: available, no
                                ' IMEI, "N/A" for subgroup and department, not perishable, an
                                ' empty lot, and today's date as expiry.
                                cmd2.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                                If Datos.Tables(0).Rows(i).Item("ManSerNum") = "Y" Then
                                    cmd2.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "SI"
                                Else
                                    cmd2.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "NO"
                                End If
                                cmd2.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = False
                                cmd2.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = "N/A"
                                cmd2.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = "N/A"
                                cmd2.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                                ' A FirmCode of -1 gives "N/A" for both the brand code and the
                                ' brand name. IIf evaluates both branches, so FirmName is read
                                ' even when it is not used.
                                cmd2.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(i).Item("FirmCode") = -1, "N/A", Datos.Tables(0).Rows(i).Item("FirmCode"))
                                cmd2.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = IIf(Datos.Tables(0).Rows(i).Item("FirmCode") = -1, "N/A", Datos.Tables(0).Rows(i).Item("FirmName"))
                                cmd2.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                                cmd2.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                                cmd2.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = Date.Today
                                'CAMPOS NUEVOS DE COSTEO
                                cmd2.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0
                                cmd2.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("UgpCode")
                                cmd2.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("BuyUnitMsr")
                                cmd2.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("NumInBuy")

                                ' The currency comes from the Currency column of the row. When
                                ' that is DBNull, the price list's primary currency (PrimCurr) is
                                ' used instead.
                                cmd2.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = IIf(IsDBNull(Datos.Tables(0).Rows(i).Item("Currency")), Datos.Tables(0).Rows(i).Item("PrimCurr"), Datos.Tables(0).Rows(i).Item("Currency"))

                                If Datos.Tables(0).Rows(i).Item("U_PRECIOFIJO") = "Y" Then
                                    cmd2.Parameters.Add("@PrecioFijo", SqlDbType.Bit).Value = True
                                Else
                                    cmd2.Parameters.Add("@PrecioFijo", SqlDbType.Bit).Value = False
                                End If
                                ' Command text and type are set again on every row, because the
                                ' command was first used for the warehouse query.
                                cmd2.CommandText = "NORVALOR_POS_InsertOrUpdateArticulos"
                                cmd2.CommandType = CommandType.StoredProcedure
                                cmd2.ExecuteNonQuery()
                            Catch ex As Exception
                                cmd2.Connection.Close()
                                cmd2.Connection.Dispose()
                                Return ex.Message

                            End Try

                        Next
                        cmd2.Connection.Close()
                        cmd2.Connection.Dispose()
                    End If
                End If
            End If
            ' This is reached after the last row, or directly when Datos has no table or no rows.
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return Err.Description
        End Try
    End Function

    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function BorrarArticulosIntegrador(ByVal Articulo As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn

        cmd.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo

        cmd.CommandText = "delete from [@NORVALOR_ARTICULOS] where code = @Articulo"
        cmd.CommandType = CommandType.Text
        cmd.Connection.Open()
        Dim i As Integer
        Try
            i = cmd.ExecuteNonQuery
        Catch
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Throw
        End Try
        ' ExecuteNonQuery returns the number of deleted rows, so several matching rows still count
        ' as one success.
        If i > 0 Then
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "UNSUCCESSFULL"

        End If

    End Function


    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function ActualizaEstatusArticulosIntegrador(ByVal Articulo As String, ByVal Sucursal As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn

        cmd.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
        ' A null branch is bound as an empty string rather than as a null parameter value.
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = If(Sucursal, "")

        cmd.CommandText = "Update [@NORVALOR_ARTICULOS] set U_ACTUALIZADO='Y' where Name = @Articulo and  U_SUCURSAL=@Sucursal"
        cmd.CommandType = CommandType.Text
        cmd.Connection.Open()
        Dim i As Integer
        Try
            i = cmd.ExecuteNonQuery
        Catch
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Throw
        End Try
        If i > 0 Then
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "UNSUCCESSFULL"

        End If

    End Function

    ''' <summary>
    ''' Runs the back-office procedure NORVALOR_BloquearArticuloEliminadoSAP for one item code. The
    ''' result follows the row count that the procedure reports to ExecuteNonQuery. A positive count
    ''' gives "SUCCESSFULL", while zero, or -1 when no count is reported, gives "UNSUCCESSFULL".
    ''' Errors close the connection and are rethrown.
    ''' </summary>
    <WebMethod(Description:="Devuelve String con la respuesta")>
    Public Function UpdateBloquearArticuloEliminadoSAPB1Integrador(ByVal CodArticulo As String) As String
        'SI EMPIECE LA INTEGRACION APARTIR DE ESTE PUNTO
        'ESTE PROCEDIMIENTO ME SERVIRA PARA REPLICAR LA MISMA FUNCIONALIDADA DEL TRIGGER
        'CREADO EN BACKOFICE PARA DESACTIVAR EL PRODUCTO Y PONERLO INACTIVO
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_BloquearArticuloEliminadoSAP"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Connection.Open()
        Dim i As Integer
        Try
            i = cmd.ExecuteNonQuery
        Catch
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Throw
        End Try
        If i > 0 Then
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
    End Function


    <WebMethod(Description:="Devuelve las entradas de mercancia por compra de sap")>
    Public Function GetEntradaIntegrador(ByVal BplID As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = KLKPOS_ConnectionStringSAP
        cmd.Connection = cn


        cmd.CommandText = "select Code, Name from [@NORVALOR_ENTRADAS] where U_SUCURSAL=@BplID"
        cmd.Parameters.Add("@BplID", SqlDbType.NVarChar).Value = If(BplID, "")

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        ' Fill opens the closed connection and closes it again by itself. The Close and Dispose
        ' afterwards only release it.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds


    End Function




End Class
