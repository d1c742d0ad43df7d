Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports System.Math
Imports System.Data.OleDb
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Drawing.Imaging

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Saves the image into an in-memory stream in the requested format and returns those bytes as
    ''' Base64 text. The encoder for that format decides the bytes, so one image gives different
    ''' strings for different formats. Every started group of three bytes becomes four characters,
    ''' so a 10-byte encoding yields 16 characters.
    ''' </summary>
    Friend Function ImageToBase64(image As Image,
      format As System.Drawing.Imaging.ImageFormat) As String

        ' The Using block disposes the stream even when Save throws, and the Return inside it
        ' still disposes the stream before control leaves. The caller keeps ownership of the
        ' image, which this method never disposes.
        Using ms As New MemoryStream()
            ' Convierte el objeto Image a Base64. 
            ' Un Bitmap de GDI+ puede guardarse en diferentes formatos.
            image.Save(ms, format)

            ' Conviertalo en un Array de bytes
            Dim imageBytes As Byte() = ms.ToArray()

            ' Convierta el Array de bytes a Base64
            Dim base64String As String = Convert.ToBase64String(imageBytes)
            Return base64String


        End Using
    End Function

    ''' <summary>
    ''' Passes the object type, the transaction type, the key column count and the tab-delimited key
    ''' names and values unchanged to the stored procedure. It reports the outcome as text:
    ''' SUCCESSFULL when at least one row was affected, UNSUCCESSFULL otherwise, and "ERROR: " plus
    ''' the message on any exception.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function InsertOrUpdateTransaccionPOS(ByVal object_type As String, transaction_type As String,
                                    ByVal num_of_cols_in_key As Integer, list_of_key_cols_tab_del As String,
                                    ByVal list_of_cols_val_tab_del As String) As String
        Dim Conn As New SqlConnection
        Dim comando As New SqlCommand

        Try
            ' Each call builds its own connection from NORVALOR_BACKOFICE_ConnectionString, so no
            ' connection object is shared between requests.
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comando.Connection = Conn

            comando.CommandType = CommandType.StoredProcedure
            comando.CommandText = "SBO_SP_PostTransactionKLKPOS"
            ' The parameters are typed NVarChar without a size, so ADO.NET infers the length from
            ' each value. The tab-delimited lists reach the procedure as single strings and are
            ' not split here.
            comando.Parameters.Add("@object_type", SqlDbType.NVarChar).Value = object_type
            comando.Parameters.Add("@transaction_type", SqlDbType.NVarChar).Value = transaction_type
            comando.Parameters.Add("@num_of_cols_in_key", SqlDbType.Int).Value = num_of_cols_in_key
            comando.Parameters.Add("@list_of_key_cols_tab_del", SqlDbType.NVarChar).Value = list_of_key_cols_tab_del
            comando.Parameters.Add("@list_of_cols_val_tab_del", SqlDbType.NVarChar).Value = list_of_cols_val_tab_del
            comando.Connection.Open()
            ' ExecuteNonQuery returns the number of rows the procedure's statements affected, or
            ' -1 when the procedure suppresses row counts. A procedure running with NOCOUNT on is
            ' therefore reported as UNSUCCESSFULL even when it did its work.
            If comando.ExecuteNonQuery > 0 Then
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' On failure only the connection is disposed. The error text goes back as the return
            ' value rather than as a SOAP error, so callers must inspect the string prefix to tell
            ' failure from success.
            Conn.Dispose()
            Return String.Format("ERROR: {0}", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless stored procedure and returns CodigoSucursal from the first row of the
    ''' first result set. A missing result set or an empty one gives an empty string. Any exception
    ''' gives the literal ERROR, including a failed connection, a missing column, or a null
    ''' CodigoSucursal that cannot convert to String.
    ''' </summary>
    <WebMethod(Description:="Obtiene el Codigo de la sucursal donde se encuentra actualmente")>
    Public Function GetCodSucursalEmpresa() As String
        Dim Conn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet

        Try
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comando.Connection = Conn

            ' The connection is opened before Fill, so Fill leaves it open, and the explicit Close
            ' below is what releases it.
            comando.Connection.Open()
            comando.CommandType = CommandType.StoredProcedure
            comando.CommandText = "NORVALOR_EMPRESA_GetCodSucursal"
            adap.SelectCommand = comando
            adap.Fill(ds)

            comando.Connection.Close()
            comando.Connection.Dispose()

            ' Both guards are needed. A procedure that returns no result set leaves Tables empty,
            ' and one that returns an empty set leaves Rows empty. Either case yields an empty
            ' string instead of an index exception.
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return ds.Tables(0).Rows(0).Item("CodigoSucursal")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Conn.Dispose()
            Return "ERROR"
        End Try
    End Function

    ''' <summary>
    ''' Returns, as a DataSet the SOAP layer serializes whole, the rows the stored procedure selects
    ''' for the given branch. There is no Catch, so a database error reaches the caller as a SOAP
    ''' error once the Finally block has closed the connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap de la tabla de usuario NORVALOR_ARTICULOS")>
    Public Function GetArticulosIntegradorKLKPOS(ByVal Sucursal As String) As DataSet
        Dim Conn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adaptador As New SqlDataAdapter
        Dim dataset As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comando.Connection = Conn

        Try
            comando.Connection.Open()
            comando.CommandText = "NORVALOR_@NORVALOR_ARTICULOS_SelectAll_PorEnviarSucursal"
            comando.CommandType = CommandType.StoredProcedure
            comando.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
            adaptador.SelectCommand = comando
            adaptador.Fill(dataset)
        Finally
            ' This Finally also runs when Open itself failed. Closing a connection that never
            ' opened does nothing, so the caller sees the original exception.
            comando.Connection.Close()
            comando.Connection.Dispose()
        End Try

        Return dataset

    End Function


    ''' <summary>
    ''' Runs the update procedure for one article code and one branch. It returns SUCCESSFULL when
    ''' at least one row changed and UNSUCCESSFULL when none did, for example for an unknown code.
    ''' Errors are not caught, so they reach the caller as a SOAP error.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")>
    Public Function ActualizaEstatusArticulosIntegradorKLKPOS(ByVal Articulo As String, ByVal Sucursal As String) As String
        Dim Conn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adaptador As New SqlDataAdapter
        Dim dataset As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comando.Connection = Conn

        comando.CommandText = "NORVALOR_@NORVALOR_ARTICULOS_UpdateEnviadoSucursal"
        comando.CommandType = CommandType.StoredProcedure
        comando.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        comando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Articulo
        ' Open runs before the Try, so a failed connection attempt propagates without reaching the
        ' Finally block. Once the connection is open, every path through the Try disposes it.
        comando.Connection.Open()

        Try
            If comando.ExecuteNonQuery > 0 Then
                comando.Parameters.Clear()
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                comando.Parameters.Clear()
                comando.Connection.Close()
                comando.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Finally
            comando.Connection.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Returns the rows the stored procedure yields for one article code. Any exception is
    ''' swallowed and yields Nothing instead of a DataSet, so callers must test for Nothing before
    ''' reading Tables.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos de sap filtrados por sucursal")>
    Public Function GetArticulosPPALSucursalIntegrador(ByVal CodArticulo As String) As DataSet
        Dim Conn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adap As New SqlDataAdapter
        Dim ds As New DataSet

        Try
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comando.Connection = Conn

            comando.Connection.Open()
            comando.CommandType = CommandType.StoredProcedure
            comando.CommandText = "NORVALOR_ARTICULOS_GetArticulosSucursalIntegradorKLKPOS"
            comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            adap.SelectCommand = comando
            ' Fill leaves the already open connection open. The Close and Dispose that follow run
            ' only on success, while the Catch disposes the connection on failure.
            adap.Fill(ds)
            comando.Connection.Close()
            comando.Connection.Dispose()
            Return ds
        Catch ex As Exception
            Conn.Dispose()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Upserts a batch of article rows for the POS. It reads the pricing settings, picks a default
    ''' warehouse, then calls the insert-or-update procedure once per row of Datos' first table over
    ''' one open connection. A failed row is recorded and the loop goes on, so the result is
    ''' SUCCESSFULL or one line per failed row. An error outside the loop returns its description.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los articulos de SAP B1 con el POS")>
    Public Function SincronizarArticulosPPALIntegrador(ByVal Datos As DataSet) As String
        Try
            Dim almacenes, CodListaPrecio As String
            Dim Errores As String = ""
            Dim TasaDolar As Decimal
            Dim PuertoLibreImpuesto As Boolean
            PuertoLibreImpuesto = False

            ' The parametrization is fetched three times, once per value, and each read takes the
            ' first row of the first table. If that table is empty, Rows(0) throws and the outer
            ' Catch returns the error text before any article is written.
            CodListaPrecio = Me.GetParametrizacionSelectAll.Tables(0).Rows(0).Item("CodListaPrecio")
            ' TasaDolar multiplies every row's Precio further down. When PuertoLibreImpuesto is
            ' True, every article is sent as tax exempt whatever its own Impuesto says.
            TasaDolar = Me.GetParametrizacionSelectAll.Tables(0).Rows(0).Item("TasaDolar")
            PuertoLibreImpuesto = Me.GetParametrizacionSelectAll.Tables(0).Rows(0).Item("PuertoLibreImpuesto")


            Dim Conn As New SqlConnection
            Dim Comando As New SqlCommand
            Dim adap As New SqlDataAdapter
            Dim ds As New DataSet

            Dim ds2 As New DataSet

            Dim adaptador2 As New SqlDataAdapter

            Dim Conn2 As New SqlConnection
            Dim comando2 As New SqlCommand

            Conn2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comando2.Connection = Conn2

            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = Conn2

            comando2.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
            comando2.CommandType = CommandType.StoredProcedure
            adaptador2.SelectCommand = comando2
            ' Fill finds comando2's connection closed, so it opens it for the warehouse query and
            ' closes it again. That is why the connection must be opened explicitly further down
            ' before the per-row executions.
            adaptador2.Fill(ds)

            almacenes = ""
            ' Builds a quoted, comma-separated list of every configured warehouse code. For codes
            ' A and B the loop yields 'A','B', and the trim below turns that into ('A','B').
            For indice As Decimal = 0 To ds.Tables(0).Rows.Count - 1

                almacenes += "'" & ds.Tables(0).Rows(indice).Item("CodigoAlmacen") & "',"
            Next

            If almacenes.Length > 0 Then
                almacenes = "(" & Mid(almacenes, 1, almacenes.Length - 1) & ")"
            End If
            ' The first configured warehouse becomes the default warehouse of every article. With
            ' no configured warehouse, Rows(0) throws and the whole call returns the error
            ' description without touching any article.
            Dim CodAlm As String = ds.Tables(0).Rows(0).Item("CodigoAlmacen")


            If almacenes.Length >= 0 Then
                ' Only the first table of Datos is read. An empty DataSet or an empty table skips
                ' all work and still returns SUCCESSFULL.
                If Datos.Tables.Count > 0 Then
                    If Datos.Tables(0).Rows.Count > 0 Then
                        ' One connection stays open for the whole batch, across failing rows too,
                        ' because each row's exception is caught inside the loop.
                        comando2.Connection.Open()
                        For I As Integer = 0 To Datos.Tables(0).Rows.Count - 1
                            Try
                                ' Add appends parameters, so they must be cleared at the start of
                                ' every row. Without this, the second row would carry each name
                                ' twice and every execution after the first would fail.
                                comando2.Parameters.Clear()
                                comando2.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("CodArticulo")
                                comando2.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomArticulo")
                                comando2.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("GrpArticulo")
                                comando2.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("ListaPrecio")

                                ' A CodBarra of "0" is replaced by the article code and sets
                                ' Existencia to 1. Any other barcode is sent as given, with
                                ' Existencia 0. For example, CodArticulo X1 with CodBarra 0 is
                                ' sent with barcode X1 and stock 1.
                                If Datos.Tables(0).Rows(I).Item("CodBarra") = "0" Then
                                    comando2.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("CodArticulo")
                                Else
                                    comando2.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("CodBarra")
                                End If

                                comando2.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = CodAlm
                                If Datos.Tables(0).Rows(I).Item("CodBarra") = "0" Then
                                    comando2.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 1
                                Else
                                    comando2.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                                End If

                                comando2.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False

                                ' With PuertoLibreImpuesto True, every article goes out as IVA_EXE
                                ' and exempt. Otherwise an empty Impuesto becomes IVA and not
                                ' exempt, IVA_EXE is exempt, and any other code passes through as
                                ' not exempt.
                                If PuertoLibreImpuesto = False Then
                                    If Datos.Tables(0).Rows(I).Item("Impuesto") = "" Then
                                        comando2.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                                        comando2.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                    Else
                                        comando2.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Impuesto")
                                        If Datos.Tables(0).Rows(I).Item("Impuesto") = "IVA_EXE" Then
                                            comando2.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                        Else
                                            comando2.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                        End If

                                    End If

                                Else
                                    comando2.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                                    comando2.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                End If

                                comando2.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("UMVenta")
                                comando2.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("FactorUM")


                                comando2.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Pesable")
                                comando2.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                                ' ArtInv drives two parameters. CANTVENT_AUT is 0 for an ArtInv
                                ' article and 1 otherwise, and further down ArtInv itself is sent
                                ' as a bit.
                                If Datos.Tables(0).Rows(I).Item("ArtInv") Then
                                    comando2.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                                Else
                                    comando2.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 1
                                End If

                                ' Precio is treated as text with a dot decimal. Swapping the dot
                                ' for a comma before CDbl relies on the current culture using the
                                ' comma as its decimal separator. For Precio 12.50 and TasaDolar
                                ' 36, the parameter is 12.5 × 36 = 450.
                                comando2.Parameters.Add("@Precio", SqlDbType.Decimal).Value = CDbl(Replace(Datos.Tables(0).Rows(I).Item("Precio"), ".", ",")) * TasaDolar

                                ' PrecioUSD gets the same dot-to-comma replacement, but it is
                                ' neither converted with CDbl nor multiplied by TasaDolar. The
                                ' resulting text is handed to a Decimal parameter as it is.
                                comando2.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(I).Item("PrecioUSD"), ".", ",")

                                ' Both dates are set to the server's current date on every run,
                                ' for new and existing articles alike.
                                comando2.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                                comando2.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today

                                comando2.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = "SA"

                                comando2.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomGrpArticulo")

                                comando2.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("PorcDescAuto")

                                If Datos.Tables(0).Rows(I).Item("ArtInv") Then
                                    comando2.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = True
                                Else
                                    comando2.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = False
                                End If

                                If Datos.Tables(0).Rows(I).Item("ArtVent") Then
                                    comando2.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = True
                                Else
                                    comando2.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = False
                                End If

                                If Datos.Tables(0).Rows(I).Item("ArtCompra") Then
                                    comando2.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = True
                                Else
                                    comando2.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = False
                                End If


                                ' A non-sellable article is always sent as blocked, while a
                                ' sellable one takes its own Bloqueado flag. For example, ArtVent
                                ' False with Bloqueado False is still sent as Bloqueado True.
                                If Datos.Tables(0).Rows(I).Item("ArtVent") Then
                                    If Datos.Tables(0).Rows(I).Item("Bloqueado") Then
                                        comando2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                                    Else
                                        comando2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = False
                                    End If
                                Else
                                    comando2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = True
                                End If

                                ' Several fields below are fixed for every article regardless of
                                ' the row: empty category and class codes, N/A subgroup and
                                ' department, no IMEI, not perishable, empty lot, today's expiry
                                ' date, zero costs and aliquots, currency USD, and a non-fixed
                                ' price.
                                comando2.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = ""
                                comando2.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = ""

                                comando2.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Categoria")
                                comando2.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Tipo")
                                comando2.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Composicion")
                                comando2.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("FormGeom")
                                comando2.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Textura")
                                comando2.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("DescAdicional")
                                comando2.Parameters.Add("@Color", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Color")
                                comando2.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Medida")
                                comando2.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("UndMedida")
                                comando2.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("CBM")
                                comando2.Parameters.Add("@NomCategoria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomCategoria")
                                comando2.Parameters.Add("@NomTipo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomTipo")
                                comando2.Parameters.Add("@NomComposicion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomComposicion")
                                comando2.Parameters.Add("@NomFormGeom", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomFormGeom")
                                comando2.Parameters.Add("@NomTextura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomTextura")
                                comando2.Parameters.Add("@NomColor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomColor")
                                comando2.Parameters.Add("@NomMarca", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("NomMarca")
                                comando2.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True

                                ' UCase makes the test case-insensitive, so si or Si both give SI.
                                ' Any other value, including an empty string, gives NO.
                                If UCase(Datos.Tables(0).Rows(I).Item("Serial")) = "SI" Then
                                    comando2.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "SI"
                                Else
                                    comando2.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = "NO"
                                End If

                                comando2.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = False
                                comando2.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = "N/A"
                                comando2.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = "N/A"
                                comando2.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = "N/A"
                                comando2.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("Marca")

                                comando2.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = False
                                comando2.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = ""
                                comando2.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = Date.Today
                                comando2.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = 0
                                comando2.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = 0
                                comando2.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = 0
                                comando2.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = 0
                                comando2.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = 0
                                comando2.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = 0
                                comando2.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = 0

                                comando2.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("IDGrpUndMedida")

                                comando2.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(I).Item("UMCompra")

                                comando2.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(I).Item("FactorUMCompra")

                                comando2.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = "USD"
                                comando2.Parameters.Add("@PrecioFijo", SqlDbType.Bit).Value = False

                                ' Setting the command text after the parameters is fine, because
                                ' parameters are bound only at execution. The row count from
                                ' ExecuteNonQuery is ignored, so only an exception marks a row as
                                ' failed.
                                comando2.CommandText = "NORVALOR_POS_InsertOrUpdateArticulos"
                                comando2.CommandType = CommandType.StoredProcedure
                                comando2.ExecuteNonQuery()

                            Catch ex As Exception
                                ' Row indexes are zero-based positions in Datos, so the first row
                                ' reports as fila 0. Each message ends with CRLF, giving one line
                                ' per failed row.
                                Errores &= String.Format("ERROR fila {0}: {1}" & vbCrLf, I, ex.Message)
                            End Try
                        Next

                        ' Close is reached only after the loop. An exception outside the per-row
                        ' Try skips it and lands in the outer Catch.
                        comando2.Connection.Close()
                        comando2.Connection.Dispose()
                    End If
                End If
            End If

            If Errores.Length > 0 Then Return Errores
            Return "SUCCESSFULL"
        Catch
            ' Err.Description holds the message of the exception caught here, so parametrization
            ' and warehouse lookup failures come back as plain text rather than as a SOAP error.
            Return Err.Description
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the procedure yields at least one row for the article and destination
    ''' warehouse, and False for an empty result. Errors are not caught, so a failed query reaches
    ''' the caller as a SOAP error.
    ''' </summary>
    <WebMethod(Description:="Verifica la existencia del articulo en el almacen de destino especifico")>
    Public Function ExisteArticuloDestino(ByVal CodArticulo As String, ByVal CodAlmDestino As String) As Boolean
        Dim Conn As New SqlConnection
        Dim comando As New SqlCommand
        Dim adaptador As New SqlDataAdapter
        Dim dataset As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comando.Connection = Conn

        Try
            comando.Connection.Open()
            comando.CommandText = "NORVALOR_SAP_ARTICULO_ExisteArticulo"
            comando.CommandType = CommandType.StoredProcedure
            comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            comando.Parameters.Add("@CodAlmDestino", SqlDbType.NVarChar).Value = CodAlmDestino
            adaptador.SelectCommand = comando
            adaptador.Fill(dataset)
        Finally
            comando.Connection.Close()
            comando.Connection.Dispose()
        End Try

        ' The DataSet is disconnected, so it is read here after the Finally has closed the
        ' connection. A procedure that returns no result set makes Tables(0) throw at this point.
        If dataset.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function


End Class
