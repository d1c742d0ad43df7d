Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Convert
Imports System.Web.Script.Serialization
Imports System.Web.HttpServerUtility

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Articulos"
    '***********************ARTICULO******************************
    <WebMethod(Description:="Crea o actualiza un articulo en la maestra de articulos")> _
    Public Function CreateUpdateArticulosKLKPOS(DatosArticulo As DataSet) As String
        ' Holds the reply: "1" after every row is written, or an error message from the failing
        ' row or from the outer Catch.
        Dim resultado As String
        Try

            Dim PuertoLibreImpuesto As Boolean = False

            ' Only the first row of the first parametrization table is read. If that table is
            ' empty, the exception goes to the outer Catch and the method returns its description
            ' instead of "1".
            PuertoLibreImpuesto = GetParametrizacionSelectAll.Tables(0).Rows(0).Item("PuertoLibreImpuesto")

            'Abro la conexión con sql
            Dim conn As New SqlConnection
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet
            Dim dsAlmacenDefault As New DataSet
            Dim CodAlmacenes As String

            Dim conndel As New SqlConnection
            Dim cmddel As New SqlCommand
            Dim dadel As New SqlDataAdapter

            conndel.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmddel.Connection = conndel

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conndel

            ' The warehouse parametrization is read through cmddel before the connection is
            ' opened. Fill opens a closed connection and closes it again, so the Open further down
            ' still finds it closed.
            cmddel.CommandText = "NORVALOR_POS_GetAlmacenParametrizacionAll"
            cmddel.CommandType = CommandType.StoredProcedure
            dadel.SelectCommand = cmddel
            dadel.Fill(ds)

            CodAlmacenes = ""

            ' Builds a quoted, comma-separated list of warehouse codes. For example, rows 01 and
            ' 02 give "'01','02',", and the next step drops the last comma and wraps it as
            ' "('01','02')". With no rows the string stays empty.
            For i As Decimal = 0 To ds.Tables(0).Rows.Count - 1
                CodAlmacenes = CodAlmacenes & "'" & ds.Tables(0).Rows(CInt(i)).Item("CodigoAlmacen") & "',"
            Next
            If CodAlmacenes.Length > 0 Then
                CodAlmacenes = "(" & Mid(CodAlmacenes, 1, CodAlmacenes.Length - 1) & ")"
            End If


            If CodAlmacenes.Length >= 0 Then
                ' A dataset with no tables, or a first table with no rows, writes nothing and
                ' still falls through to the "1" reply.
                If DatosArticulo.Tables.Count > 0 Then
                    If DatosArticulo.Tables(0).Rows.Count > 0 Then

                        ' One connection stays open for every row, and the same command object is
                        ' reused, so its parameter list must be rebuilt on each pass.
                        cmddel.Connection.Open()
                        'Recorro el dataset para cargar los datos del encabezado
                        For i As Integer = 0 To DatosArticulo.Tables(0).Rows.Count - 1
                            Try
                                ' Each pass Adds the full parameter set again. Without this Clear,
                                ' the second row would carry duplicate parameter names and the
                                ' call would fail.
                                cmddel.Parameters.Clear()
                                cmddel.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("CodArticulo")
                                cmddel.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("NomArticulo")
                                cmddel.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("GrpArticulo")
                                cmddel.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("ListaPrecio")
                                cmddel.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("CodBarra")
                                cmddel.Parameters.Add("@CodigoAlmacenDefault", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("CodigoAlmacenDefault")
                                ' Rows sent through this method always start with stock 0 and
                                ' Estatus False. Stock is written separately by
                                ' NORVALOR_POS_InsertOrUpdateExistencia.
                                cmddel.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = 0
                                cmddel.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
                                ' Tax rule. When PuertoLibreImpuesto is False, an empty Impuesto
                                ' becomes "IVA" and not exempt, "IVA_EXE" is kept and marked
                                ' exempt, and any other code is passed through as not exempt. When
                                ' it is True, every row is forced to "IVA_EXE" and exempt,
                                ' whatever the input says.
                                If PuertoLibreImpuesto = False Then
                                    If DatosArticulo.Tables(0).Rows(i).Item("Impuesto") = "" Then
                                        cmddel.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA"
                                        cmddel.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                    Else
                                        cmddel.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Impuesto")
                                        If DatosArticulo.Tables(0).Rows(i).Item("Impuesto") = "IVA_EXE" Then
                                            cmddel.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                        Else
                                            cmddel.Parameters.Add("@Exento", SqlDbType.Bit).Value = False
                                        End If
                                    End If
                                Else
                                    cmddel.Parameters.Add("@Impuesto", SqlDbType.NVarChar).Value = "IVA_EXE"
                                    cmddel.Parameters.Add("@Exento", SqlDbType.Bit).Value = True
                                End If
                                cmddel.Parameters.Add("@UMVenta", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("UMVenta")
                                cmddel.Parameters.Add("@FactorUM", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("FactorUM")
                                cmddel.Parameters.Add("@Pesable", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Pesable")
                                ' TIPO_DIST is always sent as 1.
                                cmddel.Parameters.Add("@TIPO_DIST", SqlDbType.Int).Value = 1
                                ' CANTVENT_AUT is the inverse of ArtInv: an inventory article gets
                                ' 0 and a non-inventory article gets 1.
                                If DatosArticulo.Tables(0).Rows(i).Item("ArtInv") = True Then
                                    cmddel.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 0
                                Else
                                    cmddel.Parameters.Add("@CANTVENT_AUT", SqlDbType.Int).Value = 1
                                End If
                                cmddel.Parameters.Add("@Precio", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("Precio")
                                cmddel.Parameters.Add("@PrecioUsd", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("PrecioUsd")
                                ' Both dates carry today's date only, since SqlDbType.Date has no
                                ' time part. Whether creation or modification applies is left to
                                ' the stored procedure.
                                cmddel.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                                cmddel.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                                cmddel.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Usuario")
                                cmddel.Parameters.Add("@Disponible", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("Disponible")
                                cmddel.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Serial")
                                cmddel.Parameters.Add("@HasIMEI", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("HasImei")
                                cmddel.Parameters.Add("@NomGrpArticulo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("NomGrpArticulo")
                                cmddel.Parameters.Add("@PorcDescAuto", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("PorcDescAuto")
                                cmddel.Parameters.Add("@ArtInv", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("ArtInv")
                                cmddel.Parameters.Add("@ArtVent", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("ArtVent")
                                cmddel.Parameters.Add("@ArtCompra", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("ArtCompra")
                                cmddel.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("Bloqueado")
                                ' The category and class codes go out empty, while the Categoria
                                ' text itself comes from the row.
                                cmddel.Parameters.Add("@Cod_Categoria", SqlDbType.NVarChar).Value = ""
                                cmddel.Parameters.Add("@Cod_Clase", SqlDbType.NVarChar).Value = ""
                                cmddel.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Categoria")
                                cmddel.Parameters.Add("@Tipo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Tipo")
                                cmddel.Parameters.Add("@Composicion", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Composicion")
                                cmddel.Parameters.Add("@FormGeom", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("FormGeom")
                                cmddel.Parameters.Add("@Textura", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Textura")
                                cmddel.Parameters.Add("@DescAdicional", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("DescAdicional")
                                cmddel.Parameters.Add("@Color", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Color")
                                cmddel.Parameters.Add("@Medida", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Medida")
                                cmddel.Parameters.Add("@UndMedida", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("UndMedida")
                                cmddel.Parameters.Add("@CBM", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("CBM")
                                cmddel.Parameters.Add("@IdSubgrupo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("IdSubgrupo")
                                cmddel.Parameters.Add("@Subgrupo", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Subgrupo")
                                cmddel.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Departamento")
                                cmddel.Parameters.Add("@Marca", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Marca")
                                cmddel.Parameters.Add("@Perecedero", SqlDbType.Bit).Value = DatosArticulo.Tables(0).Rows(i).Item("Perecedero")
                                cmddel.Parameters.Add("@Lote", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("Lote")
                                cmddel.Parameters.Add("@FechaExpiracion", SqlDbType.Date).Value = DatosArticulo.Tables(0).Rows(i).Item("FechaExpiracion")
                                cmddel.Parameters.Add("@CostoUSD", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("CostoUSD")
                                cmddel.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("CostoBs")
                                cmddel.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("AlicuotaTransporte")
                                cmddel.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("AlicuotaImpuesto")
                                cmddel.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("AlicuotaOtros")
                                cmddel.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("CostoUnitarioTotalBs")
                                cmddel.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("CostoUnitarioTotalOM")
                                cmddel.Parameters.Add("@IDGrpUndMedida", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("IDGrpUndMedida")
                                cmddel.Parameters.Add("@UMCompra", SqlDbType.NVarChar).Value = DatosArticulo.Tables(0).Rows(i).Item("UMCompra")
                                cmddel.Parameters.Add("@FactorUMCompra", SqlDbType.Decimal).Value = DatosArticulo.Tables(0).Rows(i).Item("FactorUMCompra")
                                cmddel.CommandText = "NORVALOR_POS_InsertOrUpdateArticulosKLKPOS"
                                cmddel.CommandType = CommandType.StoredProcedure
                                ' Each row is written on its own, with no transaction, so rows
                                ' already written stay in place if a later row fails.
                                cmddel.ExecuteNonQuery()

                            Catch ex As Exception

                                ' The first failing row ends the whole call. Its message is
                                ' returned, the connection is disposed, and the remaining rows are
                                ' never sent.
                                resultado = ex.Message
                                cmddel.Connection.Dispose()
                                Return resultado

                            End Try
                        Next

                        ' Reached only when every row succeeded, because a failure returns from
                        ' inside the loop.
                        cmddel.Connection.Close()
                        cmddel.Connection.Dispose()

                    End If
                End If
            End If
            ' "1" means success, and is also returned when the input held no rows.
            resultado = "1"

        Catch ex As Exception
            ' Err.Description is the message of the exception just caught, as VB sets the Err
            ' object on entry to a Catch block.
            resultado = Err.Description

        End Try

        Return resultado

    End Function


    ''' <summary>
    ''' Runs the same stored procedure as GetArticulosSapSelectAll, so both web methods return the
    ''' same data. Fill opens and closes the connection on its own.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")> _
       Public Function GetArticuloAllBusqueda() As DataSet

        'Abro la conexión con sql
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)


        ' Fill has already closed the connection it opened itself, so Close does nothing here and
        ' Dispose only releases the object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        'Me retorna el DataSet con los datos encontrados o el DataSet Vacio
        Return ds
    End Function

    ''' <summary>
    ''' Returns the same result as GetArticuloAllBusqueda under a second web method name.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos de la Tabla Maestra articulo")> _
    Public Function GetArticulosSapSelectAll() As DataSet

        'Abro la conexión con sql
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        'Me retorna el DataSet con los datos encontrados o el DataSet Vacio
        Return ds
    End Function

    '***********************CODIGO DE BARRAS*****************************************
    <WebMethod(Description:="devuelve el dataset con filtro de almacenes para frm_buscar de trasladoHDR")> _
Public Function GetCodBarrasByCodArticulo(ByVal CodArticulo As String) As DataSet

        'Abro la conexión con sql
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_SAP_BARRAS_ByCodArticulo"
        cmd.CommandType = CommandType.StoredProcedure
        ' Filters by article code. An article with no barcodes gives a table with no rows rather
        ' than an error.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        'Me retorna el DataSet con los datos encontrados o el DataSet Vacio
        Return ds
    End Function

    ''' <summary>
    ''' Deletes every barcode of one article. "SUCCESSFULL" is returned even when nothing matched,
    ''' and an exception's message is returned when the delete fails.
    ''' </summary>
    <WebMethod(Description:="Elimina Los Codigos de barras de un articulo")> _
       Public Function DeleteBarrasByCodArticulo(ByVal CodArticulo As String) As String
        Try
            Dim conn As New SqlConnection
            Dim cmd As New SqlCommand

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_SAP_BARRAS_Eliminar_ByCodArticulo"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            ' The connection is opened here explicitly because, unlike Fill, ExecuteNonQuery
            ' requires an already open connection.
            cmd.Connection.Open()
            Try
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Finally
                ' The Finally closes the connection even when the delete throws. The exception
                ' then reaches the outer Catch and comes back as text.
                cmd.Connection.Close()
                cmd.Connection.Dispose()
            End Try

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Inserts the barcodes of the dataset's first table inside one transaction, so either all rows
    ''' are stored or none are.
    ''' </summary>
    <WebMethod(Description:="Crea los codigos de barra de un articulo en la tabla de barras")> _
   Public Function CreateUpdateBarras(Datos As DataSet) As String
        Try

            Dim conndel As New SqlConnection
            Dim cmddel As New SqlCommand

            conndel.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmddel.Connection = conndel
            cmddel.Connection.Open()
            ' The transaction must be set on the command. SqlClient refuses to run a command on a
            ' connection with a pending local transaction unless the command is enlisted in it.
            cmddel.Transaction = conndel.BeginTransaction()
            Try

            ' The two parameters are created once, and only their values change per row, so no
            ' Clear is needed in this loop.
            cmddel.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cmddel.Parameters.Add("@CodBarra", SqlDbType.NVarChar)

            If Datos.Tables.Count > 0 Then
                If Datos.Tables(0).Rows.Count > 0 Then
                    For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1
                        ' Rows marked Deleted are skipped, since reading Item on a deleted DataRow
                        ' throws.
                        If Datos.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then
                            cmddel.Parameters("@CodArticulo").Value = Datos.Tables(0).Rows(i).Item("CodArticulo")
                            cmddel.Parameters("@CodBarra").Value = Datos.Tables(0).Rows(i).Item("CodBarra")

                            cmddel.CommandType = CommandType.StoredProcedure
                            cmddel.CommandText = "NORVALOR_SAP_BARRAS_Insertar"
                            cmddel.ExecuteNonQuery()
                        End If

                    Next

                End If
            End If

            ' Commit runs only after every insert succeeds. If any insert throws, Commit is
            ' skipped, and closing the connection in the Finally rolls back the pending
            ' transaction.
            cmddel.Transaction.Commit()
            Finally
                cmddel.Connection.Close()
                cmddel.Connection.Dispose()
            End Try

            ' An input with no tables or no rows commits an empty transaction and still reports
            ' "SUCCESSFULL".
            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Every failure, including a rolled-back insert, gives the fixed text "UNSUCCESSFULL"
            ' without the exception's message.
            Return "UNSUCCESSFULL"
        End Try

    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
    Public Function GetItemCodeByCodeBarPOS_SAP_Articulo(ByVal CodBarra As String) As DataSet

        'Abro la conexión con sql
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_SAP_ARTICULOS_ByCodBarra"
        cmd.CommandType = CommandType.StoredProcedure
        ' Looks up articles by one barcode value. An unknown code gives a table with no rows.
        cmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        'Me retorna el DataSet con los datos encontrados o el DataSet Vacio
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con la lista de todos los códigos de barras")> _
Public Function GetBarrasAll() As DataSet

        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        ' Returns every barcode row with no filter. As elsewhere, Fill opens and closes the
        ' connection itself.
        cmd.CommandText = "sp_NORVALOR_SAP_Barras_All"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        'Me retorna el DataSet con los datos encontrados o el DataSet Vacio
        Return ds
    End Function

#End Region

#Region "Etiquetas"
    ''' <summary>
    ''' Returns the ZPL label text stored for a code: the first column of the first row, or "" when
    ''' nothing matches. An exception's message is returned as the same String, so callers cannot
    ''' tell it from label content by type.
    ''' </summary>
    <WebMethod(Description:="Elimina Los Codigos de barras de un articulo")> _
    Public Function GetEtiquetaZPLByCodigo(ByVal Codigo As String) As String
        Try
            Dim conn As New SqlConnection
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet

            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_ETIQUETAS_GetContenidoFormatoZPL"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            ' The connection is opened before Fill, so Fill leaves it open, and the Finally is
            ' what closes it.
            cmd.Connection.Open()
            da.SelectCommand = cmd
            Try
                da.Fill(ds)
            Finally
                cmd.Connection.Close()
                cmd.Connection.Dispose()
            End Try

            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ' CStr of a DBNull value throws, so a stored NULL ends up in the Catch and
                    ' returns an exception message rather than "".
                    Return CStr(ds.Tables(0).Rows(0).Item(0))
                Else
                    Return ""
                End If
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Elimina Los Codigos de barras de un articulo")> _
    Public Function GetEtiquetasAll() As DataSet
        'Abro la conexión con sql
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_ETIQUETAS_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        ' Same pattern as the label lookup: an explicit Open with a Finally that closes, because
        ' Fill does not close a connection it did not open.
        cmd.Connection.Open()
        da.SelectCommand = cmd
        Try
            da.Fill(ds)
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try

        'Me retorna el DataSet con los datos encontrados o el DataSet Vacio
        Return ds
    End Function
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> _
Public Function GetArticuloConsultaEtiquetas(ByVal CodigoBarra As String, ByVal CodListaPrecio As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Comp As String
        Dim NewCodigoBarra As String

        ' Any non-empty string that GetBarrasPOS returns for the scanned code replaces it. An
        ' empty result keeps the code as received.
        Comp = GetBarrasPOS(CodigoBarra)

        If Comp <> "" Then
            NewCodigoBarra = Comp
            CodigoBarra = NewCodigoBarra
        End If

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectRowByListaPrecioEtiquetas"
        cmd.CommandType = CommandType.StoredProcedure
        ' Whichever value results, the original scan or its replacement, is passed as @CodArticulo
        ' together with the price list to filter the article row for the label.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodigoBarra
        cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        da.SelectCommand = cmd
        da.Fill(ds)


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        'Me retorna el DataSet Con los Datos
        Return ds
    End Function
#End Region

End Class
