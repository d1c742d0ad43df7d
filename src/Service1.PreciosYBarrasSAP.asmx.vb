Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports System.Web
Imports System.Data.OracleClient
Imports System.Data.SqlClient.SqlConnection
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports System.Security.Cryptography
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService
    'Sincronizacion de precios EXTERNO
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosSAPB1AllPrecios(TipoConexion As String, UrlERP As String, Datos As DataSet) As String
        ' Reads the price-list code and the exchange rate from the first row of the first table
        ' returned by GetParametrizacionSelectAll, so an empty table makes this throw before any
        ' row is processed. Each input row of Datos must carry PriceList, ItemCode, Price,
        ' PorcImpueto, Currency and PrimCurr. Each row becomes one call to
        ' NORVALOR_POS_InsertOrUpdateArticulosPrecios with a USD price and that price multiplied
        ' by TasaDolar.
        Dim codListaPrecio As String = GetParametrizacionSelectAll.Tables(0).Rows(0)("CodListaPrecio")
        Dim TasaDolar As Decimal = GetParametrizacionSelectAll.Tables(0).Rows(0)("TasaDolar")
        Dim Conss As New SqlClient.SqlConnection
        Dim adps As New SqlClient.SqlDataAdapter
        Dim cmds As New SqlClient.SqlCommand
        Dim dt As New DataSet
        Dim dtsincro As New DataSet
        Dim msgError As String
        Dim Conss2 As New SqlClient.SqlConnection ' Conexion que se usara para actualizar los datos que traiga el xml
        Dim cmds2 As New SqlClient.SqlCommand ' Commnad para actualizar los datos que trajo el xml
        Dim adps2 As New SqlClient.SqlDataAdapter
        ' cmds is bound to Conss2, so every Open, Close and Dispose made through cmds.Connection
        ' acts on Conss2; cmds2 shares that same connection.
        Conss2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmds.Connection = Conss2
        Conss.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmds2.Connection = Conss2
        ''OBTENER ALMACENES POS
        cmds.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        cmds.CommandType = CommandType.StoredProcedure
        adps.SelectCommand = cmds
        ' The adapter opens and closes the still-closed connection on its own; dt receives the
        ' warehouse parametrization and is cleared once the loop finishes.
        adps.Fill(dt)
        msgError = ""
        ' When Datos has no tables or its first table has no rows, nothing is written and the
        ' method still returns SUCCESSFULL.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                ' Opened once so that every row reuses the same connection; the adapter call above
                ' left it closed.
                cmds.Connection.Open()
                Try
                    '' GUARDAR EN EL OTRO SERVIDOR
                    For ix = 0 To Datos.Tables(0).Rows.Count - 1
                        ' The same command object serves every row, so its parameters must be
                        ' cleared or each pass would add duplicates of the previous ones.
                        cmds.Parameters.Clear()
                        cmds.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(ix).Item("PriceList")
                        cmds.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(ix).Item("ItemCode")
                        ''***********PRECIO SIN IVA************************
                        Dim PrecioSinIva As Decimal = CDec(Replace(Datos.Tables(0).Rows(ix).Item("Price"), ".", ","))
                        ' Price arrives as text with '.' as the decimal mark and is switched to
                        ' ',' before conversion, so the conversion depends on the server culture
                        ' reading ',' as the decimal separator. This amount is computed again
                        ' further down from the adjusted tax-inclusive price.
                        Dim PrecioConIva As Decimal = CDec(FormatNumber(CDbl(Replace(Datos.Tables(0).Rows(ix).Item("Price"), ".", ",")) * CDbl(TasaDolar), 2))

                        'Recuperacion de Precios Usd a traves del Precio Conciva
                        Dim PrecioBaseIGTF As Decimal = PrecioSinIva + PrecioSinIva * (Replace(Datos.Tables(0).Rows(ix).Item("PorcImpueto"), ".", ",") / 100)

                        ' The tax-inclusive amount is built from the net price and the PorcImpueto
                        ' percentage: a net price of 10 with PorcImpueto 16 gives 10 + 10 × 0.16 =
                        ' 11.6. When IsRedondearMonto approves the amount, it goes through
                        ' Picardecimales with two places and gains one cent before the common
                        ' two-place step below.
                        If IsRedondearMonto(PrecioBaseIGTF) Then
                            PrecioBaseIGTF = Picardecimales(PrecioBaseIGTF, 2)
                            PrecioBaseIGTF = PrecioBaseIGTF + 0.01D
                        End If
                        PrecioBaseIGTF = Picardecimales(PrecioBaseIGTF, 2)
                        ' Dividing the adjusted tax-inclusive amount by (1 + rate/100) gives back
                        ' the net USD price that matches it: 11.6 / 1.16 = 10.
                        PrecioSinIva = PrecioBaseIGTF / (1 + (Replace(Datos.Tables(0).Rows(ix).Item("PorcImpueto"), ".", ",") / 100))
                        ' The local amount is the net USD price times TasaDolar; at a rate of 36,
                        ' a net price of 10 becomes 360.
                        PrecioConIva = PrecioSinIva * TasaDolar

                        cmds.Parameters.Add("@Precio", SqlDbType.Decimal).Value = PrecioConIva
                        cmds.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioSinIva
                        cmds.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                        ' IIf evaluates both arguments, so the table needs both the Currency and
                        ' PrimCurr columns even when Currency is filled; PrimCurr is used only
                        ' when Currency is DBNull.
                        cmds.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = IIf(IsDBNull(Datos.Tables(0).Rows(ix).Item("Currency")), Datos.Tables(0).Rows(ix).Item("PrimCurr"), Datos.Tables(0).Rows(ix).Item("Currency"))
                        ' The default warehouse comes from the first row of the second table of
                        ' the parametrization, read again on every row.
                        cmds.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = GetParametrizacionSelectAll.Tables(1).Rows(0).Item("CodigoAlmacen")
                        cmds.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = Now
                        cmds.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"
                        cmds.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                        cmds.CommandType = CommandType.StoredProcedure
                        ' No transaction surrounds the loop: if a row fails, the rows already sent
                        ' stay written and the exception message is returned.
                        cmds.ExecuteNonQuery()
                    Next
                    ' SqlConnection accepts Close and Dispose a second time, so the repeat in
                    ' Finally does not throw after this successful path.
                    cmds.Connection.Close()
                    cmds.Connection.Dispose()
                    dt.Tables.Clear()
                Catch ex As Exception
                    ' Errors come back as the returned string rather than being thrown; Finally
                    ' still closes the connection.
                    Return ex.Message
                Finally
                    cmds.Connection.Close()
                    cmds.Connection.Dispose()
                End Try
            End If
        End If
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Queries the SAP database for the prices of the given price lists and returns them as JSON.
    ''' Each result row holds ItemCode, PorcImpueto and one column per price-list number, which is
    ''' the layout SincronizarPreciosArticulosSAPB1AllNew reads from its third column on.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap")>
    Public Function GetPreciosArticulosSAPAllNew(CodListaPrecio As String, IntervaloFecha As Integer) As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Cons.ConnectionString = KLKPOS_ConnectionStringSAP

        cmds.Connection = Cons
        ' A timeout of zero lets the command run without a time limit.
        cmds.CommandTimeout = 0


        ' IntervaloFecha is added to today, so a negative value reaches back in time: -7 gives a
        ' range from seven days ago to today. The date filter itself is applied only when
        ' IntervaloFecha is negative.
        cmds.Parameters.Add("@FechaIncial", SqlDbType.Date).Value = Today.AddDays(IntervaloFecha)
        cmds.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = Today
        cmds.CommandType = CommandType.Text
        ' Only digits and commas survive, because the list is written straight into the SQL text:
        ' " 1, 2;3" becomes "1,23", and Nothing becomes an empty string.
        CodListaPrecio = Regex.Replace(If(CodListaPrecio, ""), "[^0-9,]", "")
        ' Three batches nest here. The outer batch embeds the list and the two date parameters, as
        ' yyyymmdd text (style 112), into @Query. @Query gathers the matching ListNum values from
        ' OPLN into a bracketed column list and builds @dml, which pivots ITM1 prices with
        ' avg(Price) into one column per list. Items without a tax code get a rate of 16, and the
        ' create/update date condition is spliced in only when @IntervaloFecha is below zero;
        ' otherwise every item of the listed price lists is returned.
        cmds.CommandText =
        $"begin
                               DECLARE
                               @CodListaPrecio NVarchar(max)='{CodListaPrecio}',
                               @IntervaloFecha int=Convert(Int,'{IntervaloFecha}');
                               DECLARE @Query	AS NVARCHAR(MAX),
                               @Condicion as nvarchar(200)='and (oitm.createdate between''+@WhereFecha+'' or oitm.updatedate between ''+ @WhereFecha+'')';
                               
                               SET @Query = '
                               DECLARE @dml AS NVARCHAR(MAX);
                               DECLARE @ColumnName AS NVARCHAR(1000);
                               DECLARE @CodListaPrecio NVarchar(max)='+ CHAR(39) + @CodListaPrecio + CHAR(39) + ';
                               DECLARE @FechaIncio date='+ CHAR(39) + (CONVERT(nvarchar(24), @FechaIncial, 112))+ CHAR(39) + ';
                               DECLARE @FechaFin date='+ CHAR(39) + (CONVERT(NVARCHAR(24), @FechaFinal, 112))+ CHAR(39) + ';
                               Declare @WhereFecha		AS NVARCHAR(2000) = CHAR(39) + (CONVERT(VARCHAR(24), @FechaIncio, 112)) + CHAR(39) + ''AND'' + CHAR(39) + (CONVERT(VARCHAR(24), @FechaFin, 112)) + CHAR(39)
                               begin
                               SELECT @ColumnName= ISNULL(@ColumnName + '','','''') 
                                      +  QUOTENAME(ListNum)
                               FROM (SELECT DISTINCT  ListNum
                                        FROM OPLN where ListNum in ('+@CodListaPrecio+') ) AS ListasPrecio'
                               SET @Query +=
                               '
                               SET @dml = 
                                 N''SELECT ItemCode,PorcImpueto,''+ @ColumnName + '' FROM
                                 (
                               	select OITM.ItemCode, isnull(itm1.Price,0) Price,PriceList,ISNULL(OSTA.Rate,16) PorcImpueto --,OPLN.PrimCurr --,Currency
                                   from OITM 
                                   inner join ITM1 
                                   on oitm.itemcode = itm1.itemcode  
                               	inner join OPLN
                               	on ITM1.PriceList=OPLN.ListNum  
                               	Left join OSTA
                               	on OITM.TaxCodeAR=OSTA.Code
                                   where itm1.pricelist in (''+@CodListaPrecio+'') '+IIF(@IntervaloFecha<0,@condicion,'') +') AS T
                                   PIVOT(avg(Price) 
                                   FOR PriceList IN ('' + @ColumnName + '')) AS PivotTable''
                               EXEC sp_executesql @dml
                               --print @dml
                               end'
                               EXEC sp_executesql @Query
                               --print @Query
                               end"

        dts.SelectCommand = cmds
        ' Fill opens the connection and closes it again on its own.
        dts.Fill(ds)
        cmds.Connection.Close()
        cmds.Connection.Dispose()

        Dim json As String
        ' Json.NET writes the DataSet as an object keyed by table name, each key holding an array
        ' of row objects.
        json = JsonConvert.SerializeObject(ds)
        Return json

    End Function

    ''' <summary>
    ''' Performs the same price sync as SincronizarArticulosSAPB1AllPrecios, but Datos holds the
    ''' pivoted layout of GetPreciosArticulosSAPAllNew. Each column after the first two is a price
    ''' list, and each item gets one stored-procedure call per list, so there are rows × lists calls
    ''' in all.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarPreciosArticulosSAPB1AllNew(TipoConexion As String,
                                                  UrlERP As String,
                                                  Datos As DataSet) As String
        Dim dtp As New DataSet
        Dim codListaPrecio As String
        Dim TasaDolar As Decimal
        ' The parametrization is fetched once and reused for the exchange rate, the CodListaBs
        ' comparison and the default warehouse.
        dtp = GetParametrizacionSelectAll()
        codListaPrecio = dtp.Tables(0).Rows(0)("CodListaPrecio")
        TasaDolar = dtp.Tables(0).Rows(0)("TasaDolar")

        Dim Conss As New SqlClient.SqlConnection
        Dim adps As New SqlClient.SqlDataAdapter
        Dim cmds As New SqlClient.SqlCommand
        Dim dt As New DataSet
        Dim dtsincro As New DataSet
        Dim msgError As String

        Dim Conss2 As New SqlClient.SqlConnection ' Conexion que se usara para actualizar los datos que traiga el xml
        Dim cmds2 As New SqlClient.SqlCommand ' Commnad para actualizar los datos que trajo el xml
        Dim adps2 As New SqlClient.SqlDataAdapter
        Conss2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmds.Connection = Conss2
        Conss.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmds2.Connection = Conss2
        ''OBTENER ALMACENES POS
        cmds.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
        cmds.CommandType = CommandType.StoredProcedure
        adps.SelectCommand = cmds
        adps.Fill(dt)
        msgError = ""
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cmds.Connection.Open()
                Try
                    '' GUARDAR EN EL OTRO SERVIDOR
                    For ix = 2 To Datos.Tables(0).Columns.Count - 1
                        ' The column name is the price-list number, and it is sent as
                        ' @ListaPrecio.
                        Dim ListaPrecio As String = Datos.Tables(0).Columns(ix).ColumnName
                        For ii = 0 To Datos.Tables(0).Rows.Count - 1
                            cmds.Parameters.Clear()
                            cmds.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio
                            cmds.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(ii).Item("ItemCode")
                            Dim PrecioSinIva As Decimal
                            Dim PrecioConIva As Decimal
                            Dim esListaBs As Boolean = False

                            ' For the list named by CodListaBs, the cell is taken as the local
                            ' amount and the USD price is found by dividing by TasaDolar, so 360
                            ' at a rate of 36 gives 10. Every other list is taken as USD and
                            ' multiplied by the rate.
                            If dtp.Tables(0).Rows(0)("CodListaBs") = ListaPrecio Then
                                PrecioSinIva = CDbl(Replace(Datos.Tables(0).Rows(ii).Item(ListaPrecio), ".", ",")) / CDbl(TasaDolar)
                                PrecioConIva = CDec(Replace(Datos.Tables(0).Rows(ii).Item(ListaPrecio), ".", ","))
                                esListaBs = True
                            Else
                                PrecioSinIva = CDec(Replace(Datos.Tables(0).Rows(ii).Item(ListaPrecio), ".", ","))
                                PrecioConIva = CDbl(Replace(Datos.Tables(0).Rows(ii).Item(ListaPrecio), ".", ",")) * CDbl(TasaDolar)
                                esListaBs = False
                            End If


                            ' Runs the same tax round-trip as SincronizarArticulosSAPB1AllPrecios:
                            ' a net price of 10 at 16 percent gives 11.6, which may move by one
                            ' cent when IsRedondearMonto approves and is then divided back by
                            ' 1.16.
                            Dim PrecioBaseIGTF As Decimal = PrecioSinIva + PrecioSinIva * (Replace(Datos.Tables(0).Rows(ii).Item("PorcImpueto"), ".", ",") / 100)

                            If IsRedondearMonto(PrecioBaseIGTF) Then
                                PrecioBaseIGTF = Picardecimales(PrecioBaseIGTF, 2)
                                PrecioBaseIGTF = PrecioBaseIGTF + 0.01D
                            End If
                            PrecioBaseIGTF = Picardecimales(PrecioBaseIGTF, 2)
                            PrecioSinIva = PrecioBaseIGTF / (1 + (Replace(Datos.Tables(0).Rows(ii).Item("PorcImpueto"), ".", ",") / 100))

                            ' For the CodListaBs list, the local amount from SAP is kept and the
                            ' USD price is derived from it again, replacing the tax-adjusted
                            ' value. For the other lists, the adjusted USD price sets the local
                            ' amount.
                            If esListaBs = True Then
                                PrecioSinIva = PrecioConIva / TasaDolar
                            Else
                                PrecioConIva = PrecioSinIva * TasaDolar
                            End If

                            cmds.Parameters.Add("@Precio", SqlDbType.Decimal).Value = PrecioConIva
                            cmds.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = PrecioSinIva ''Precio Usd
                            cmds.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0 ''Costo
                            ' Currency is always sent as USD here, unlike
                            ' SincronizarArticulosSAPB1AllPrecios, which takes it from the row.
                            cmds.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                            cmds.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = dtp.Tables(1).Rows(0).Item("CodigoAlmacen")
                            cmds.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = Date.Now
                            cmds.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"
                            cmds.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosPrecios"
                            cmds.CommandType = CommandType.StoredProcedure
                            cmds.ExecuteNonQuery()
                        Next
                    Next
                    cmds.Connection.Close()
                    cmds.Connection.Dispose()
                    dt.Tables.Clear()
                Catch ex As Exception
                    ' As in the other sync, any rows processed before the failure stay written,
                    ' and Finally closes the shared connection.
                    Return ex.Message
                Finally
                    cmds.Connection.Close()
                    cmds.Connection.Dispose()
                End Try
            End If
        End If

        Return "SUCCESSFULL"
    End Function


    ''' <summary>
    ''' Returns every barcode/item pair in OBCD as JSON, with no filter. Its BcdCode and ItemCode
    ''' columns are the ones SincronizarBarrasSAPB1All reads.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Public Function GetCodBarrasSAPB1() As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Cons.ConnectionString = KLKPOS_ConnectionStringSAP

        cmds.Connection = Cons

        cmds.CommandText = "select BcdCode, ItemCode  from OBCD"


        cmds.CommandType = CommandType.Text

        dts.SelectCommand = cmds
        dts.Fill(ds)
        ' Fill has already closed the connection it opened, so these calls only release it.
        cmds.Connection.Close()
        cmds.Connection.Dispose()

        Dim json As String
        json = JsonConvert.SerializeObject(ds)
        Return json

    End Function

    ''' <summary>
    ''' Runs the same query as GetCodBarrasSAPB1, limited to one item through a parameter; an item
    ''' without barcodes yields a table with no rows.
    ''' </summary>
    <WebMethod(Description:="Obtiene los codigos de barra asociados a un articulo")>
    Public Function GetCodBarrasSAPB1Articulo(CodArticulo As String) As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Cons.ConnectionString = KLKPOS_ConnectionStringSAP

        cmds.Connection = Cons
        cmds.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo

        cmds.CommandText = "select BcdCode, ItemCode  from OBCD where ItemCode=@CodArticulo"


        cmds.CommandType = CommandType.Text

        dts.SelectCommand = cmds
        dts.Fill(ds)
        cmds.Connection.Close()
        cmds.Connection.Dispose()

        Dim json As String
        json = JsonConvert.SerializeObject(ds)
        Return json

    End Function

    ''' <summary>
    ''' Writes each ItemCode/BcdCode row of Datos to the POS through
    ''' NORVALOR_POS_InsertOrUpdateBarra on one open connection. There is no Catch, so a failing row
    ''' sends the exception to the caller after Finally closes the connection, and the rows already
    ''' written remain.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Public Function SincronizarBarrasSAPB1All(TipoConexion As String,
                                       UrlERP As String,
                                       Datos As DataSet) As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

                cmds.Connection = Cons
                cmds.Connection.Open()
                Try

                ' The Decimal counter is converted to an integer row index each time a row is
                ' read.
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cmds.Parameters.Clear()
                    cmds.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                    cmds.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("BcdCode")

                    cmds.CommandText = "NORVALOR_POS_InsertOrUpdateBarra"
                    cmds.CommandType = CommandType.StoredProcedure
                    cmds.ExecuteNonQuery()
                Next

                Finally
                ' This runs on success and on failure alike, so the connection opened before the
                ' loop is always closed.
                cmds.Connection.Close()
                cmds.Connection.Dispose()
                End Try

            End If

        End If

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Works like SincronizarBarrasSAPB1All, except that the barcode is read from a CodBarra column
    ''' instead of BcdCode.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los codigos de barra usando el integrador")>
    Public Function SincronizarBarrasSAPB1AllIntegrador(Datos As DataSet) As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

                cmds.Connection = Cons
                cmds.Connection.Open()
                Try

                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cmds.Parameters.Clear()
                    cmds.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("ItemCode")
                    cmds.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodBarra")

                    cmds.CommandText = "NORVALOR_POS_InsertOrUpdateBarra"
                    cmds.CommandType = CommandType.StoredProcedure
                    cmds.ExecuteNonQuery()
                Next

                Finally
                cmds.Connection.Close()
                cmds.Connection.Dispose()
                End Try

            End If

        End If

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns SUCCESSFULL only when the procedure reports at least one affected row, UNSUCCESSFULL
    ''' for zero or a negative count, and the exception message on failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza los codigos de barra de los articulos bloqueados")>
    Public Function UpdateBarraArticulosBloqueados(CodArticulo As String, CodBarra As String) As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Try

            Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmds.Connection = Cons

            cmds.CommandText = "NORVALOR_POS_UpdateBarrasArticuloBloqueado"
            cmds.CommandType = CommandType.StoredProcedure
            cmds.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cmds.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
            cmds.Connection.Open()
            Dim filas As Integer = cmds.ExecuteNonQuery()
            If filas > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Runs after any of the three returns, so the connection is closed whichever result is
            ' sent back.
            Cons.Close()
            Cons.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the rows of sp_NORVALOR_FACTURASSAP_PORENVIAR as a DataSet, which the web service
    ''' serializes as XML, unlike the JSON strings returned by the SAP queries above.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasPorEnviarSAP() As DataSet
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmds.Connection = Cons

        cmds.CommandText = "sp_NORVALOR_FACTURASSAP_PORENVIAR"
        cmds.CommandType = CommandType.StoredProcedure
        dts.SelectCommand = cmds
        dts.Fill(ds)
        cmds.Connection.Close()
        cmds.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Filters sp_NORVALOR_FACTURASSAP_PORENVIAR_LINE by cash register, opening and branch, all
    ''' three passed as text.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasPorEnviarSAPLine(Caja As String, Apertura As String, IdSucursal As String) As DataSet
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmds.Connection = Cons

        cmds.CommandText = "sp_NORVALOR_FACTURASSAP_PORENVIAR_LINE"
        cmds.CommandType = CommandType.StoredProcedure
        cmds.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmds.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmds.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal
        dts.SelectCommand = cmds
        dts.Fill(ds)
        cmds.Connection.Close()
        cmds.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Uses the same three filters as GetListadoFacturasPorEnviarSAPLine but calls the articles
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetArticulosFacturasPorEnviarSAPLine(Caja As String, Apertura As String, IdSucursal As String) As DataSet
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Dim dts As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmds.Connection = Cons

        cmds.CommandText = "sp_NORVALOR_FACTURASSAP_PORENVIAR_ARTICULOSLINE"
        cmds.CommandType = CommandType.StoredProcedure
        cmds.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmds.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
        cmds.Parameters.Add("@IdSucursal ", SqlDbType.NVarChar).Value = IdSucursal
        dts.SelectCommand = cmds
        dts.Fill(ds)
        cmds.Connection.Close()
        cmds.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Calls NORVALOR_UpdateFacturaEnviadoASAPCredito for one cash register, opening and branch.
    ''' The SUCCESSFULL/UNSUCCESSFULL result follows the affected-row count, as in
    ''' UpdateBarraArticulosBloqueados.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateFacturaEnviadoASAPIntegrador(CodCaja As String, CodApertura As String,
                                                       IdSucursal As String) As String
        Dim Cons As New SqlClient.SqlConnection
        Dim cmds As New SqlClient.SqlCommand
        Try
            Cons.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmds.Connection = Cons

            cmds.CommandText = "NORVALOR_UpdateFacturaEnviadoASAPCredito"
            cmds.CommandType = CommandType.StoredProcedure
            cmds.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmds.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cmds.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

            cmds.Connection.Open()
            If cmds.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            Cons.Close()
            Cons.Dispose()
        End Try
    End Function

End Class
