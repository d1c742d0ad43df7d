Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Web.Services.Protocols

Partial Public Class Service1 : Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Saves one vale as a header row plus its detail lines. Both stored procedures run on one
    ''' connection and one transaction, so either the header and every non-deleted line are stored,
    ''' or nothing is. The DataSet must hold a table named "HDR", whose first row is the header, and
    ''' a table named "LINE" with the detail rows. Any further rows in "HDR" are ignored. The
    ''' outcome is returned as text: "SUCCESSFULL" or the exception message, not as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:=" Crea registros en la tabla NORVALOR_VALESHDR y NORVALOR_VALESLINE")>
    Public Function Create_Vales(datos As DataSet) As String
        Dim resultado As String
        Dim DTHDR As DataTable
        ' This single command object is reused for the header insert and then for every line
        ' insert. It keeps its connection, transaction and command type across both phases.
        Dim SQLComando As New SqlCommand
        Dim sqlConexion As New SqlConnection
        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        Dim _TAB As String

        Try
            _TAB = "NORVALOR_VALESHDR"
            SQLComando.Connection = sqlConexion

            ' The connection is opened explicitly because BeginTransaction needs an open
            ' connection, and every insert must run on that same connection.
            SQLComando.Connection.Open()
            ' Every ExecuteNonQuery on this command runs inside this transaction. It is committed
            ' only after the last line insert has succeeded.
            SQLComando.Transaction = sqlConexion.BeginTransaction()

            ' The header parameters are declared once without sizes. SqlClient infers each
            ' NVarChar length from the value assigned below.
            SQLComando.Parameters.Add("@NroVale", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            SQLComando.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@RIF", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@NomReceptor", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@usuario", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Cerrado", SqlDbType.Bit)
            SQLComando.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SQLComando.Parameters.Add("@NConciliacion", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@NomTenedorV", SqlDbType.NVarChar)

            ' Header values are copied straight from the first row of "HDR". An empty "HDR" table,
            ' a missing column or a value that cannot convert to the parameter type raises an
            ' exception. The Catch then turns it into the returned message, and nothing is
            ' committed.
            SQLComando.Parameters("@NroVale").Value = datos.Tables("HDR").Rows(0)("NroVale")
            SQLComando.Parameters("@TipoTransaccion").Value = datos.Tables("HDR").Rows(0)("TipoTransaccion")
            SQLComando.Parameters("@Motivo").Value = datos.Tables("HDR").Rows(0)("Motivo")
            ' The transaction date comes from the server clock (date part only), not from the
            ' caller's data. The line inserts below do the same.
            SQLComando.Parameters("@FechaTransaccion").Value = DateTime.Today
            SQLComando.Parameters("@Monto").Value = datos.Tables("HDR").Rows(0)("Monto")
            SQLComando.Parameters("@MontoUSD").Value = datos.Tables("HDR").Rows(0)("MontoUSD")
            SQLComando.Parameters("@RIF").Value = datos.Tables("HDR").Rows(0)("RIF")
            SQLComando.Parameters("@NomReceptor").Value = datos.Tables("HDR").Rows(0)("NomReceptor")
            SQLComando.Parameters("@Direccion").Value = datos.Tables("HDR").Rows(0)("Direccion")
            SQLComando.Parameters("@Telefono").Value = datos.Tables("HDR").Rows(0)("Telefono")
            SQLComando.Parameters("@Comentario").Value = datos.Tables("HDR").Rows(0)("Comentario")
            SQLComando.Parameters("@usuario").Value = datos.Tables("HDR").Rows(0)("usuario")
            SQLComando.Parameters("@AprobadoPor").Value = datos.Tables("HDR").Rows(0)("AprobadoPor")
            SQLComando.Parameters("@CodCtaSAP").Value = datos.Tables("HDR").Rows(0)("CodCtaSAP")
            ' Every new vale is stored as not closed and not sent, whatever the caller's row
            ' holds. Cerrar_Vale later passes its own closed flag to a separate status procedure.
            SQLComando.Parameters("@Cerrado").Value = 0
            SQLComando.Parameters("@EnviadoASAP").Value = 0
            SQLComando.Parameters("@NConciliacion").Value = datos.Tables("HDR").Rows(0)("NConciliacion")
            SQLComando.Parameters("@TasaUSD").Value = datos.Tables("HDR").Rows(0)("TasaUSD")
            SQLComando.Parameters("@TasaEUR").Value = datos.Tables("HDR").Rows(0)("TasaEUR")
            SQLComando.Parameters("@CodTenedorV").Value = datos.Tables("HDR").Rows(0)("CodTenedorV")
            SQLComando.Parameters("@NomTenedorV").Value = datos.Tables("HDR").Rows(0)("NomTenedorV")
            SQLComando.CommandType = CommandType.StoredProcedure
            SQLComando.CommandText = "NORVALOR_INSERTAR_VALESHDR"

            SQLComando.ExecuteNonQuery()
            ' The header parameters are cleared so the line procedure receives only its own set.
            ' Shared names such as "@Monto" and "@TasaUSD" are declared again below.
            SQLComando.Parameters.Clear()

            SQLComando.Parameters.Add("@NroVale", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@CodTransaccion", SqlDbType.Int)
            SQLComando.Parameters.Add("@NroLinea", SqlDbType.Int)
            SQLComando.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            SQLComando.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SQLComando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@CodTipoMoneda", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@CodBovedaPrincipal", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@NomBovedaPrincipal", SqlDbType.NVarChar)

            _TAB = "NORVALOR_VALESLINE"

            ' CommandType is still StoredProcedure from the header step, so only the procedure
            ' name has to change.
            SQLComando.CommandText = "NORVALOR_INSERTAR_VALESLINE"

            ' One insert runs per row of "LINE". An empty or all-deleted table leaves a header
            ' with no lines, which still commits and returns "SUCCESSFULL". A missing "LINE" table
            ' throws here, and the header insert is discarded along with the transaction.
            For i = 0 To datos.Tables("LINE").Rows.Count() - 1
                ' Deleted rows are skipped because reading their current values throws. Rows in
                ' any other state, including Unchanged, are inserted.
                If datos.Tables("LINE").Rows(i).RowState <> DataRowState.Deleted Then
                    ' The vale number is read from each line row rather than from the header row,
                    ' and the two are not compared here.
                    SQLComando.Parameters("@NroVale").Value = datos.Tables("LINE").Rows(i)("NroVale")
                    SQLComando.Parameters("@CodTransaccion").Value = datos.Tables("LINE").Rows(i)("CodTransaccion")
                    SQLComando.Parameters("@NroLinea").Value = datos.Tables("LINE").Rows(i)("NroLinea")
                    SQLComando.Parameters("@Monto").Value = datos.Tables("LINE").Rows(i)("Monto")
                    SQLComando.Parameters("@TipoMoneda").Value = datos.Tables("LINE").Rows(i)("TipoMoneda")
                    SQLComando.Parameters("@FechaTransaccion").Value = DateTime.Today
                    SQLComando.Parameters("@CodCtaSAP").Value = datos.Tables("LINE").Rows(i)("CodCtaSAP")
                    SQLComando.Parameters("@EnviadoASAP").Value = 0
                    ' Both exchange rates come from the first row of the DataSet's first table,
                    ' not from the line row. So every line gets the same rates, which are the
                    ' header rates when "HDR" is the first table.
                    SQLComando.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(0)("TasaUSD")
                    SQLComando.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(0)("TasaEUR")
                    SQLComando.Parameters("@CodTipoMoneda").Value = datos.Tables("LINE").Rows(i)("CodTipoMoneda")
                    SQLComando.Parameters("@CodBovedaPrincipal").Value = datos.Tables("LINE").Rows(i)("CodBovedaPrincipal")
                    SQLComando.Parameters("@NomBovedaPrincipal").Value = datos.Tables("LINE").Rows(i)("NomBovedaPrincipal")
                    SQLComando.ExecuteNonQuery()
                End If
            Next

            ' This point is reached only when the header and every line insert succeeded. If any
            ' step throws, no commit happens, and disposing the connection in Finally rolls the
            ' open transaction back.
            SQLComando.Transaction.Commit()
            SQLComando.Connection.Close()
            SQLComando.Connection.Dispose()
            resultado = "SUCCESSFULL"

        Catch ex As Exception
            ' Only the message is returned, for example a constraint-violation text. Callers must
            ' treat any string other than "SUCCESSFULL" as a failure.
            resultado = ex.Message
        Finally
            ' This runs on both paths. After success the connection is already closed and
            ' disposed, and a second Dispose has no effect.
            sqlConexion.Dispose()
        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Returns every result set of the search as one DataTable each. There is no parameter and no
    ''' Try, so database errors reach the caller as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con de los vales por cerrar")>
    Public Function GetbusquedavalesAll() As DataSet
        Dim sqlConexion As New SqlConnection
        Dim sqlComando As New SqlCommand
        Dim myAdapter As New SqlDataAdapter
        Dim myDS As New DataSet
        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlComando.Connection = sqlConexion
        sqlComando.CommandText = "sp_BusquedaVALESaConciliar_SelectAll"
        ' The procedure name is sent as a text batch. SQL Server executes a bare procedure name
        ' that is the first statement of a batch, so this acts as a parameterless procedure call.
        sqlComando.CommandType = CommandType.Text
        myAdapter.SelectCommand = sqlComando
        ' Fill opens the closed connection itself and closes it again afterwards, so the Close and
        ' Dispose that follow only release the object.
        myAdapter.Fill(myDS)
        sqlComando.Connection.Close()
        sqlComando.Connection.Dispose()

        Return myDS

    End Function

    ''' <summary>
    ''' Loads the invoice rows stored for one vale number. These are the rows that
    ''' CreateUpdate_Vales_factura replaces and DeleteValesFactura removes.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de la tabla NORVALOR_VALES_FACTURAS")>
    Public Function GetValesfacturasAll(Nrodoc As String) As DataSet
        Dim sqlConexion As New SqlConnection
        Dim sqlComando As New SqlCommand
        Dim myAdapter As New SqlDataAdapter
        Dim myDS As New DataSet
        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlComando.Connection = sqlConexion
        sqlComando.CommandText = "sp_VALES_FACTURA_SelectAll"
        sqlComando.CommandType = CommandType.StoredProcedure
        sqlComando.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = Nrodoc
        myAdapter.SelectCommand = sqlComando
        myAdapter.Fill(myDS)
        sqlComando.Connection.Close()
        sqlComando.Connection.Dispose()

        Return myDS
    End Function

    ''' <summary>
    ''' Same load pattern as GetbusquedavalesAll, but the command is issued as a stored procedure
    ''' with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Todos los vales por conciliar")>
    Public Function GetValesAConciliarAll() As DataSet
        Dim sqlConexion As New SqlConnection
        Dim sqlComando As New SqlCommand
        Dim myAdapter As New SqlDataAdapter
        Dim myDS As New DataSet
        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlComando.Connection = sqlConexion
        sqlComando.CommandText = "sp_NORVALOR_VALES_ACONCILIAR_SelectAll"
        sqlComando.CommandType = CommandType.StoredProcedure
        myAdapter.SelectCommand = sqlComando
        myAdapter.Fill(myDS)
        sqlComando.Connection.Close()
        sqlComando.Connection.Dispose()

        Return myDS

    End Function

    ''' <summary>
    ''' Returns the articles and services listed for vale invoices, as produced by a parameterless
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetArticuloValeFacturasTodos() As DataSet
        Dim sqlConexion As New SqlConnection
        Dim sqlComando As New SqlCommand
        Dim myAdapter As New SqlDataAdapter
        Dim myDS As New DataSet
        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlComando.Connection = sqlConexion
        sqlComando.CommandText = "NORVALOR_ARTICULO_SERVICIO_Vale_Facturas_SelectAll"
        sqlComando.CommandType = CommandType.StoredProcedure
        myAdapter.SelectCommand = sqlComando
        myAdapter.Fill(myDS)
        sqlComando.Connection.Close()
        sqlComando.Connection.Dispose()

        Return myDS

    End Function

    ''' <summary>
    ''' Replaces the whole invoice detail of one vale. Inside one transaction it deletes every
    ''' stored row for NroVale, then inserts each non-deleted row of the DataSet's first table.
    ''' Because the delete comes first, an empty table clears the vale's invoices. Any failure rolls
    ''' back both steps, leaving the previous rows in place, and returns the exception message.
    ''' </summary>
    <WebMethod(Description:="crea registros en la tabla NORVALOR_VALES_FACTURAS")>
    Public Function CreateUpdate_Vales_factura(NroVale As String, datos As DataSet) As String
        Dim resultado As String
        Dim DTHDR As DataTable
        Dim SQLComando As New SqlCommand
        Dim sqlConexion As New SqlConnection
        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        Dim TABLA As String

        Try
            'Borrar todos los articulos relacionados a Nro de FacturaCXP!!!! 
            SQLComando.Connection = sqlConexion
            ' The connection is opened here because BeginTransaction below requires an open
            ' connection.
            SQLComando.Connection.Open()
            SQLComando.Parameters.Clear()


            SQLComando.Parameters.Add("@NroVale", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@CodTransaccion", SqlDbType.Int)
            SQLComando.Parameters.Add("@NroLinea", SqlDbType.Int)
            SQLComando.Parameters.Add("@Fecha", SqlDbType.Date)
            SQLComando.Parameters.Add("@CodProveedor", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Proveedor", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@NroFactura", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@FechaFactura", SqlDbType.Date)
            SQLComando.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            SQLComando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@MontoUsd", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@Estatus", SqlDbType.Bit)
            SQLComando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
            SQLComando.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@PrecioUnitario", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@Iva", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            SQLComando.Parameters.Add("@Registrado", SqlDbType.Bit)

            TABLA = "NORVALOR_VALES_FACTURAS"

            SQLComando.CommandType = CommandType.StoredProcedure
            SQLComando.CommandText = "NORVALOR_INSERTAR_VALES_FACTURAS"

            ' The transaction starts before the delete, so the delete and all inserts commit or
            ' roll back together.
            SQLComando.Transaction = sqlConexion.BeginTransaction()
            ' The delete command shares the connection and must be given the same transaction.
            ' SqlClient rejects a command on a connection with a pending transaction unless its
            ' Transaction property is set.
            Dim cmdBorrar As New SqlCommand("sp_NORVALOR_VALES_FACTURAS_DeleteRow", sqlConexion, SQLComando.Transaction)
            cmdBorrar.CommandType = CommandType.StoredProcedure
            cmdBorrar.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale
            ' The affected-row count is not checked. A vale with no stored invoices deletes
            ' nothing, and the inserts still run.
            cmdBorrar.ExecuteNonQuery()
            ' Rows are read from the first table by position, whatever that table is named.
            For i = 0 To datos.Tables(0).Rows.Count() - 1
                If datos.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then
                    ' Each row's own NroVale is inserted and is not compared with the NroVale
                    ' argument used for the delete.
                    SQLComando.Parameters("@NroVale").Value = datos.Tables(0).Rows(i)("NroVale")
                    SQLComando.Parameters("@CodTransaccion").Value = datos.Tables(0).Rows(i)("CodTransaccion")
                    SQLComando.Parameters("@NroLinea").Value = i
                    SQLComando.Parameters("@Fecha").Value = DateTime.Today
                    SQLComando.Parameters("@CodProveedor").Value = datos.Tables(0).Rows(i)("CodProveedor")
                    SQLComando.Parameters("@Proveedor").Value = datos.Tables(0).Rows(i)("Proveedor")
                    SQLComando.Parameters("@NroFactura").Value = datos.Tables(0).Rows(i)("NroFactura")
                    SQLComando.Parameters("@FechaFactura").Value = datos.Tables(0).Rows(i)("FechaFactura")
                    SQLComando.Parameters("@Monto").Value = datos.Tables(0).Rows(i)("Monto")
                    SQLComando.Parameters("@CodCtaSAP").Value = datos.Tables(0).Rows(i)("CodCtaSAP")
                    ' Every inserted row starts as not sent, whatever the caller's data holds.
                    SQLComando.Parameters("@EnviadoASAP").Value = False
                    SQLComando.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(i)("TasaUSD")
                    SQLComando.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(i)("TasaEUR")
                    SQLComando.Parameters("@MontoUsd").Value = datos.Tables(0).Rows(i)("MontoUsd")
                    SQLComando.Parameters("@Estatus").Value = datos.Tables(0).Rows(i)("Estatus")
                    SQLComando.Parameters("@CodArticulo").Value = datos.Tables(0).Rows(i)("CodArticulo")
                    SQLComando.Parameters("@NomArticulo").Value = datos.Tables(0).Rows(i)("NomArticulo")
                    SQLComando.Parameters("@Cantidad").Value = datos.Tables(0).Rows(i)("Cantidad")
                    SQLComando.Parameters("@PrecioUnitario").Value = datos.Tables(0).Rows(i)("PrecioUnitario")
                    SQLComando.Parameters("@Iva").Value = datos.Tables(0).Rows(i)("Iva")
                    SQLComando.Parameters("@TotalLinea").Value = datos.Tables(0).Rows(i)("TotalLinea")
                    ' Every inserted row is marked as registered.
                    SQLComando.Parameters("@Registrado").Value = True
                    SQLComando.ExecuteNonQuery()
                End If
            Next

            ' The commit is reached only when the delete and every insert succeeded.
            SQLComando.Transaction.Commit()
            SQLComando.Connection.Close()
            SQLComando.Connection.Dispose()
            resultado = "SUCCESSFULL"

        Catch ex As Exception
            ' As in Create_Vales, only the message is returned. Without a commit, disposing the
            ' connection discards the delete as well as any inserts already made.
            resultado = ex.Message
        Finally
            sqlConexion.Dispose()
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Sends a vale number, a comment and a closed flag to one status procedure. The flag is passed
    ''' as given, so false can be sent as well as true. It is a single procedure call, with no
    ''' transaction.
    ''' </summary>
    <WebMethod(Description:="actualiza el status de un vale en la tabla NORVALOR_VALEHDR")>
    Public Function Cerrar_Vale(Nrodoc As String, ComentarioVale As String, Cerrado As Boolean) As String
        Dim resp As String
        Dim SQLComando As New SqlCommand
        Dim sqlConexion As New SqlConnection
        Dim sqlResultado As String

        sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        Try
            SQLComando.Connection = sqlConexion
            SQLComando.CommandText = "sp_Update_status_vale"
            SQLComando.CommandType = CommandType.StoredProcedure
            SQLComando.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = Nrodoc
            SQLComando.Parameters.Add("@ComentarioVale", SqlDbType.NVarChar).Value = ComentarioVale
            SQLComando.Parameters.Add("@Cerrado", SqlDbType.Bit).Value = Cerrado

            ' The row count is ignored, so an unknown vale number still yields "SUCCESSFULL" as
            ' long as the call does not throw.
            SQLComando.Connection.Open()
            SQLComando.ExecuteNonQuery()
            SQLComando.Connection.Close()
            SQLComando.Connection.Dispose()

            resp = "SUCCESSFULL"

        Catch ex As Exception
            ' Unlike the other methods in this class, a failure returns the prefix "UNSUCCESSFULL
            ' " followed by the full exception text, including its type and stack trace.
            resp = "UNSUCCESSFULL " & ex.ToString()
        Finally
            sqlConexion.Dispose()
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Removes all invoice rows of one vale through the same delete procedure that
    ''' CreateUpdate_Vales_factura calls inside its transaction.
    ''' </summary>
    <WebMethod(Description:="Elimina un Registro del Dataset de Vales Factura")>
    Public Function DeleteValesFactura(NroVale As String) As String
        Dim respuesta As String
        Dim sqlConexion As New SqlConnection

        Try
            Dim sqlComando As New SqlCommand
            sqlConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlComando.Connection = sqlConexion
            sqlComando.CommandText = "sp_NORVALOR_VALES_FACTURAS_DeleteRow"
            sqlComando.CommandType = CommandType.StoredProcedure


            sqlComando.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale

            sqlComando.Connection.Open()
            ' Success requires at least one affected row. A vale with no invoices returns
            ' "UNSUCCESSFULL", and so does a procedure that suppresses row counts, because
            ' ExecuteNonQuery then returns -1.
            If sqlComando.ExecuteNonQuery() > 0 Then
                sqlComando.Parameters.Clear()
                sqlComando.Connection.Close()
                sqlComando.Connection.Dispose()
                respuesta = "SUCCESSFULL"
            Else
                sqlComando.Parameters.Clear()
                sqlComando.Connection.Close()
                sqlComando.Connection.Dispose()
                respuesta = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Only the message is returned, so callers must treat any text other than
            ' "SUCCESSFULL" as a failure.
            respuesta = ex.Message
        Finally
            sqlConexion.Dispose()
        End Try
        Return respuesta
    End Function

End Class
