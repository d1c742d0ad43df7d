Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.OracleClient



Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Consolidado"

    ''' <summary>
    ''' Returns one item row from the database behind KLKPOS_ConnectionStringSAP with its list price
    ''' converted by the exchange rate, the tax amount, the total and an unconverted tax-inclusive
    ''' price. Before the item query runs, it makes two in-process calls: GetTasaCambioSAP for the
    ''' rate and GetParametrizacionSelectAllConsolidado for the price list code. The call therefore
    ''' touches two databases, and it throws if either lookup returns no rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve un Dataset articulos de sap")> _
    Public Function GetConsultaArticuloSAPDataset(ByVal ItemCode As String) As DataSet
        Dim Conect As New SqlConnection
        Dim Comand As New SqlCommand
        Dim datAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        Conect.ConnectionString = KLKPOS_ConnectionStringSAP
        Comand.Connection = Conect
        Dim recibe As String
        ' Reads the first column of the first row, which is the latest rate. An empty rate table
        ' makes Rows(0) throw before any item query is sent. The Object cell is converted
        ' implicitly to Decimal.
        Dim tasa As Decimal = GetTasaCambioSAP().Tables(0).Rows(0)(0)
        ' The price list code comes from the first row of the Principal table, which is the
        ' parameter procedure's first result set; any other rows are ignored.
        Dim Pricelist As String = GetParametrizacionSelectAllConsolidado().Tables(0).Rows(0)("CodListaPrecio")
        Comand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = ItemCode
        Comand.Parameters.Add("@tasa", SqlDbType.Decimal).Value = tasa
        Comand.Parameters.Add("@Pricelist", SqlDbType.NVarChar).Value = Pricelist
        ' VAT is read from any one PDN1 row for the item, because TOP 1 has no ORDER BY. With no
        ' PDN1 row the subquery is NULL, so IVA, Total and U_C1 come back NULL. Example: Price 10,
        ' VatPrcnt 16 and rate 36 give Price 360, IVA 57.6, Total 417.6 and U_C1 11.6, where U_C1
        ' is not converted. The OITW join yields one row per warehouse, and the GROUP BY folds
        ' them back into one row per item and price. An item that is not in the price list returns
        ' an empty table.
        Comand.CommandText = "select OITM.itemcode,OITM.ItemName,OITB.ItmsGrpNam,OITM.CodeBars,(ITM1.Price* @tasa) Price, (((ITM1.Price * (select top 1 VatPrcnt from PDN1 where ItemCode = @Entrada))/100) * @tasa )IVA, (ITM1.Price * @tasa)+(((ITM1.Price*(select top 1 VatPrcnt from PDN1 where ItemCode = @Entrada))/100) * @tasa)Total, ITM1.Price+((ITM1.Price*(select top 1 VatPrcnt from PDN1 where ItemCode = @Entrada))/100) U_C1 from OITM inner join OITB ON OITM.ItmsGrpCod = OITB.ItmsGrpCod  INNER JOIN ITM1 on oitm.ItemCode = ITM1.ItemCode INNER JOIN OITW on ITM1.ItemCode = OITW.ItemCode where OITM.ItemCode = @Entrada And ITM1.PriceList =  @Pricelist group by  OITM.itemcode,OITM.ItemName,OITB.ItmsGrpNam,OITM.CodeBars,ITM1.Price"
        Comand.CommandType = CommandType.Text
        datAdapter.SelectCommand = Comand
        ' Fill opens the closed connection for the query and closes it again afterwards; the Close
        ' and Dispose below then release it.
        datAdapter.Fill(dataSet)

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return dataSet
    End Function
    ''' <summary>
    ''' Returns a one-row, one-column table holding the most recent USD rate in ORTT whose RateDate
    ''' is not later than the server's current time. If no rate qualifies, the table is empty, and
    ''' callers that index Rows(0) then throw.
    ''' </summary>
    <WebMethod(Description:="Devuelve un Dataset articulos de sap")> _
    Public Function GetTasaCambioSAP() As DataSet
        Dim Conect As New SqlConnection
        Dim Comand As New SqlCommand
        Dim datAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        Conect.ConnectionString = KLKPOS_ConnectionStringSAP
        Comand.Connection = Conect
        Dim recibe As String
        Comand.CommandText = "select top 1 ORTT.rate from ORTT where  ORTT.Currency ='USD' and ortt.RateDate<=GETDATE()order by RateDate desc"
        Comand.CommandType = CommandType.Text
        datAdapter.SelectCommand = Comand
        datAdapter.Fill(dataSet)

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return dataSet
    End Function

    ''' <summary>
    ''' Runs the parameter procedure against NORVALOR_BACKOFICE_ConnectionString_Sucursal, whereas
    ''' the other back-office methods here use NORVALOR_BACKOFICE_ConnectionString. The procedure
    ''' must return at least three result sets, or the renaming below throws
    ''' IndexOutOfRangeException. GetConsultaArticuloSAPDataset depends on the CodListaPrecio column
    ''' of the first one.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Parametrizaciones")> _
    Public Function GetParametrizacionSelectAllConsolidado() As DataSet
        Dim Conect As New SqlConnection
        Dim Comand As New SqlCommand
        Dim datAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        Conect.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        Comand.Connection = Conect
        Comand.CommandText = "NORVALOR_PARAMETRIZACIONES_SelectAll"
        Comand.CommandType = CommandType.StoredProcedure
        datAdapter.SelectCommand = Comand
        datAdapter.Fill(dataSet)

        ' Renaming lets callers and SOAP clients address the tables as Principal, Almacen and Dias
        ' instead of the default Table, Table1 and Table2.
        dataSet.Tables(0).TableName = "Principal"
        dataSet.Tables(1).TableName = "Almacen"
        dataSet.Tables(2).TableName = "Dias"

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return dataSet
    End Function

    ''' <summary>
    ''' Returns on-hand quantity and barcode for one item in one warehouse. An item with no OITW row
    ''' for that warehouse yields an empty table, not a zero quantity, so callers must check the row
    ''' count.
    ''' </summary>
    <WebMethod(Description:="Devuelve un Dataset con la existencia de un articulo por almacen")> _
    Public Function GetConsultaExistenciaSAPDataset(ByVal ItemCode As String, ByVal Almacen As String) As DataSet
        Dim Conect As New SqlConnection
        Dim Comand As New SqlCommand
        Dim datAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        Conect.ConnectionString = KLKPOS_ConnectionStringSAP
        Comand.Connection = Conect
        Comand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = ItemCode
        Comand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        Comand.CommandText = "SELECT OITW.WHSCODE as CodAlmacen,OITW.OnHand as Existencia,OITM.CodeBars CodBarra " & _
                                " FROM OITW INNER JOIN OITM ON OITW.ItemCode = OITM.ItemCode " & _
                                " WHERE OITW.ItemCode = @Entrada AND  OITW.WhsCode=@Almacen "
        Comand.CommandType = CommandType.Text
        datAdapter.SelectCommand = Comand
        datAdapter.Fill(dataSet)

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return dataSet
    End Function

    ''' <summary>
    ''' Lists each branch name with its default warehouse, sorted by warehouse code. Warehouses
    ''' whose codes appear in the WHERE clause are left out, so including or excluding one means
    ''' editing that literal list.
    ''' </summary>
    <WebMethod(Description:="Devuelve un Dataset con las sucursales de sap")> _
    Public Function GetConsultaSucursalDataset() As DataSet
        Dim Conect As New SqlConnection
        Dim Comand As New SqlCommand
        Dim datAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        Conect.ConnectionString = KLKPOS_ConnectionStringSAP
        Comand.Connection = Conect
        Dim recibe As String
        Comand.CommandText = "select BPLName,DflWhs from OBPL where DflWhs<>'MCBO01' and DflWhs<>'ELEG' and DflWhs<>'D012021' and DflWhs<>'D022021'  and  DflWhs<>'TRANS' and  DflWhs<>'FULL' and  DflWhs<>'GLOB' 
                                order by DflWhs"
        Comand.CommandType = CommandType.Text
        datAdapter.SelectCommand = Comand
        datAdapter.Fill(dataSet)

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return dataSet
    End Function

    ''' <summary>
    ''' Merges the PDN1 and IGN1 lines for one item and warehouse into a single-row table named HDR.
    ''' Quantity is the sum of both totals, and DocDate is the later of the two latest document
    ''' dates. Both columns are typed String, so callers receive the number and the date in their
    ''' string form.
    ''' </summary>
    <WebMethod(Description:="Devuelve un Dataset con la existencia de un articulo por almacen")> _
    Public Function GetConsultaEntradaPorAlmacenDataset(ByVal ItemCode As String, ByVal Almacen As String) As DataSet
        Dim Conect As New SqlConnection
        Dim Comand As New SqlCommand
        Dim datAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet
        Dim RESULT As New DataSet

        ' The result schema is built by hand, so the returned table always has exactly these two
        ' columns whatever the batch returns.
        RESULT.Tables.Add("HDR")
        RESULT.Tables(0).Columns.Add("Quantity", GetType(String))
        RESULT.Tables(0).Columns.Add("DocDate", GetType(String))

        Conect.ConnectionString = KLKPOS_ConnectionStringSAP
        Comand.Connection = Conect
        Dim recibe As String
        Comand.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = ItemCode
        Comand.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        ' The four batched SELECTs fill four tables in order: tables 0 and 1 hold the quantity
        ' sums, and tables 2 and 3 hold the latest dates. Aggregates without GROUP BY always
        ' return one row, so Rows(0) exists even when nothing matches. ISNULL turns a missing sum
        ' into 0, and it turns a missing date into SQL Server's zero datetime because ISNULL takes
        ' the type of MAX(DocDate).
        Comand.CommandText = "select  isnull(sum(Quantity),0) Quantity from PDN1 where ItemCode = @Entrada AND WhsCode = @Almacen " & _
                                " select  isnull(sum(Quantity),0) Quantity from IGN1 where ItemCode = @Entrada AND WhsCode = @Almacen " & _
                                " select isnull(MAX(DocDate),0) DocDate from PDN1 where ItemCode = @Entrada AND WhsCode = @Almacen " & _
                                " select isnull(MAX(DocDate),0) DocDate  from IGN1 where ItemCode = @Entrada AND WhsCode = @Almacen "
        Comand.CommandType = CommandType.Text
        datAdapter.SelectCommand = Comand
        datAdapter.Fill(dataSet)

        ' The late-bound comparison keeps the more recent of the two dates. When they are equal,
        ' including the case where neither table has lines, the IGN1 date is used, which is the
        ' same value. The quantities are added late-bound as numbers, so totals of 5 and 3 produce
        ' 8, stored as "8".
        If dataSet.Tables(2).Rows(0)(0) > dataSet.Tables(3).Rows(0)(0) Then
            RESULT.Tables(0).Rows.Add(New Object() {dataSet.Tables(0).Rows(0)(0) + dataSet.Tables(1).Rows(0)(0), dataSet.Tables(2).Rows(0)(0)})
        Else
            RESULT.Tables(0).Rows.Add(New Object() {dataSet.Tables(0).Rows(0)(0) + dataSet.Tables(1).Rows(0)(0), dataSet.Tables(3).Rows(0)(0)})
        End If

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return RESULT
    End Function

    ''' <summary>
    ''' Runs the stock update procedure and reports the outcome as text. It returns "SUCCESSFULL"
    ''' when at least one row was affected, "UNSUCCESSFULL" when none were, or the exception message
    ''' on any failure. Callers must therefore compare the returned string rather than catch errors.
    ''' If the procedure suppresses row counts with SET NOCOUNT ON, ExecuteNonQuery returns -1 and
    ''' the result is "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateExistenciaConsolidado(ByVal CodArticulo As String, ByVal CodigoAlmacen As String, ByVal Existencia As Decimal, ByVal IDSucursal As String) As String

        Dim Conn As New SqlConnection
        Dim Comm As New SqlCommand
        Try

            'Cadena de Conexion
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comm.Connection = Conn

            ' Nombre del Procedimiento Almacenado
            Comm.CommandText = "NORVALOR_UpdateExistenciaConsolidado"
            Comm.CommandType = CommandType.StoredProcedure


            ' Parametros  
            Comm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            Comm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
            Comm.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            Comm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

            ' The connection is opened explicitly because ExecuteNonQuery, unlike
            ' DataAdapter.Fill, does not open it.
            Comm.Connection.Open()
            Dim i As Integer = Comm.ExecuteNonQuery()

            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            ' Runs on every path, including the Return statements inside Try and the Catch, so the
            ' connection is always disposed.
            Conn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Returns the client rows chosen by the pending-clients procedure in default-named tables.
    ''' UpdateClienteEnviadoConsolidado is the matching call that marks a client as sent.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con los Cliente por integrar al servidor central")> _
    Public Function GetClienteConsolidado() As DataSet

        Dim CON As New SqlConnection
        Dim CMD As New SqlCommand
        Dim CMD1 As New SqlCommand
        Dim DA As New SqlDataAdapter
        Dim DS As New DataSet

        CON.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        CMD.Connection = CON
        CMD.CommandText = "sp_NORVALOR_CLIENTE_SelectPorEnviar_Consolidado"
        CMD.CommandType = CommandType.StoredProcedure

        DA.SelectCommand = CMD
        DA.Fill(DS)

        CMD.Connection.Close()
        CMD.Connection.Dispose()

        Return DS
    End Function

    ''' <summary>
    ''' Marks one client as sent by its code. It uses the same text results as
    ''' UpdateExistenciaConsolidado: SUCCESSFULL, UNSUCCESSFULL or the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del Cliente")> _
    Public Function UpdateClienteEnviadoConsolidado(ByVal CodCliente As String) As String

        Dim Conn As New SqlConnection
        Dim Comm As New SqlCommand

        Try
            'Cadena de Conexion
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comm.Connection = Conn

            ' Nombre del Procedimiento Almacenado
            Comm.CommandText = "NORVALOR_UpdateClienteEnviadoConsolidado"
            Comm.CommandType = CommandType.StoredProcedure

            ' Parametros
            Comm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

            Comm.Connection.Open()

            Dim i As Integer = Comm.ExecuteNonQuery()

            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Sends one client to NORVALOR_INSERTAR_CLIENTE_CONSOLIDADO, reading only row 0 of the first
    ''' table in DatosCliente; any further rows are ignored. Every column copied below must exist in
    ''' that table, or the DataRow indexer throws ArgumentException. DBNull cells are sent as SQL
    ''' NULL. Unlike the update methods, a failure is rethrown as a new Exception carrying only the
    ''' error description, so the SOAP caller receives a fault instead of a message string.
    ''' </summary>
    <WebMethod(Description:="Crea el Cliente en el servidor central de POS")> _
    Public Function CreateUpdateClienteConsolidado(ByVal DatosCliente As DataSet) As String

        Dim connect As New SqlConnection
        Try

            Dim comand As New SqlCommand

            connect.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comand.Connection = connect

            ' The connection is opened before the parameters are built, so a failure to connect
            ' goes straight to the Catch.
            comand.Connection.Open()
            ' Definicion de Parametros
            comand.Parameters.Add("@CodCliente", SqlDbType.NVarChar)            'String  
            comand.Parameters.Add("@RifCliente", SqlDbType.NVarChar)
            comand.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            comand.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            comand.Parameters.Add("@Telefono1", SqlDbType.NVarChar)
            comand.Parameters.Add("@Correo", SqlDbType.NVarChar)
            comand.Parameters.Add("@Direccion", SqlDbType.NVarChar)         'String 
            comand.Parameters.Add("@Estatus", SqlDbType.Bit)                'Bit            (True o False)
            comand.Parameters.Add("@FechaUltimaTrans", SqlDbType.Date)      'Date (Solo Fecha)
            comand.Parameters.Add("@Error", SqlDbType.NVarChar)             'String
            comand.Parameters.Add("@CreadoModificado", SqlDbType.Bit)       'Bit            (True o False)
            comand.Parameters.Add("@Agente", SqlDbType.NVarChar)            'CString
            comand.Parameters.Add("@CodigoRet", SqlDbType.NVarChar)         'CString
            comand.Parameters.Add("@NombreRetencion", SqlDbType.NVarChar)   'CString
            comand.Parameters.Add("@Tasa", SqlDbType.Decimal)               'decimal
            comand.Parameters.Add("@CorreoElectronico", SqlDbType.NVarChar) 'CString
            comand.Parameters.Add("@Facebook", SqlDbType.NVarChar)          'CString
            comand.Parameters.Add("@Twitter", SqlDbType.NVarChar)           'CString
            comand.Parameters.Add("@Instagram", SqlDbType.NVarChar)         'CString
            comand.Parameters.Add("@Contribuyente", SqlDbType.NVarChar)     'CString
            comand.Parameters.Add("@SaldoaFavorBs", SqlDbType.Decimal)      'decimal
            comand.Parameters.Add("@SaldoaFavorUSD", SqlDbType.Decimal)     'decimal
            comand.Parameters.Add("@FechaCreacionCliente", SqlDbType.DateTime)       'datetime       (Fecha y Hora)
            comand.Parameters.Add("@FechaModificacionCliente", SqlDbType.DateTime)       'datetime       (Fecha y Hora)
            comand.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar)       'CString
            comand.Parameters.Add("@LimiteCredito", SqlDbType.Decimal)      'decimal
            comand.Parameters.Add("@DiasCredito", SqlDbType.Int)            'integer
            comand.Parameters.Add("@VentasACredito", SqlDbType.Bit)         'Bit            (True o False)

            ' Each cell is passed as a raw Object, and ADO.NET converts it to the declared
            ' SqlDbType when the command executes. A cell that cannot convert, such as text in
            ' DiasCredito, fails the whole call and nothing is returned.
            comand.Parameters("@CodCliente").Value = DatosCliente.Tables(0).Rows(0)("CodCliente")
            comand.Parameters("@RifCliente").Value = DatosCliente.Tables(0).Rows(0)("RifCliente")
            comand.Parameters("@NomCliente").Value = DatosCliente.Tables(0).Rows(0)("NomCliente")
            comand.Parameters("@Telefono").Value = DatosCliente.Tables(0).Rows(0)("Telefono")
            comand.Parameters("@Telefono1").Value = DatosCliente.Tables(0).Rows(0)("Telefono1")
            comand.Parameters("@Correo").Value = DatosCliente.Tables(0).Rows(0)("Correo")
            comand.Parameters("@Direccion").Value = DatosCliente.Tables(0).Rows(0)("Direccion")
            comand.Parameters("@Estatus").Value = DatosCliente.Tables(0).Rows(0)("Estatus")
            comand.Parameters("@FechaUltimaTrans").Value = DatosCliente.Tables(0).Rows(0)("FechaUltimaTrans")
            comand.Parameters("@Error").Value = DatosCliente.Tables(0).Rows(0)("Error")
            comand.Parameters("@CreadoModificado").Value = DatosCliente.Tables(0).Rows(0)("CreadoModificado")
            comand.Parameters("@Agente").Value = DatosCliente.Tables(0).Rows(0)("Agente")
            comand.Parameters("@CodigoRet").Value = DatosCliente.Tables(0).Rows(0)("CodigoRet")
            comand.Parameters("@NombreRetencion").Value = DatosCliente.Tables(0).Rows(0)("NombreRetencion")
            comand.Parameters("@Tasa").Value = DatosCliente.Tables(0).Rows(0)("Tasa")
            comand.Parameters("@CorreoElectronico").Value = DatosCliente.Tables(0).Rows(0)("CorreoElectronico")
            comand.Parameters("@Facebook").Value = DatosCliente.Tables(0).Rows(0)("Facebook")
            comand.Parameters("@Twitter").Value = DatosCliente.Tables(0).Rows(0)("Twitter")
            comand.Parameters("@Instagram").Value = DatosCliente.Tables(0).Rows(0)("Instagram")
            comand.Parameters("@Contribuyente").Value = DatosCliente.Tables(0).Rows(0)("Contribuyente")
            comand.Parameters("@SaldoaFavorBs").Value = DatosCliente.Tables(0).Rows(0)("SaldoaFavorBs")
            comand.Parameters("@SaldoaFavorUSD").Value = DatosCliente.Tables(0).Rows(0)("SaldoaFavorUSD")
            comand.Parameters("@FechaCreacionCliente").Value = DatosCliente.Tables(0).Rows(0)("FechaCreacionCliente")
            comand.Parameters("@FechaModificacionCliente").Value = DatosCliente.Tables(0).Rows(0)("FechaModificacionCliente")
            comand.Parameters("@ListaPrecio").Value = DatosCliente.Tables(0).Rows(0)("ListaPrecio")
            comand.Parameters("@LimiteCredito").Value = DatosCliente.Tables(0).Rows(0)("LimiteCredito")
            comand.Parameters("@DiasCredito").Value = DatosCliente.Tables(0).Rows(0)("DiasCredito")
            comand.Parameters("@VentasACredito").Value = DatosCliente.Tables(0).Rows(0)("VentasACredito")

            ' DEFINICION Y EJECUCION DEL ALMACENADO
            comand.CommandType = CommandType.StoredProcedure
            ' A successful execution returns "SUCCESSFULL" without checking the affected row
            ' count.
            comand.CommandText = "NORVALOR_INSERTAR_CLIENTE_CONSOLIDADO"
            comand.ExecuteNonQuery()
            comand.Parameters.Clear()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Throw (New Exception(Err.Description))
        Finally
            connect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the invoice header rows produced by the consolidation header procedure in
    ''' default-named tables. Their number, box and opening codes are the keys accepted by
    ''' GetTablasFacturasByCodigoConsolidado and UpdateFacturaEnviadoASAPConsolidado.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetFacturasHDRConsolidado() As DataSet

        Dim CON As New SqlConnection
        Dim CMD As New SqlCommand
        Dim CMD1 As New SqlCommand
        Dim DA As New SqlDataAdapter
        Dim DS As New DataSet

        CON.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        CMD.Connection = CON
        CMD.CommandText = "sp_NORVALOR_FACTURAHDR_Consolidado"
        CMD.CommandType = CommandType.StoredProcedure

        DA.SelectCommand = CMD
        DA.Fill(DS)

        CMD.Connection.Close()
        CMD.Connection.Dispose()

        Return DS
    End Function


    ''' <summary>
    ''' Fetches one invoice by number, box code and opening code. The procedure must return the
    ''' header first and the lines second, because they are renamed HDR and LINE by position; fewer
    ''' than two result sets makes the renaming throw.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasFacturasByCodigoConsolidado(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim CON As New SqlConnection
        Dim CMD As New SqlCommand
        Dim CMD1 As New SqlCommand
        Dim DA As New SqlDataAdapter
        Dim DS As New DataSet

        CON.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        CMD.Connection = CON
        CMD.CommandText = "sp_NORVALOR_FACTURA_SelectRowConsolidado"
        CMD.CommandType = CommandType.StoredProcedure

        CMD.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        CMD.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        CMD.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        DA.SelectCommand = CMD
        DA.Fill(DS)

        ' Callers that read Tables("HDR") and Tables("LINE") rely on these names rather than on
        ' position.
        DS.Tables(0).TableName = "HDR"
        DS.Tables(1).TableName = "LINE"

        CMD.Connection.Close()
        CMD.Connection.Dispose()

        Return DS
    End Function


    ''' <summary>
    ''' Takes the same keys and names the same two tables as GetTablasFacturasByCodigoConsolidado,
    ''' but calls a different procedure, so its columns can differ for the same invoice.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasFacturasByCodigoConsolidadoProfit2K8(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim CON As New SqlConnection
        Dim CMD As New SqlCommand
        Dim CMD1 As New SqlCommand
        Dim DA As New SqlDataAdapter
        Dim DS As New DataSet

        CON.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        CMD.Connection = CON
        CMD.CommandText = "sp_NORVALOR_FACTURA_SelectRowConsolidadoProfit2K8"
        CMD.CommandType = CommandType.StoredProcedure

        CMD.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        CMD.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        CMD.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        DA.SelectCommand = CMD
        DA.Fill(DS)

        DS.Tables(0).TableName = "HDR"
        DS.Tables(1).TableName = "LINE"

        CMD.Connection.Close()
        CMD.Connection.Dispose()

        Return DS
    End Function

    ''' <summary>
    ''' Returns True only when the existence procedure's first result set has at least one row for
    ''' the invoice, box, opening and branch. A procedure that returns no result set, or no rows,
    ''' gives False. Unlike the fetch methods, this check also filters by IDSucursal.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
    Public Function GetFacturaExisteConsolidado(ByVal Factura As String, ByVal Caja As String, ByVal CodApertura As String, ByVal Sucursal As String) As Boolean

        Dim CON As New SqlConnection
        Dim CMD As New SqlCommand
        Dim DA As New SqlDataAdapter
        Dim DS As New DataSet

        CON.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        CMD.Connection = CON
        CMD.CommandText = "sp_NORVALOR_FACTURAHDR_Existe_Consolidado"
        CMD.CommandType = CommandType.StoredProcedure
        CMD.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = Factura
        CMD.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        CMD.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        CMD.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = Sucursal

        DA.SelectCommand = CMD
        DA.Fill(DS)

        CMD.Connection.Close()
        CMD.Connection.Dispose()

        ' An empty DataSet has no tables at all, which is why the table count is checked before
        ' Tables(0) is touched.
        If DS.Tables.Count > 0 Then
            If DS.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Marks one invoice as sent, keyed by number, box and opening, and returns the same three
    ''' kinds of text result as the other update methods.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de envio al consolidado")> _
    Public Function UpdateFacturaEnviadoASAPConsolidado(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim Conn As New SqlConnection
        Dim Comm As New SqlCommand
        Try

            'Cadena de Conexion
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comm.Connection = Conn

            ' Nombre del Procedimiento Almacenado
            Comm.CommandText = "NORVALOR_UpdateFacturaEnviadoASAPConsolidado"
            Comm.CommandType = CommandType.StoredProcedure

            ' Parametros
            Comm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            Comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            Comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            Comm.Connection.Open()
            Dim i As Integer = Comm.ExecuteNonQuery()

            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try

    End Function

#End Region

End Class
