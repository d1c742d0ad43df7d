Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Replaces the whole bank table with the rows of Datos.Tables(0). It deletes every existing
    ''' row, then calls the insert-or-update procedure once per incoming row, all inside one
    ''' transaction. When there is no table or no row, nothing is touched and the method still
    ''' returns "SUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")>
    Public Function SincronizarBancosOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        ' Datos.Tables is read before anything else, so a Nothing dataset throws before any
        ' connection is opened, and an empty dataset skips the whole sync.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cn

                ' Opened explicitly because the transaction needs an open connection, and every
                ' command below runs on it.
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try
                ' Runs before the loop so the table ends up holding exactly the incoming rows. If
                ' a later row fails, the Finally closes the connection with the transaction still
                ' pending, and that close rolls the delete back too.
                cmd.CommandText = "DELETE NORVALOR_SAP_BANCO"
                cmd.ExecuteNonQuery()

                'Recorremos todos los bancos
                Dim cantidad As Decimal = Datos.Tables(0).Rows.Count - 1
                For i As Decimal = 0 To cantidad
                    'Eliminamos los Parametros del Comando
                    cmd.Parameters.Clear()
                    ' Columns "Banco" and "Descripcion" must exist in the incoming table. A
                    ' missing column throws and aborts the whole transaction.
                    cmd.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Banco")
                    cmd.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Descripcion")
                    ' The country code is fixed to "VE" for every bank. Creation and modification
                    ' dates are both today's date, and the user comes from the class-level usuario
                    ' value.
                    cmd.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = "VE"
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ' Text and type are set inside the loop because on the first pass the command
                    ' still holds the plain DELETE text as CommandType.Text. After that they stay
                    ' the same.
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateBanco"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                Next
                ' Reached only when every row succeeded. Any exception skips it and leaves the
                ' rollback to the close in the Finally.
                cmd.Transaction.Commit()
                Finally
                    cmd.Connection.Close()
                End Try

            End If
        End If
        ' On the non-empty path the Finally has already closed the connection. On the empty path
        ' it was never opened, so these calls only release the object.
        cn.Close()
        cn.Dispose()

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Uses the same replace-all pattern as the bank sync, but for salespeople. It clears the
    ''' salesperson table and calls the insert-or-update procedure once per row of Datos.Tables(0)
    ''' inside one transaction. It returns "SUCCESSFULL" also when there is nothing to do.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")>
    Public Function SincronizarVendedorOracleAll(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As DataSet) As String

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cn

                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try
                cmd.CommandText = "DELETE NORVALOR_SAP_VENDEDOR"
                cmd.ExecuteNonQuery()

                Dim cantidad As Decimal = Datos.Tables(0).Rows.Count - 1

                Dim i As Decimal = 0
                ' Manual loop. i runs from 0 to cantidad inclusive, the same range as a For over
                ' all rows.
                While i <= cantidad
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Codigo")
                    cmd.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("Nombre")
                    ' Maps the inactive flag to an active flag: "N" gives True and any other
                    ' string gives False. For example, a row with "Y" is stored as not active.
                    If Datos.Tables(0).Rows(i)("Inactivo") = "N" Then
                        cmd.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = True
                    Else
                        cmd.Parameters.Add("@Activo", SqlDbType.NVarChar).Value = False
                    End If
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    ' Set inside the loop for the same reason as in the bank sync: on the first
                    ' pass the command still carries the DELETE text.
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateVendedor"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    ' Without this increment the loop would process row 0 forever.
                    i += 1
                End While
                ' Reached only after every row succeeded. A failure before this point leaves the
                ' transaction pending, and the close in the Finally rolls it back.
                cmd.Transaction.Commit()
                Finally
                    cmd.Connection.Close()
                End Try
            End If
        End If
        cn.Close()
        cn.Dispose()

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns whatever result sets the tax select procedure produces, one DataTable per result
    ''' set. Fill opens and closes the connection on its own, so no explicit Open is needed.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los impuestos de SAP B1")>
    Public Function GetImpuestoPos() As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' The connection string is the class-level value shared by every method of Service1 in
        ' these files.
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_IMPUESTOS_Select"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        ' Fill has already closed the connection it opened. Close changes nothing here, and
        ' Dispose releases the object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the documents the procedure reports as still pending for the ERP. The selection
    ''' itself happens inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Documentos que no se han enviado al ERP")>
    Public Function GetDocumentosPorEnviarERP() As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_GET_DocumentosPorEnviarERP"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Loads company, branch and warehouse data for one branch code, using the same self-opening
    ''' Fill pattern.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de los datos de compañia, sucursal y almacén")>
    Public Function GetDatosTrasladoOficina(ByVal Sucursal As String) As DataSet

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POSGetDatosTrasladoOficina"
        cmd.CommandType = CommandType.StoredProcedure
        ' The branch code is passed through unchanged, so an empty string reaches the procedure as
        ' an empty value.
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Looks up article data by warehouse and article code. CreateUpdateTrasladoHdrLineOficina
    ''' calls it with an empty warehouse and reads Cod_Clase and Cod_Categoria from the first row of
    ''' the first table.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de los datos de compañia, sucursal y almacén")>
    Public Function GetArticulosTraslado(ByVal Almacen As String, ByVal Articulo As String) As DataSet

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POSGetArticulosTraslado"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        cmd.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Passes the header fields straight to the office insert procedure. Any result set the
    ''' procedure returns comes back through Fill. No validation or defaulting happens here.
    ''' </summary>
    <WebMethod(Description:="Inserta la cabecera de los traslados en las tablas de traslado y traslado a la oficina")>
    Public Function InsertTrasladoOficinaHDR(ByVal NDocumento As String,
                                             ByVal CodAlmOrigen As String,
                                             ByVal NomAlmOrigen As String,
                                             ByVal CodAlDestino As String,
                                             ByVal NomDestino As String,
                                             ByVal Fecha As DateTime,
                                        ByVal Enviado As Boolean,
                                        ByVal CodSucursalOrigen As String,
                                        ByVal CodSucursalDestino As String,
                                        ByVal Recibido As Boolean,
                                        ByVal CorreoEnviado As Boolean,
                                        ByVal LogError As String,
                                        ByVal EnviadoaSAP As Boolean,
                                        ByVal Observacion As String) As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_InsertTrasladoOficinaHDR"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen
        cmd.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar).Value = NomAlmOrigen
        cmd.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar).Value = CodAlDestino
        cmd.Parameters.Add("@NomDestino", SqlDbType.NVarChar).Value = NomDestino
        cmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = Fecha
        cmd.Parameters.Add("@Enviado", SqlDbType.Bit).Value = Enviado
        cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar).Value = CodSucursalOrigen
        cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar).Value = CodSucursalDestino
        cmd.Parameters.Add("@Recibido", SqlDbType.NVarChar).Value = Recibido
        cmd.Parameters.Add("@CorreoEnviado", SqlDbType.Bit).Value = CorreoEnviado
        cmd.Parameters.Add("@LogError", SqlDbType.NVarChar).Value = LogError
        cmd.Parameters.Add("@EnviadoaSAP", SqlDbType.Bit).Value = EnviadoaSAP
        cmd.Parameters.Add("@Observacion", SqlDbType.NVarChar).Value = Observacion
        da.SelectCommand = cmd
        ' Fill executes the insert. If the procedure returns no result set, the returned DataSet
        ' has no tables.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Saves a transfer header, then its lines, with two procedures over one open connection and no
    ''' transaction. If a line fails, the header and the lines already sent stay written. Lines come
    ''' from Datos.Tables(1).
    ''' </summary>
    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure ")>
    Public Function CreateUpdateTrasladoHdrLineLocal(ByVal NDocumento As String,
                                             ByVal CodAlmOrigen As String,
                                             ByVal NbmAlmOrigen As String,
                                             ByVal CodAlDestino As String,
                                             ByVal NbmAlDestino As String,
                                             ByVal Fecha As String,
                                             ByVal CodSucOrigen As String,
                                             ByVal CodSucDestino As String,
                                             ByVal Datos As DataSet) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        ' Opened explicitly because ExecuteNonQuery, unlike Fill, does not open the connection
        ' itself. It stays open for the header and every line.
        cmd.Connection.Open()

        ' Parameters are declared first and filled afterwards. Their names must match the
        ' procedure's parameter names exactly.
        cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
        cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar)
        cmd.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar)
        cmd.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar)
        cmd.Parameters.Add("@NomDestino", SqlDbType.NVarChar)
        cmd.Parameters.Add("@Fecha", SqlDbType.Date)
        cmd.Parameters.Add("@Enviado", SqlDbType.Bit)
        cmd.Parameters.Add("@CodSucOrigen", SqlDbType.NVarChar)
        cmd.Parameters.Add("@CodSucDestino", SqlDbType.NVarChar)
        cmd.Parameters.Add("@Recibido", SqlDbType.Bit)

        cmd.Parameters("@NDocumento").Value = NDocumento
        cmd.Parameters("@CodAlmOrigen").Value = CodAlmOrigen
        cmd.Parameters("@NomAlmOrigen").Value = NbmAlmOrigen
        cmd.Parameters("@CodAlDestino").Value = CodAlDestino
        cmd.Parameters("@NomDestino").Value = NbmAlDestino
        ' Fecha arrives as a string and is converted to a date only when the command executes. A
        ' string that is not a valid date therefore makes the header insert fail.
        cmd.Parameters("@Fecha").Value = Fecha
        ' Both flags are forced to True, whatever the caller's data says.
        cmd.Parameters("@Enviado").Value = True
        cmd.Parameters("@CodSucOrigen").Value = CodSucOrigen
        cmd.Parameters("@CodSucDestino").Value = CodSucDestino
        cmd.Parameters("@Recibido").Value = True

        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = "NORVALOR_INSERT_TRASLADO_HDR"
        cmd.ExecuteNonQuery()

        '*************************************************************************************

        cmd.Parameters.Clear()

        '*************************************************************************************

        cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
        ' After the clear, the header parameters are replaced by the line set. This set is
        ' declared once and reused for every row.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
        cmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
        cmd.Parameters.Add("@Cantidad", SqlDbType.Int)
        cmd.Parameters.Add("@Precio", SqlDbType.Decimal)
        cmd.Parameters.Add("@Estado", SqlDbType.Bit)
        cmd.Parameters.Add("@Disponible", SqlDbType.Bit)
        cmd.Parameters.Add("@Serializado", SqlDbType.Bit)
        cmd.Parameters.Add("@Imei", SqlDbType.NVarChar)
        cmd.Parameters.Add("@Serial", SqlDbType.NVarChar)
        cmd.Parameters.Add("@EstadoOrigen", SqlDbType.Bit)
        cmd.Parameters.Add("@EstadoDestino", SqlDbType.Bit)

        '*************************************************************************************

        cmd.CommandText = "NORVALOR_INSERT_TRASLADO_LINE"

        '*************************************************************************************

        For i = 0 To Datos.Tables(1).Rows.Count - 1
            ' Deleted rows are skipped, because reading fields of a deleted DataRow throws.
            If Datos.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                cmd.Parameters("@NDocumento").Value = NDocumento
                cmd.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(i)("CodArticulo")
                cmd.Parameters("@NomArticulo").Value = Datos.Tables(1).Rows(i)("NomArticulo")
                cmd.Parameters("@Cantidad").Value = Datos.Tables(1).Rows(i)("Cantidad")
                cmd.Parameters("@Precio").Value = Datos.Tables(1).Rows(i)("Precio")
                ' Every saved line gets Estado True, and EstadoOrigen and EstadoDestino False. The
                ' other fields come from columns of the same names in the row.
                cmd.Parameters("@Estado").Value = True
                cmd.Parameters("@Disponible").Value = Datos.Tables(1).Rows(i)("Disponible")
                cmd.Parameters("@Serializado").Value = Datos.Tables(1).Rows(i)("Serializado")
                cmd.Parameters("@Imei").Value = Datos.Tables(1).Rows(i)("Imei")
                cmd.Parameters("@Serial").Value = Datos.Tables(1).Rows(i)("Serial")
                cmd.Parameters("@EstadoOrigen").Value = False
                cmd.Parameters("@EstadoDestino").Value = False

                '*************************************************************************************

                cmd.ExecuteNonQuery()

                '*************************************************************************************
            End If

        Next

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Office version of the header-and-lines save. It inserts the header with the office
    ''' procedure, then one line per non-deleted row of Datos.Tables("LINE"), each line enriched
    ''' with class and category from an article lookup. The dataset must contain tables named "HDR"
    ''' and "LINE", with at least one HDR row supplying names, branch codes and the date. With no
    ''' transaction, a failing line leaves the header and earlier lines in place.
    ''' </summary>
    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure OFICINA")>
    Public Function CreateUpdateTrasladoHdrLineOficina(ByVal No_doc_vista As String,
                                             ByVal NDocumento As String,
                                             ByVal CodAlmOrigen As String,
                                             ByVal CodAlDestino As String,
                                             ByVal Periodo As String,
                                             ByVal CodSucOrigen As String,
                                             ByVal CodSucDestino As String,
                                             ByVal Observacion As String,
                                             ByVal Clase As String,
                                             ByVal Categoria As String,
                                             ByVal Datos As DataSet) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.Connection.Open()
        ' Taken from the HDR row rather than from a parameter, and reused for the header and every
        ' line, so all of them share one date. CDate throws if the value cannot be read as a date.
        Dim sqlfecha As Date = CDate(Datos.Tables("HDR").Rows(0)("Fecha"))

        '*************************************************************************************

        cmd.CommandText = "NORVALOR_InsertTrasladoOficinaHDR"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NoDocVista", SqlDbType.NVarChar).Value = No_doc_vista
        cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen
        cmd.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar).Value = Datos.Tables("HDR").Rows(0)("NomAlmOrigen")
        cmd.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar).Value = CodAlDestino
        cmd.Parameters.Add("@NomDestino", SqlDbType.NVarChar).Value = Datos.Tables("HDR").Rows(0)("NomDestino")
        cmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = sqlfecha
        cmd.Parameters.Add("@Enviado", SqlDbType.Bit).Value = True
        cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar).Value = Datos.Tables("HDR").Rows(0)("CodSucursalOrigen")
        ' The header's destination branch is fixed to "01", while each line below takes
        ' CodSucursalDestino from the HDR row.
        cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar).Value = "01"
        ' A new header is marked as sent but not received, with no mail sent, an empty error log
        ' and not sent to SAP.
        cmd.Parameters.Add("@Recibido", SqlDbType.NVarChar).Value = False
        cmd.Parameters.Add("@CorreoEnviado", SqlDbType.Bit).Value = False
        cmd.Parameters.Add("@LogError", SqlDbType.NVarChar).Value = ""
        cmd.Parameters.Add("@EnviadoaSAP", SqlDbType.Bit).Value = False
        cmd.Parameters.Add("@Observacion", SqlDbType.NVarChar).Value = Observacion
        cmd.Parameters.Add("@Periodo", SqlDbType.NVarChar).Value = Periodo
        cmd.CommandType = CommandType.StoredProcedure
        cmd.ExecuteNonQuery()

        '*************************************************************************************
        cmd.CommandText = "NORVALOR_InsertTrasladoOficinaLINE"
        '*************************************************************************************
        cmd.CommandType = CommandType.StoredProcedure

        '*************************************************************************************

        Dim i As Integer

        For i = 0 To Datos.Tables("LINE").Rows.Count - 1
            If Datos.Tables("LINE").Rows(i).RowState <> DataRowState.Deleted Then

                ' Unlike the local variant, the parameters are cleared and rebuilt on every row.
                ' The procedure name set above stays in place.
                cmd.Parameters.Clear()

                cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar).Value = Datos.Tables("HDR").Rows(0)("CodSucursalDestino")
                cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar).Value = Datos.Tables("HDR").Rows(0)("CodSucursalOrigen")

                cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen
                cmd.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar).Value = CodAlDestino

                ' Runs GetArticulosTraslado, which uses its own connection, once per line. If the
                ' lookup returns no row, the Rows(0) reads below throw after the header and
                ' earlier lines have already been saved.
                Dim dsArticulo As DataSet = GetArticulosTraslado("", Datos.Tables("LINE").Rows(i)("CodArticulo"))

                cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables("LINE").Rows(i)("CodArticulo")
                cmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = Datos.Tables("LINE").Rows(i)("NomArticulo")
                cmd.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Datos.Tables("LINE").Rows(i)("Cantidad")
                cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Datos.Tables("LINE").Rows(i)("Precio")
                cmd.Parameters.Add("@Estado", SqlDbType.NChar).Value = Datos.Tables("LINE").Rows(i)("Estado")
                cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
                ' Class and category come from the looked-up article, not from the Clase and
                ' Categoria arguments of this method.
                cmd.Parameters.Add("@Clase", SqlDbType.NVarChar).Value = dsArticulo.Tables(0).Rows(0)("Cod_Clase")
                cmd.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = dsArticulo.Tables(0).Rows(0)("Cod_Categoria")

                '*************************************************************************************
                cmd.Parameters.Add("@NArticulo", SqlDbType.NVarChar).Value = Datos.Tables("LINE").Rows(i)("CodArticulo")
                ' The article code is sent twice, as @CodArticulo and @NArticulo. Office lines are
                ' always sent as available and not serialized, with EstadoOrigen True and
                ' EstadoDestino False.
                cmd.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                cmd.Parameters.Add("@Serializado", SqlDbType.Bit).Value = False
                cmd.Parameters.Add("@EstadoDestino", SqlDbType.Bit).Value = False
                cmd.Parameters.Add("@EstadoOrigen", SqlDbType.Bit).Value = True
                '*************************************************************************************

                cmd.Parameters.Add("@Periodo", SqlDbType.NVarChar).Value = Periodo
                cmd.Parameters.Add("@NoDocVista", SqlDbType.NVarChar).Value = No_doc_vista
                cmd.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = sqlfecha


                '*************************************************************************************
                cmd.ExecuteNonQuery()
                '*************************************************************************************
            End If

        Next

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return "SUCCESSFULL"
    End Function

    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure OFICINA")>
    Public Function UpdateMontoTrasladoArticulo(ByVal cantidad As Integer,
                                             ByVal Datos As DataSet) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.Connection.Open()

        '*************************************************************************************

        cmd.CommandText = "UpdateTrasladoOficinaLINE"
        '*************************************************************************************
        cmd.CommandType = CommandType.StoredProcedure

        '*************************************************************************************

        Dim i As Integer

        For i = 0 To Datos.Tables("LINE").Rows.Count - 1
            If Datos.Tables("LINE").Rows(i).RowState <> DataRowState.Deleted Then

                cmd.Parameters.Clear()

                ' The document number is read from the HDR table on each pass, so "HDR" must have
                ' at least one row even though only lines are updated.
                cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = Datos.Tables("HDR").Rows(0)("NDocumento")
                cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables("LINE").Rows(i)("CodArticulo")
                cmd.Parameters.Add("@Cantidad", SqlDbType.Int).Value = cantidad

                '*************************************************************************************
                cmd.ExecuteNonQuery()
                '*************************************************************************************
            End If

        Next

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return "SUCCESSFULL"
    End Function


    ''' <summary>
    ''' Runs the reprint procedure once, with no parameters, and reads no result. The connection is
    ''' opened explicitly because ExecuteNonQuery needs it open.
    ''' </summary>
    <WebMethod(Description:="Activar boton de reimprimir")> _
    Public Function ActivarBotonReimpresion() As String

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_ActivarBotonReimpresion"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Connection.Open()
        cmd.ExecuteNonQuery()
        ' Dispose also closes the connection, so the Close after it has nothing left to do.
        cmd.Connection.Dispose()
        cmd.Connection.Close()

    End Function

End Class
