Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System
Imports System.Web
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports importacion
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Math
Imports System.Data.OracleClient
Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "GRUPOS PROMOCION"

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra PromocionLine, Recibe como Parametro el Id promocion")> _
Public Function GetPromocionGrupoLineSelect(ByVal CodGrupoPromo As String, ByVal TipoAccion As String) As DataSet
        Dim conn As New SqlClient.SqlConnection             'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand                 'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter         'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                               'Aqui se Ejecuta la Conexion
        cmd.CommandText = "sp_NORVALOR_PROMOCIONGRUPOLINE_SelectRowByTipoAccion" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure       'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@CodGrupoPromo", SqlDbType.NVarChar).Value = CodGrupoPromo
        ' An NVarChar parameter without a size takes its size from the value. A Nothing value
        ' leaves the parameter unsent, so the procedure either uses its default or fails for a
        ' missing argument.
        cmd.Parameters.Add("@TipoAccion", SqlDbType.NVarChar).Value = TipoAccion
        adapter.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed. The Close and Dispose below only release it.
        adapter.Fill(ds)                                    'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet 
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupos de Promoción")> _
Public Function GetListasPrecioBuscadorPromocion() As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_SelectAll_BuscadorPromociones" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds  'Return DataSet  
    End Function

    ''' <summary>
    ''' The next number is only computed here. Nothing is written, so the value is not held for this
    ''' caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de Grupos de promocion")> _
   Public Function GetNextGrupoPromocionNumber() As String
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_POSGetNextGrupoPromocionNumber" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        Dim Number As String
        ' A DBNull first cell means no group number exists yet, so numbering starts at "1". The
        ' procedure must return at least one row, or Rows(0) throws.
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            Number = "1"
        Else
            ' The raw cell value is passed to IncDecFunc with "SUMA"; its result is returned as
            ' the next number.
            Number = IncDecFunc(ds.Tables(0).Rows(0)(0), "SUMA")
        End If
        Return Number
    End Function


    <WebMethod(Description:="Devuelve DataSet con Grupos de promociones creados")> _
    Public Function GetGruposPromocionBuscador() As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "sp_NORVALOR_PROMOCIONGRUPOHDR_SelectRowBuscador" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        ' This call takes no parameters, so every group comes back in one table. The result size
        ' grows with the data.
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupos de Promoción")> _
    Public Function GetGrupoPromocionSelectInfoByCodigo(ByVal Codigo As String) As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "sp_NORVALOR_PROMOCIONGRUPOHDR_SelectRow" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupos de Promoción")> _
Public Function GetGrupoPromocionSelectAllByCodigo(ByVal Codigo As String) As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "sp_NORVALOR_PROMOCIONGRUPO_SelectAll_ByCodigo" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function


    ''' <summary>
    ''' Upserts the group header, then replaces all of its lines. Returns "SUCCESSFULL" when every
    ''' step ran. Otherwise it returns the exception message followed by the step held in Paso.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una promocion")> _
    Public Function CreateUpdateGrupoPromocion(ByVal CodGrupoPromo As String, _
                                   ByVal Descripcion As String, _
                                   ByVal CodGrupoArticulo As String, _
                                   ByVal CodSubGrupo As String, _
                                   ByVal CodMarca As String, _
                                   ByVal CodDepartamento As String, _
                                   ByVal CodCategoria As String, _
                                   ByVal CodComposicion As String, _
                                   ByVal SoloArticuloSelecionados As Boolean, _
                                   ByVal DatosArtc As DataSet) As String
        '--> PROMOCION HDR
        Dim conn As New SqlClient.SqlConnection                         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand
        ' Paso names the step in progress, so the returned error shows which procedure failed. It
        ' is still unset while the connection opens, so a failure there returns the message with
        ' only a trailing space.
        Dim Paso As String
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString      'Aqui Defino El Origen de los Datos SQL
            cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
            cmd.Connection.Open()
            cmd.Transaction = conn.BeginTransaction()
            Paso = "GRUPOPROMOCION HDR"
            cmd.CommandText = "NORVALOR_GRUPOPROMOCIONHDR_InsertOrUpdate"        'Insert Procedimiento
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodGrupoPromo", SqlDbType.NVarChar).Value = CodGrupoPromo
            cmd.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            cmd.Parameters.Add("@CodGrupoArticulo", SqlDbType.NVarChar).Value = CodGrupoArticulo
            cmd.Parameters.Add("@CodSubGrupo", SqlDbType.NVarChar).Value = CodSubGrupo
            cmd.Parameters.Add("@CodMarca", SqlDbType.NVarChar).Value = CodMarca
            cmd.Parameters.Add("@CodDepartamento", SqlDbType.NVarChar).Value = CodDepartamento
            cmd.Parameters.Add("@CodCategoria", SqlDbType.NVarChar).Value = CodCategoria
            cmd.Parameters.Add("@CodComposicion", SqlDbType.NVarChar).Value = CodComposicion
            ' The Boolean maps to a SQL bit, with True sent as 1 and False as 0.
            cmd.Parameters.Add("@SoloArticuloSelecionados", SqlDbType.Bit).Value = SoloArticuloSelecionados
            ' All procedure calls run in one transaction. If a later step fails, disposing the
            ' connection rolls back the header update and the line changes together.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' The existing lines are deleted and then re-inserted from DatosArtc, so the dataset
            ' must carry the group's full line list. Any article left out of it is dropped from
            ' the group.
            Paso = "GRUPOPROMOCION LINE - ELIMINACION"
            cmd.CommandText = "NORVALOR_GRUPOPROMOCIONLINE_DELETE_BY_CODIGO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodGrupoPromo", SqlDbType.NVarChar).Value = CodGrupoPromo
            cmd.ExecuteNonQuery()
            ' Only an empty dataset is handled here. A DatosArtc of Nothing throws at this point,
            ' after the lines were already deleted, and the error carries the deletion step name.
            If DatosArtc.Tables.Count > 0 Then
                If DatosArtc.Tables(0).Rows.Count > 0 Then
                    cmd.Parameters.Clear()
                    Paso = "GRUPOPROMOCION LINE - INSERCION"
                    ' The parameters are created once. Only their values change per row.
                    cmd.Parameters.Add("@CodGrupoPromo", SqlDbType.NVarChar)
                    cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
                    cmd.Parameters.Add("@TipoAccion", SqlDbType.NVarChar)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "NORVALOR_GRUPOPROMOCIONLINE_INSERT"
                    For i As Integer = 0 To DatosArtc.Tables(0).Rows.Count - 1
                        ' Fields of a row in Deleted state cannot be read and would throw.
                        ' Skipping these rows also leaves articles removed on the client out of
                        ' the re-insert.
                        If DatosArtc.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then
                            ' The group code comes from each row, not from CodGrupoPromo. A row
                            ' carrying another code is inserted under that code.
                            cmd.Parameters("@CodGrupoPromo").Value = DatosArtc.Tables(0).Rows(i)("CodGrupoPromo")
                            cmd.Parameters("@CodArticulo").Value = DatosArtc.Tables(0).Rows(i)("CodArticulo")
                            cmd.Parameters("@TipoAccion").Value = DatosArtc.Tables(0).Rows(i)("TipoAccion")
                            cmd.ExecuteNonQuery()
                        End If
                    Next
                End If
            End If
            ' This point is reached only when no step threw. Until here the connection stays open
            ' across all the calls above.
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            conn.Dispose()
            Return ex.Message & " " & Paso
        End Try
    End Function

#End Region

#Region "TRANSFERENCIA MERCANCIA"

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
 Public Function GetArticulosTodosBusqueda() As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        ' Every article comes back in one call, with no filter or paging.
        cmd.CommandText = "NORVALOR_ARTICULO_SelectAllArticulo" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
Public Function GetExistenciasSucursales(ByVal CodArticulo As String) As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_EXISTENCIA_ByCodArticulo" 'Procedimiento almacendo
        ' Adding the parameter before setting CommandType is fine. Both are only read when the
        ' command executes.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
  Public Function GetSolicitudTransferenciaAll() As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        ' All requests come back in one table. Filtering happens on the client.
        cmd.CommandText = "NORVALOR_SOLICITUD_TRANSFERENCIA_selectAll" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
     Public Function GetSolicitudTransferenciaById(ByVal IdSolicitud As String) As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_SOLICITUD_TRANSFERENCIA_By_ID" 'Procedimiento almacendo
        ' IdSolicitud is sent as text even if the stored id is numeric. Any conversion happens
        ' inside the procedure.
        cmd.Parameters.Add("@IdSolicitud", SqlDbType.NVarChar).Value = IdSolicitud
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    ''' <summary>
    ''' Sends every row of the first table to the insert procedure. Returns "SUCCESSFULL" or
    ''' "UNSUCCESSFULL". With no table or no rows nothing runs and the function result stays
    ''' Nothing.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
Public Function UpdateSolicitudTransferenciaAll(ByVal ds_Solicitud As DataSet) As String

        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos

        ' -> Asignandole origen de los datos
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        ' -> Indicandole cual es la Conexion
        cmd.Connection = conn

        'Establecemos la conexion
        cmd.Connection.Open()
        cmd.Transaction = conn.BeginTransaction()

        ' -> STORED PROCEDURE
        cmd.CommandText = "NORVALOR_INSERTAR_SOLICITUD_TRASLADO_ALL"

        ' -> Definiendo le que se va a ejecutar un Procedimiento Almacenado en la base de datos
        cmd.CommandType = CommandType.StoredProcedure

        ' -> Parametros Del Procedimiento Almacenado 
        cmd.Parameters.Add("@IdSolicitud", SqlDbType.NVarChar)
        ' The parameters are created once and refilled for each row. Each row must have columns
        ' with these names. A missing column throws and counts as a failed row.
        cmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
        cmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
        cmd.Parameters.Add("@Cantidad", SqlDbType.Int)
        cmd.Parameters.Add("@SucOrigen", SqlDbType.NVarChar)
        cmd.Parameters.Add("@SucDestino", SqlDbType.NVarChar)
        cmd.Parameters.Add("@Fecha", SqlDbType.DateTime)
        cmd.Parameters.Add("@Enviado", SqlDbType.Bit)

        ' -> proceso de inserción
        If ds_Solicitud.Tables.Count > 0 Then
            ' Rows are sent one call at a time inside one transaction. The first failing row stops
            ' the loop, earlier rows are rolled back, and only "UNSUCCESSFULL" is returned, without
            ' the error text.
            If ds_Solicitud.Tables(0).Rows.Count <> 0 Then
                For i As Integer = 0 To ds_Solicitud.Tables(0).Rows.Count - 1
                    Try
                        ' -> Asignando Valores a los Parametros para la Insersion
                        cmd.Parameters("@IdSolicitud").Value = ds_Solicitud.Tables(0).Rows(i)("IdSolicitud")
                        ' Deleted rows are not filtered here. Reading one throws, which ends the
                        ' loop as a failure.
                        cmd.Parameters("@CodBarra").Value = ds_Solicitud.Tables(0).Rows(i)("CodBarra")
                        cmd.Parameters("@CodArticulo").Value = ds_Solicitud.Tables(0).Rows(i)("CodArticulo")
                        cmd.Parameters("@NomArticulo").Value = ds_Solicitud.Tables(0).Rows(i)("NomArticulo")
                        ' Cantidad is sent as Int and Fecha as DateTime. A value that cannot
                        ' convert makes that row's call fail, and a DBNull value goes to the
                        ' procedure as SQL NULL.
                        cmd.Parameters("@Cantidad").Value = ds_Solicitud.Tables(0).Rows(i)("Cantidad")
                        cmd.Parameters("@SucOrigen").Value = ds_Solicitud.Tables(0).Rows(i)("SucOrigen")
                        cmd.Parameters("@SucDestino").Value = ds_Solicitud.Tables(0).Rows(i)("SucDestino")
                        cmd.Parameters("@Fecha").Value = ds_Solicitud.Tables(0).Rows(i)("Fecha")
                        cmd.Parameters("@Enviado").Value = ds_Solicitud.Tables(0).Rows(i)("Enviado")
                        ' -> Ejecutando Procedimiento Almacenado
                        cmd.ExecuteNonQuery()

                    Catch ex As Exception
                        UpdateSolicitudTransferenciaAll = "UNSUCCESSFULL"
                        cmd.Connection.Close()
                        cmd.Connection.Dispose()
                        Exit Function
                    End Try
                Next
                ' This point is reached only when every row ran without an exception, so success
                ' means all rows were sent.
                cmd.Transaction.Commit()
                UpdateSolicitudTransferenciaAll = "SUCCESSFULL"
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Exit Function
            End If
        End If

        ' Reached only when there was no table or no rows. The connection was opened above and is
        ' released here without any call made.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
 Public Function GetSolicitudNextNumber() As String
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_SOLICITUD_TRASLADO_GetNextId" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        adapter.SelectCommand = cmd
        adapter.Fill(ds)                                   'Devuelve DataSet
        Dim result As String
        ' The first cell is converted to String implicitly. The procedure must return a row whose
        ' first column is not DBNull, or this line throws. The value is returned as given, with no
        ' increment.
        result = ds.Tables(0).Rows(0)(0)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return result
    End Function

#End Region

#Region "Serialización"


    ''' <summary>
    ''' Returns two tables, HDR and LINE, both read for the same Codigo over one connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de los Articulo Selecionados para la Serializaciòn...")> _
    Public Function GetArticuloSerializaciòn(ByVal Codigo As String) As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim cmd2 As New SqlClient.SqlCommand            'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NorvalorHdrSerialSelectAll" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd
        'Llenando DataSet
        adapter.Fill(ds, "HDR")                            'Devuelve DataSet
        ' Setting the connection string again only works because the previous Fill closed the
        ' connection. On an open connection this assignment throws.
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd2.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd2.CommandText = "NorvalorArticuloSeleccionadoSerializacion" 'Procedimiento almacendo
        cmd2.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd2.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd2
        'Llenando DataSet
        adapter.Fill(ds, "LINE")                            'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    ''' <summary>
    ''' Returns HDR and LINE tables for one Codigo, filled one after the other with the same adapter
    ''' and connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de Articulos")> _
   Public Function GetSerialMercanciaArticulo(ByVal Codigo As String) As DataSet
        Dim conn As New SqlClient.SqlConnection             'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand                 'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim cmd2 As New SqlClient.SqlCommand                'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter         'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                               'Aqui se Ejecuta la Conexion
        cmd.CommandText = "sp_NORVALOR_Serial_SelectRow" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure       'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd
        'Llenando DataSet
        adapter.Fill(ds, "HDR")                             'Devuelve DataSet
        ' cmd2 shares conn with cmd. Each Fill opens and closes it in turn, so the two reads are
        ' separate and not one consistent snapshot.
        cmd2.Connection = conn                              'Aqui se Ejecuta la Conexion
        cmd2.CommandText = "sp_NORVALOR_Serial_LINE_SelectRow"   'Procedimiento almacendo
        cmd2.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd2.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd2
        'Llenando DataSet
        adapter.Fill(ds, "LINE")                            'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    ''' <summary>
    ''' Same two-table shape as GetSerialMercanciaArticulo, read through the Norvalor serial
    ''' procedures instead.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de Articulos")> _
   Public Function GetSerial(ByVal Codigo As String) As DataSet
        Dim conn As New SqlClient.SqlConnection             'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand                 'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim cmd2 As New SqlClient.SqlCommand                'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter         'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                               'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NorvalorSerialHdrSelectRow" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure       'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd
        'Llenando DataSet
        adapter.Fill(ds, "HDR")                             'Devuelve DataSet
        ' Fill restores the closed state after the HDR read, so the LINE read can reuse conn
        ' without any extra step.
        cmd2.Connection = conn                              'Aqui se Ejecuta la Conexion
        cmd2.CommandText = "NorvalorSerialLineSelectRow"         'Procedimiento almacendo
        cmd2.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd2.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd2
        'Llenando DataSet
        adapter.Fill(ds, "LINE")                            'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet  
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")> _
Public Function GetBusquedaArticuloWithSerial() As DataSet
        Dim conn As New SqlClient.SqlConnection         'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand             'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter     'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                           'Aqui se Ejecuta la Conexion
        cmd.CommandText = "sp_NORVALOR_Articulo_BusquedaWithSerial" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure      'Seleccionando el Procedimiento Almacenado
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd
        'Llenando DataSet
        adapter.Fill(ds)                                   'Devuelve DataSet
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds                                           'Return DataSet   
    End Function

#End Region

#Region "Serialización"

    <WebMethod(Description:="Obtener todos los seriales disponibles por el código del artículo")> _
    Public Function SearchSerialByCodArticle(ByVal CodArticle As String, ByVal Almacen As String) As DataSet
        Dim conn As New SqlClient.SqlConnection             'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand                 'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter         'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                               'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_SearchSerialByCodArticle" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure       'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@CodArticle", SqlDbType.NVarChar).Value = CodArticle
        cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        'Pasando Consulta Construida al adaptador
        adapter.SelectCommand = cmd
        'Llenando DataSet
        adapter.Fill(ds)                                    'Devuelve DataSet
        ' Dispose also closes the connection, so the Close after it has nothing left to do.
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds                                           'Return DataSet  
    End Function

    ''' <summary>
    ''' Returns True only when the procedure reports at least one affected row. False also covers a
    ''' serial that matched no row for this article and warehouse.
    ''' </summary>
    <WebMethod(Description:="Actualizar la disponibilidad del serial")> _
   Public Function UpdateSerialAvailability(ByVal CodArticulo As String, ByVal Almacen As String, ByVal CodSerial As String, ByVal Available As Boolean) As Boolean
        Dim conn As New SqlClient.SqlConnection             'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand                 'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter         'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                               'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_UpdateSerialAvailability" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure       'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = Almacen
        cmd.Parameters.Add("@CodSerial", SqlDbType.NVarChar).Value = CodSerial
        cmd.Parameters.Add("@Available", SqlDbType.Bit).Value = Available
        ' Unlike Fill, ExecuteNonQuery needs the connection opened explicitly first.
        cmd.Connection.Open()
        ' ExecuteNonQuery returns the number of rows affected, or -1 when the procedure runs with
        ' SET NOCOUNT ON. In that case this method reports False even after the update ran.
        Try
            If cmd.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the serial update. True only when at least one row is reported affected for
    ''' this article, warehouse and IMEI.
    ''' </summary>
    <WebMethod(Description:="Actualizar la disponibilidad del serial")> _
   Public Function UpdateIMEIDisponible(ByVal CodArticulo As String, ByVal Almacen As String, ByVal IMEI As String, ByVal Available As Boolean) As Boolean
        Dim conn As New SqlClient.SqlConnection             'Declarando Objeto Conexion
        Dim cmd As New SqlClient.SqlCommand                 'Definiendo Objeto que me almacenara la consulta con la base de datos
        Dim adapter As New SqlClient.SqlDataAdapter         'Defino adaptador 
        Dim ds As New DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString          'Aqui Defino El Origen de los Datos
        cmd.Connection = conn                               'Aqui se Ejecuta la Conexion
        cmd.CommandText = "NORVALOR_UpdateIMEIDisponible" 'Procedimiento almacendo
        cmd.CommandType = CommandType.StoredProcedure       'Seleccionando el Procedimiento Almacenado
        'Instancia a clase de tipo sqlparameter
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = Almacen
        cmd.Parameters.Add("@IMEI", SqlDbType.NVarChar).Value = IMEI
        cmd.Parameters.Add("@Available", SqlDbType.Bit).Value = Available
        cmd.Connection.Open()
        ' With SET NOCOUNT ON in the procedure the count is -1, so the result is False whatever
        ' was changed.
        Try
            If cmd.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
    End Function

#End Region

End Class
