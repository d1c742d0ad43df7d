' Exposes Oracle-side web methods of the service. They read ERP tables (transfers and their lines,
' articles, warehouses, categories, stock, chart of accounts, banks, sellers) and update a
' transfer through a PL/SQL package. Each query method opens its own connection with
' KLKPOS_ConnectionString_ORACLE and runs one statement. It loads the reader into a DataTable
' named "TABLA" and returns it wrapped in a DataSet and serialized by Json.NET; GetCategoriaOracle
' instead returns the DataTable itself. Three methods limit warehouses to the codes in the
' "Almacen" table from GetParametrizacionSelectAll, built into an IN list. When an exception
' occurs inside Try, methods set the shared errores field to 1 and most return the exception text
' in place of JSON, so callers must tell the two apart.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Web.Script.Services
Imports System.Web
Imports System.Web.Mail
Imports System.Text.Encoding
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.EnterpriseServices
Imports WSPOS.Conexiones
Imports System.Web.Configuration
Imports System.Data.Odbc
Imports System.IO.File

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Executes the statement COMMIT on a connection it opens itself and returns "SUCEFULL" once
    ''' that call completes without throwing. COMMIT yields no rows, so the reader is never read.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo estado CON EL STATUS APR en la tabla ARINTE ")>
    Public Function COMMITORACLE() As String


        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String
        Dim sSQLUpdate As String
        Dim CodigoSucursal As Object
        Dim sSQLCommit = "COMMIT"
        Try

            ' The Using block disposes the connection on every exit path, including the Return
            ' inside it and an exception caught below.
            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conectOrcle.Open()
            Dim oracleCommand As New OracleClient.OracleCommand(sSQLCommit, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Return "SUCEFULL"
            End Using

        Catch ex As Exception

            ' errores is a field of the partial class; setting it to 1 flags the failure, while
            ' the caller receives ex.ToString text rather than "SUCEFULL".
            errores = 1

            Return ex.ToString

        End Try


    End Function


    ''' <summary>
    ''' Marks a received transfer in the ERP by calling pv_pkg_inventario_norvalor.f_act_traslado_naf
    ''' for branch "01" and the given document. Returns "SUCEFULL", a package error message or
    ''' exception text.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo estado CON EL STATUS APR en la tabla ARINTE ")>
    Public Function UpdateRecibidoORACLE(NRODOCUMENTO As String) As String


        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String
        Dim sSQLUpdate As String
        Dim CodigoSucursal As Object = GetParametrizacionSelectAll.Tables(3).Rows(0)("CodigoSucursal")
        Dim CodigoSucursal2 As String = "01"
        Dim respuesta As String = ""
        ' The template references only placeholders {0} and {2}, both filled with "01". The {1}
        ' argument is not used, because the document number reaches the block through the
        ' :nrodocumento bind variable. dbms_output.enable must run before put_line, so the
        ' function result is buffered and can be read back below.
        sSQLUpdate = String.Format( _
            "declare
                                    result VARCHAR(32767);
                                begin
                                    dbms_output.enable;
                                    result := pv_pkg_inventario_norvalor.f_act_traslado_naf('{0}',:nrodocumento,'{2}');
                                    DBMS_OUTPUT.put_line (result);
                                end;", _
            CodigoSucursal2, NRODOCUMENTO, CodigoSucursal2)

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)
            conectOrcle.Open()
            Dim oracleCommand As New OracleClient.OracleCommand(sSQLUpdate, conectOrcle)
            ' An empty or Nothing document number is bound as NULL, so the package receives a null
            ' argument.
            oracleCommand.Parameters.AddWithValue("nrodocumento", If(String.IsNullOrEmpty(NRODOCUMENTO), CObj(DBNull.Value), NRODOCUMENTO))
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            ' Running the command executes the anonymous block; it produces no rows, so the reader
            ' only serves to trigger execution.
            Dim trasladosOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            ' This second command must share the connection: DBMS_OUTPUT buffers per session, so
            ' get_line on another connection would find nothing.
            Dim cmd As New OracleClient.OracleCommand()
            cmd.Connection = conectOrcle

            With cmd
                .CommandType = CommandType.Text
                .CommandText = "begin dbms_output.get_line(:line, :status); end;"
                ' line can carry up to 32000 characters of the package result. status comes back 0
                ' when a line was read and 1 when the buffer was empty, in which case line is
                ' null.
                .Parameters.Add(New OracleClient.OracleParameter( _
                "line", OracleClient.OracleType.NVarChar)).Size = 32000
                .Parameters("line").Direction = ParameterDirection.Output
                .Parameters.Add(New OracleClient.OracleParameter( _
                "status", OracleClient.OracleType.Int32))
                .Parameters("status").Direction = ParameterDirection.Output
            End With

            cmd.ExecuteNonQuery()

            ' Example: a package result of "0" becomes "SUCEFULL". A result of "-1" for document
            ' "T100" becomes "Ha ocurrido un error actualizando el traslado
            ' (-1)('01','T100','01')". A null line gives the no-response message.
            If Not cmd.Parameters("line").Value Is DBNull.Value Then

                respuesta = cmd.Parameters("line").Value.ToString
                If respuesta = "0" Then
                    respuesta = ("SUCEFULL")
                Else
                    respuesta = String.Format("Ha ocurrido un error actualizando el traslado ({0})('{1}','{2}','{3}')", respuesta, CodigoSucursal2, NRODOCUMENTO, CodigoSucursal2)
                End If

            Else
                respuesta = ("No se ha obtenido respuesta del paquete")
            End If


            ' The text COMMITORACLE returns is not checked; only respuesta reaches the
            ' caller.
            COMMITORACLE()

            ' The connection is released before the second COMMITORACLE call, which opens its own;
            ' the later dispose by Using on a closed connection does nothing further.
            conectOrcle.Close()



            COMMITORACLE()

            ' respuesta is returned whatever either COMMITORACLE call reported.
            Return respuesta
            End Using


        Catch ex As Exception

            ' On an exception, including one from the package call, the caller gets exception text
            ' instead of one of the respuesta messages.
            errores = 1

            Return ex.ToString

        End Try


    End Function


    ''' <summary>
    ''' Returns the lines of one transfer document from arintl, serialized as
    ''' {"TABLA":[{"NO_DOCU":...,"NO_ARTI":...,"CANTIDAD":...}, ...]}.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GettrasladoRenglonesOracle(DocEntry As String) As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String
        Dim Lista As DataSet = New DataSet()
        Dim ssql = "select NO_DOCU,TSTAMP,BOD_DEST,NO_ARTI,CANTIDAD,UNIDAD_EMPAQUE from arintl WHERE NO_DOCU = :docentry"


        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            ' An empty DocEntry is bound as NULL. NO_DOCU = NULL is never true in SQL, so the JSON
            ' then holds an empty TABLA array.
            oracleCommand.Parameters.AddWithValue("docentry", If(String.IsNullOrEmpty(DocEntry), CObj(DBNull.Value), DocEntry))
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim trasladosOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            ' Load consumes the whole reader. The table name becomes the JSON key that callers
            ' look up.
            Tabla_Resultado.Load(trasladosOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Lists transfer headers of company '01' in state 'EVD' whose destination warehouse is one of
    ''' the configured warehouses.
    ''' </summary>
    <WebMethod(Description:="Devuelve los RENGLONES traslados por inventario de oracle")>
    Public Function GettrasladoOracle() As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String
        Dim Lista As DataSet = New DataSet()

        ' This call and the list building run before the Try, so an exception here reaches the web
        ' service caller as a fault instead of returned text.
        Lista = GetParametrizacionSelectAll()
        Dim Bodegas As String = ""
        ' Builds a quoted IN list. For example, codes A1 and B'2 give ('A1','B''2'); doubling
        ' quotes keeps each code a single SQL literal. With no Almacen rows or no tables the list
        ' is (''), which Oracle reads as NULL, so no rows match.
        Bodegas = Bodegas & "('"
        If Lista.Tables.Count > 0 Then
            If Lista.Tables("Almacen").Rows.Count > 0 Then
                For i As Integer = 0 To Lista.Tables("Almacen").Rows.Count - 1
                    Bodegas = Bodegas & Lista.Tables("Almacen").Rows(i)("CodigoAlmacen").ToString().Replace("'", "''")
                    If i = Lista.Tables("Almacen").Rows.Count - 1 Then
                        Bodegas = Bodegas & "')"
                    Else
                        Bodegas = Bodegas & "','"
                    End If
                Next
            Else
                Bodegas = Bodegas & "')"
            End If
        Else
            Bodegas = Bodegas & "')"
        End If



        ' The warehouse list is concatenated rather than bound, so each code relies on the quote
        ' doubling above.
        Dim ssql = "select NO_DOCU,FECHA,BOD_DEST,OBSERV1,TSTAMP from arinte WHERE  no_cia = '01'  AND ESTADO = 'EVD' AND BOD_DEST IN " & Bodegas

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim trasladosOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(trasladosOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Returns one article joined to its price from ARINTP rows of TIPO 'MI' and to each configured
    ''' warehouse in Arinma that holds it. An article present in two listed warehouses therefore
    ''' yields two rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Articulos")>
    Public Function GetSoloArticulosOracle(CodArticulo As String) As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String
        Dim Lista As DataSet = New DataSet()

        ' Same IN-list construction as in GettrasladoOracle and GetArticulosOracle; the three
        ' copies must stay in step when one changes.
        Lista = GetParametrizacionSelectAll()
        Dim Bodegas As String = ""
        Bodegas = Bodegas & "('"
        If Lista.Tables.Count > 0 Then
            If Lista.Tables("Almacen").Rows.Count > 0 Then
                For i As Integer = 0 To Lista.Tables("Almacen").Rows.Count - 1
                    Bodegas = Bodegas & Lista.Tables("Almacen").Rows(i)("CodigoAlmacen").ToString().Replace("'", "''")
                    If i = Lista.Tables("Almacen").Rows.Count - 1 Then
                        Bodegas = Bodegas & "')"
                    Else
                        Bodegas = Bodegas & "','"
                    End If
                Next
            Else
                Bodegas = Bodegas & "')"
            End If
        Else
            Bodegas = Bodegas & "')"
        End If

        Dim ssql = "Select P.NO_ARTI,P.DESCRIPCION,P.UPC,P.GRUPO,P.Clase,P.Categoria,PD.PRECIO,P.MONEDA_PRECIOBASE, P.APLICA_IMPUESTO, A.BODEGA" _
                    & " from arinda P ,Arinma A, ARINTP PD" _
                    & " where P.no_cia = A.no_cia AND  P.no_cia = PD.no_cia AND PD.TIPO = 'MI' AND  P.NO_ARTI = PD.CODIGO AND P.NO_ARTI = A.NO_ARTI " _
                    & " AND P.no_cia = '01' and A.bodega in" & Bodegas & " And P.NO_ARTI = :codarticulo"

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            ' An empty article code is bound as NULL, so no article matches and TABLA comes back
            ' empty.
            oracleCommand.Parameters.AddWithValue("codarticulo", If(String.IsNullOrEmpty(CodArticulo), CObj(DBNull.Value), CodArticulo))
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try

    End Function

    ''' <summary>
    ''' Same join without the article filter: every article of company '01' with an 'MI' price, one
    ''' row per configured warehouse holding it. All rows are loaded into memory before
    ''' serialization.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Articulos")>
    Public Function GetArticulosOracle() As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String
        Dim Lista As DataSet = New DataSet()

        Lista = GetParametrizacionSelectAll()
        Dim Bodegas As String = ""
        Bodegas = Bodegas & "('"
        If Lista.Tables.Count > 0 Then
            If Lista.Tables("Almacen").Rows.Count > 0 Then
                For i As Integer = 0 To Lista.Tables("Almacen").Rows.Count - 1
                    Bodegas = Bodegas & Lista.Tables("Almacen").Rows(i)("CodigoAlmacen").ToString().Replace("'", "''")
                    If i = Lista.Tables("Almacen").Rows.Count - 1 Then
                        Bodegas = Bodegas & "')"
                    Else
                        Bodegas = Bodegas & "','"
                    End If
                Next
            Else
                Bodegas = Bodegas & "')"
            End If
        Else
            Bodegas = Bodegas & "')"
        End If

        Dim ssql = "Select P.NO_ARTI,P.DESCRIPCION,P.UPC,P.GRUPO,P.Clase,P.Categoria,PD.PRECIO,P.MONEDA_PRECIOBASE, P.APLICA_IMPUESTO, A.BODEGA" _
                    & " from arinda P ,Arinma A, ARINTP PD" _
                    & " where P.no_cia = A.no_cia AND  P.no_cia = PD.no_cia AND PD.TIPO = 'MI' AND  P.NO_ARTI = PD.CODIGO AND P.NO_ARTI = A.NO_ARTI " _
                    & " AND P.no_cia = '01' and A.bodega in" & Bodegas

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            ' The exception text replaces the JSON entirely, so a partial article list is never
            ' returned.
            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Returns warehouses of company '01' from arinbo with their IND_TIENDA_NORVALOR flag. This
    ''' list is not limited to the configured warehouses.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Almacenes")>
    Public Function GetAlmacenOracle() As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String

        Dim ssql = "SELECT CODIGO,DESCRIPCION, IND_TIENDA_NORVALOR FROM arinbo WHERE no_cia = '01'"

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Returns the DataTable itself, which ASMX serializes as XML instead of a JSON string. On
    ''' failure it returns the table as loaded so far, typically empty, so the error shows only
    ''' through errores.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Clase de articulos")>
    Public Function GetCategoriaOracle() As DataTable

        Dim Resultado As New DataTable
        Dim JsonString As String


        Dim ssql = "Select Codigo,Descripcion from arinca where no_cia = '01' "

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Resultado.Load(readerOracle)

            Resultado.TableName = "TABLA"

            ' Assigning the function name and then returning it yields the same table as returning
            ' Resultado directly.
            GetCategoriaOracle = Resultado

            Return GetCategoriaOracle
            End Using

        Catch ex As Exception

            errores = 1

            Return Resultado

        End Try
    End Function


    ''' <summary>
    ''' existencia is derived per article and warehouse: for example, 10 previous + 5 bought + 2
    ''' other − 4 sold − 1 consumed = 12. In Oracle, any NULL column makes the whole sum NULL.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla existencia")>
    Public Function GetExistenciaOracle(almacen As String) As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String

        Dim ssql = "Select no_Arti,bodega, (SAL_ANT_UN + COMP_UN + OTRS_UN - VENT_UN - CONS_UN) existencia
                      From Arinma where no_cia = '01' and bodega = :almacen"

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            ' An empty warehouse code is bound as NULL, which matches no row, so TABLA is empty.
            oracleCommand.Parameters.AddWithValue("almacen", If(String.IsNullOrEmpty(almacen), CObj(DBNull.Value), almacen))
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Returns the account code and description of every account of company '01' from arcgms.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla existencia")>
    Public Function GetPlanDeCuentasOracle() As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String

        ' No_cia is selected although the filter fixes it, so every row carries '01'.
        Dim ssql = "select No_cia, Cuenta,Descri from arcgms where no_cia = '01'"

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Returns bank codes and descriptions; the query has no WHERE clause, so every row of ARGETB
    ''' is returned.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Bancos")>
    Public Function GetBancosOracle() As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String

        Dim ssql = "select Banco,Descripcion from ARGETB"

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            errores = 1

            Return ex.ToString

        End Try


    End Function

    ''' <summary>
    ''' Returns only codes of Tipo_Codigo 'A' that are active in company '01', so the Inactivo
    ''' column in the result is always 'N'.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Vendedores")>
    Public Function GetVendedoresOracle() As String

        Dim Resultado As New DataSet
        Dim Tabla_Resultado As New DataTable
        Dim JsonString As String

        Dim ssql = "select Codigo,Nombre,Inactivo from ARintb where Tipo_Codigo = 'A' AND Inactivo = 'N' and  no_cia = '01'"

        Try

            Using conectOrcle As New OracleClient.OracleConnection(KLKPOS_ConnectionString_ORACLE)

            conectOrcle.Open()

            Dim oracleCommand As New OracleClient.OracleCommand(ssql, conectOrcle)
            Dim TablaOracle As New OracleClient.OracleDataAdapter(oracleCommand)

            Dim readerOracle As OracleClient.OracleDataReader = oracleCommand.ExecuteReader()

            Tabla_Resultado.Load(readerOracle)

            Tabla_Resultado.TableName = "TABLA"

            Resultado.Tables.Add(Tabla_Resultado)

            JsonString = Newtonsoft.Json.JsonConvert.SerializeObject(Resultado)

            TablaOracle.Dispose()

            conectOrcle.Close()

            Return JsonString
            End Using

        Catch ex As Exception

            ' As elsewhere, the exception text goes back in place of the JSON and errores is set
            ' to 1.
            errores = 1

            Return ex.ToString

        End Try


    End Function

End Class
