Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Web.Script.Serialization
Imports System.Data.Common
Imports WSPOS.Chilkat
Imports System.Security.Cryptography
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Grupo Unidad Medida "
    ''' <summary>
    ''' Fill opens the closed connection itself, runs the procedure and closes the connection again.
    ''' The Close and Dispose calls after it only release the connection object. Every result set
    ''' the procedure returns becomes one table in the returned DataSet, with the default names and
    ''' no renaming.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los grupos de unidad de medida No bloqueados")>
    Public Function GetGruposUnidadesMedida() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDAHDR_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Same fill-and-return pattern as GetGruposUnidadesMedida, against the SelectRowAll procedure.
    ''' Judging by the web description, the difference is that this list also includes blocked
    ''' groups.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los grupos de unidad de medida")>
    Public Function GetGruposUnidadesMedidaAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_GRUPO_UNIDADMEDIDAHDR_SelectRowAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns the procedure's result sets unchanged. There is no filtering, sorting or table
    ''' renaming here; whatever the procedure selects is what the caller sees.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos las unidad de medida no bloqueadas")>
    Public Function GetUnidadesMedida() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_UNIDADMEDIDA_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Mirror of GetUnidadesMedida against the SelectRowAll procedure. Only the procedure name
    ''' differs; the connection handling and the returned shape are the same.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos las unidad de medida no bloqueadas")>
    Public Function GetUnidadesMedidaAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_UNIDADMEDIDA_SelectRowAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Only the first column of the first row of the first result set is read, and it is treated as
    ''' a count. A value of 3 gives True and a value of 0 gives False.
    ''' </summary>
    <WebMethod(Description:="Devuelve Booleano indicando si se encuentra la unidad de medida asignada a un articulo")>
    Public Function GetUndMedidaAsignado(ByVal CodUndMed As String) As Boolean
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_SAP_ARTICULO_Select_UnidadMedidaAsigned"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodUndMed", SqlDbType.NVarChar).Value = CodUndMed
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        ' An empty result, with either no table or no row, is reported as False, exactly like a
        ' zero count. Callers cannot tell "not assigned" apart from "nothing returned".
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' The cell is an Object, so the comparison with 0 is late-bound; a numeric cell
            ' compares directly by value.
            If ds.Tables(0).Rows(0).Item(0) > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every field goes to a single insert-or-update procedure, so the stored procedure decides
    ''' whether the code already exists. The method returns "1" on success and the error text on
    ''' failure, and it never throws to the caller.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una unidades de medida")>
    Public Function CreateUpdateUnidadMedida(ByVal Codigo As String, ByVal Descripcion As String, ByVal FactorUM As Decimal, ByVal Bloqueado As Boolean, ByVal IDUsuario As String) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim salida As String
        Dim logCadena As String = "CreateUpdateUnidadMedida"

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        Try
            ' The connection is opened explicitly because ExecuteNonQuery needs an open
            ' connection, while Fill in the read methods opens one itself.
            cmd.Connection.Open()
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@Id_UndMd", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreUndMedida", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FactorUndMd", SqlDbType.Decimal)
            cmd.Parameters.Add("@Bloquedo", SqlDbType.Bit)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            cmd.Parameters("@Id_UndMd").Value = Codigo
            cmd.Parameters("@NombreUndMedida").Value = Descripcion
            cmd.Parameters("@FactorUndMd").Value = FactorUM
            cmd.Parameters("@Bloquedo").Value = Bloqueado
            ' The creation date is today's date at midnight, while the modification stamp keeps
            ' the current time. Both values are sent on every call, whether the procedure ends up
            ' inserting or updating.
            cmd.Parameters("@FechaCreacion").Value = Today.Date
            cmd.Parameters("@FechaModificacion").Value = Now()
            cmd.Parameters("@Usuario").Value = IDUsuario

            cmd.CommandText = "NORVALOR_UNIDADMEDIDA_INSERTorUPDATE"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            ' "1" is returned whenever no exception occurred. The affected-row count from
            ' ExecuteNonQuery is not checked, so a call that changed zero rows also reports "1".
            salida = "1"
        Catch ex As Exception
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            ' Err.Description holds the message of the exception just caught, so the caller gets
            ' the database or connection error text as the result string.
            salida = Err.Description
        End Try
        Return salida
    End Function


    ''' <summary>
    ''' There are three possible results: "1" when at least one row was deleted, "0" when the code
    ''' matched nothing, and the exception message on any failure. Callers must handle all three
    ''' forms.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro de unidades de medida")>
    Public Function DeleteUndMedida(ByVal CodUndMed As String) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn

            cmd.CommandText = "NORVALOR_UNIDADMEDIDA_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodUndMed", SqlDbType.NVarChar).Value = CodUndMed
            cmd.Connection.Open()
            ' The affected-row count decides the result. For example, deleting a code that matches
            ' one row gives 1 and therefore "1"; a code that matches no row gives 0 and therefore
            ' "0".
            If cmd.ExecuteNonQuery > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "1"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "0"
            End If
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            Return ex.Message
        End Try
    End Function

#End Region

#Region "ListaPrecio"
    ''' <summary>
    ''' Returns the first cell of the procedure's first result set as a string. That string is the
    ''' next price-list code, as produced by the database, not computed here.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con todos los precios que maneja un articulo en especifico")>
    Public Function GetNextCodListaPrecio() As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_GetNextCodListaPrecio"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)


        Dim Cadena As String
        ' If there is no table or no row, Cadena is never assigned and the method returns Nothing.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' The cell is converted to String implicitly, so the procedure's column type
                ' decides how the code is formatted.
                Cadena = ds.Tables(0).Rows(0).Item(0)
            End If
        End If

        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return Cadena

    End Function
    ''' <summary>
    ''' Reads the default price list configuration through the same Fill pattern. The caller reads
    ''' whatever columns the procedure returns.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con todos los precios que maneja un articulo en especifico")>
    Public Function GetListaPrecioDefault() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_PARAMETRIZACION_GetListaPrecioDefault"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds

    End Function
    ''' <summary>
    ''' A single insert-or-update procedure covers both creating and editing a list. The result
    ''' codes are the reverse of CreateUpdateUnidadMedida: "0" when rows were affected, "1" when
    ''' none were, and "Error ..." text when an exception occurs.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")>
    Public Function CreateUpdate_ListaPrecio(ByVal CodigoListaPrecio As String, ByVal NombreListaPrecio As String, ByVal FechaCreacion As DateTime, ByVal FechaModificacion As DateTime, ByVal Usuario As String, ByVal CodListaBase As String, ByVal Factor As Decimal, ByVal CodMonedaPrimaria As String, ByVal Bloqueado As Boolean, ByVal PermiteVenta As Boolean) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim salida As String
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()

            cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = CodigoListaPrecio
            cmd.Parameters.Add("@NombreListaPrecio", SqlDbType.NVarChar).Value = NombreListaPrecio
            ' Both dates are sent as SqlDbType.Date, so any time part in the DateTime arguments is
            ' dropped before it reaches the database.
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = FechaModificacion
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            cmd.Parameters.Add("@CodListaBase", SqlDbType.NVarChar).Value = CodListaBase
            cmd.Parameters.Add("@Factor", SqlDbType.Decimal).Value = Factor
            cmd.Parameters.Add("@CodMonedaPrimaria", SqlDbType.NVarChar).Value = CodMonedaPrimaria
            cmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = Bloqueado
            cmd.Parameters.Add("@PermiteVenta", SqlDbType.Bit).Value = PermiteVenta

            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateListaPrecio"
            cmd.CommandType = CommandType.StoredProcedure

            ' ExecuteNonQuery counts the rows touched by the procedure's statements. A procedure
            ' running with SET NOCOUNT ON reports -1, which lands in the "1" branch.
            If cmd.ExecuteNonQuery > 0 Then
                salida = "0"
            Else
                salida = "1"
            End If

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return salida
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            ' The "Error " prefix lets callers tell an exception apart from the plain "0" and "1"
            ' codes.
            salida = String.Format("Error {0}", ex.Message)
        End Try
        Return salida
    End Function
    ''' <summary>
    ''' The list code is passed as the only parameter, and the procedure's result sets are returned
    ''' as they are.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con todos los precios que maneja un articulo en especifico")>
    Public Function GetListaPrecioById(ByVal CodigoListaPrecio As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = CodigoListaPrecio

        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_GetByID"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)


        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds

    End Function
    ''' <summary>
    ''' Same fill pattern with no parameters. The procedure alone decides which lists count as base
    ''' lists.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con todos los precios que maneja un articulo en especifico")>
    Public Function GetListaPrecioBaseAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_SelectAll_ListasBase"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds

    End Function

    ''' <summary>
    ''' Parameterless read of every price list the procedure returns; the connection handling is the
    ''' same as in the other read methods.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las listas de precio de SAP B1")>
    Public Function GetListasDePrecioSAPB1() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_SAP_LISTAPRECIO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the lists the procedure selects for sale on the front end. Apart from the procedure
    ''' name, the shape is the same as GetListasDePrecioSAPB1.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las listas de precio de SAP B1")>
    Public Function GetListasDePrecioVenta() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_SelectListasPrecioVentaFront"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Asks the database to fill the target list's article prices from a base list and passes
    ''' Factor along; each price is computed by the procedure, not here. The method returns "0" if
    ''' any row was affected, "1" if none were, or an "Error in:" message.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")>
    Public Function CreatePreciosArticulosByListaBase(ByVal CodListaPrecio As String, ByVal CodListaPrecioBase As String, ByVal Factor As Decimal) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim salida As String
        Dim logCadena As String = ""

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn

            cmd.Connection.Open()

            cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
            cmd.Parameters.Add("@CodListaPrecioBase", SqlDbType.NVarChar).Value = CodListaPrecioBase
            cmd.Parameters.Add("@Factor", SqlDbType.Decimal).Value = Factor


            cmd.CommandText = "NORVALOR_SAP_PRECIOS_CursorInsertarListaPrecio"
            cmd.CommandType = CommandType.StoredProcedure

            ' Because a cursor-style procedure can touch many rows, a single affected row is
            ' enough for "0". A count of 0 or -1 gives "1".
            If cmd.ExecuteNonQuery > 0 Then
                salida = "0"
            Else
                salida = "1"
            End If

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return salida
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            salida = String.Format("Error in: CreatePreciosArticulosByListaBase {0}", ex.Message)
        End Try
        Return salida
    End Function
    ''' <summary>
    ''' Same parameters and the same "0"/"1"/"Error in:" contract as
    ''' CreatePreciosArticulosByListaBase, but it runs the update procedure. The method name inside
    ''' the error text tells the two methods apart.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")>
    Public Function UpdatePreciosArticulosByListaBase(ByVal CodListaPrecio As String, ByVal CodListaPrecioBase As String, ByVal Factor As Decimal) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim salida As String
        Dim logCadena As String = ""

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn

            cmd.Connection.Open()

            cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
            cmd.Parameters.Add("@CodListaPrecioBase", SqlDbType.NVarChar).Value = CodListaPrecioBase
            cmd.Parameters.Add("@Factor", SqlDbType.Decimal).Value = Factor


            cmd.CommandText = "NORVALOR_SAP_PRECIOS_ActualizarPreciosByListaPrecio"
            cmd.CommandType = CommandType.StoredProcedure

            If cmd.ExecuteNonQuery > 0 Then
                salida = "0"
            Else
                salida = "1"
            End If

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return salida
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            salida = String.Format("Error in: UpdatePreciosArticulosByListaBase {0}", ex.Message)
        End Try
        Return salida
    End Function

    ''' <summary>
    ''' Existence is not decided here. The caller inspects the rows returned for the list code to
    ''' learn whether prices are already stored.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las listas de precio de SAP B1")>
    Public Function VerificarExisteListaPrecioEnNORVALOR_SAP_PRECIOS(ByVal CodListaPrecio As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        cmd.CommandText = "NORVALOR_SAP_PRECIOS_SelectArticulosByListaPrecio"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the article and price rows for one list exactly as the procedure shapes them.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con las listas de precio de SAP B1")>
    Public Function GetArticulosPreciosByListaPrecio(ByVal CodListaPrecio As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        cmd.CommandText = "NORVALOR_SAP_PRECIOS_SelectArticulosPreciosByListaPrecio"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)


        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Reads Tables(0) of the incoming DataSet. Each row must have the columns CodigoListaPrecio,
    ''' CodArticulo, PrecioBsNuevo, PrecioUSDNuevo and Usuario, or the lookup throws and the error
    ''' text is returned. Rows are sent one call at a time on one open connection, with no
    ''' transaction, so rows written before a failure stay written.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")>
    Public Function Update_Precios(ByVal Datos As DataSet) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim salida As String
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()
            For i = 0 To Datos.Tables(0).Rows.Count - 1
                ' The same command object is reused for every row. Clearing the parameters first
                ' stops the second row from adding duplicate parameter names.
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodigoListaPrecio")
                cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodArticulo")
                cmd.Parameters.Add("@PrecioBs", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("PrecioBsNuevo")
                cmd.Parameters.Add("@PrecioUSD", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("PrecioUSDNuevo")
                cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("Usuario")

                cmd.CommandText = "NORVALOR_SAP_PRECIOS_Update_Precios"
                cmd.CommandType = CommandType.StoredProcedure
                ' salida latches. The first success sets "0", any row with no affected rows sets
                ' "1", and a later success cannot change it back. For example, rows affecting 1, 0
                ' and 1 produce "0", then "1", and it stays "1".
                If cmd.ExecuteNonQuery > 0 Then
                    If salida Is Nothing Then salida = "0"
                Else
                    salida = "1"
                End If
            Next


            cmd.Connection.Close()
            cmd.Connection.Dispose()

            ' With an empty table the loop never runs and Nothing is returned.
            Return salida
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            salida = String.Format("Error in: Update_Precios {0}", ex.Message)
        End Try
        Return salida
    End Function
    ''' <summary>
    ''' Same row loop and the same result latching as Update_Precios, but against the article-table
    ''' procedure. The Usuario column is not read here, so the input only needs the list code, the
    ''' article code and the two new price columns.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")>
    Public Function Update_PreciosSAPARTICULOS(ByVal Datos As DataSet) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim salida As String
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()
            For i = 0 To Datos.Tables(0).Rows.Count - 1
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodigoListaPrecio")
                cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodArticulo")
                cmd.Parameters.Add("@PrecioBs", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("PrecioBsNuevo")
                cmd.Parameters.Add("@PrecioUSD", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(i).Item("PrecioUSDNuevo")

                cmd.CommandText = "NORVALOR_SAP_ARTICULO_UpdatePrecioByLista"
                cmd.CommandType = CommandType.StoredProcedure
                If cmd.ExecuteNonQuery > 0 Then
                    If salida Is Nothing Then salida = "0"
                Else
                    salida = "1"
                End If
            Next


            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return salida
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            salida = String.Format("Error in: Update_PreciosSAPARTICULOS {0}", ex.Message)
        End Try
        Return salida
    End Function



#End Region

#Region "Grupo Promociones"
    ''' <summary>
    ''' Plain fill of the selector procedure's result sets, with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupos de Promoción")>
    Public Function GetListasPrecioBuscadorSelector() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_SelectAll_BuscadorSelector"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

#End Region

End Class
