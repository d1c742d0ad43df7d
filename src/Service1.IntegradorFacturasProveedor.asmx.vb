Imports System.Collections.Generic
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Data.OracleClient
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns the lines of one supplier invoice as a JSON string. Newtonsoft writes a DataSet as
    ''' an object keyed by table name, so callers receive an "HDR" array of row objects.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las facturas de proveedores SAP B1 - generico")> Public Function GetFacturaProveedorPorCompraGenerico(ByVal CodAlm As String, ByVal DocNum As String) As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds1 As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet
        Dim ds4 As New DataSet

        ' The "HDR" table fixes the column order that the positional Rows.Add calls below rely on.
        ' It has twenty columns, so every Add must pass exactly twenty values in this order, and a
        ' column inserted here means updating each Add in the method.
        ds2.Tables.Add("HDR")
        ds2.Tables(0).Columns.Add("ObjType", GetType(System.String))
        ds2.Tables(0).Columns.Add("DocNum", GetType(System.String))
        ds2.Tables(0).Columns.Add("DocDate", GetType(System.String))
        ds2.Tables(0).Columns.Add("ItemCode", GetType(System.String))
        ds2.Tables(0).Columns.Add("Dscription", GetType(System.String))
        ds2.Tables(0).Columns.Add("InQty", GetType(System.String))
        ds2.Tables(0).Columns.Add("OuQty", GetType(System.String))
        ds2.Tables(0).Columns.Add("Balance", GetType(System.String))
        ds2.Tables(0).Columns.Add("WhsCode", GetType(System.String))
        ds2.Tables(0).Columns.Add("bplid", GetType(System.String))
        ds2.Tables(0).Columns.Add("bplname", GetType(System.String))
        ds2.Tables(0).Columns.Add("ItmsGrpNam", GetType(System.String))
        ds2.Tables(0).Columns.Add("DocTime", GetType(System.String))
        ds2.Tables(0).Columns.Add("CodCaja", GetType(System.String))
        ds2.Tables(0).Columns.Add("CodApertura", GetType(System.String))
        ds2.Tables(0).Columns.Add("TipoDoc", GetType(System.String))
        ds2.Tables(0).Columns.Add("LineNum", GetType(System.Int32))
        ds2.Tables(0).Columns.Add("Comments", GetType(System.String))
        ds2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(System.String))
        ds2.Tables(0).Columns.Add("WhsCodeDestino", GetType(System.String))


        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' A null DocNum becomes an empty string so the parameter always carries a value. The query
        ' compares this value with OPCH.DocEntry, not OPCH.DocNum, so callers pass the internal
        ' entry key under this name.
        cmd.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = If(DocNum, "")
        ' The grouping includes PCH1.LineNum and the unit fields, so each invoice line still
        ' produces its own row; SUM only merges rows that agree on every grouped column. Only
        ' documents whose DocSubType equals '--' are returned, which leaves out the 'DM' documents
        ' read by GetNotaDebitoProveedorSapSucursal1.
        cmd.CommandText = "SELECT OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType, PCH1.ItemCode,PCH1.Dscription,sum((PCH1.Quantity)) Quantity,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,PCH1.uomcode,OPCH.Canceled,PCH1.NumPerMsr,PCH1.LineNum,OPCH.Comments " _
                            + " FROM OPCH INNER JOIN PCH1 inner join oitm on PCH1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OPCH.DocEntry = PCH1.DocEntry " _
                            + " where OPCH.DocEntry = @DocNum AND OPCH.DocSubType='--' group by OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType,PCH1.LineNum,PCH1.uomcode, PCH1.ItemCode,PCH1.Dscription,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,OPCH.Canceled,PCH1.NumPerMsr,OPCH.Comments"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again when it finishes, so no
        ' explicit Open is needed.
        da.Fill(ds1)
        ' When no document matches, the loop body never runs and the JSON holds an "HDR" table
        ' with no rows.
        For Rows As Integer = 0 To ds1.Tables(0).Rows.Count - 1

            If ds1.Tables(0).Rows.Count > 0 Then
                ' DataTable column lookup ignores case when names are unambiguous, so "CANCELED"
                ' and "UomCode" find the Canceled and uomcode columns of the query. A cancelled
                ' document ("C") puts the converted quantity in OuQty with TipoDoc "ANUFP";
                ' otherwise the quantity goes in InQty with TipoDoc "FP". Balance is 0 in every
                ' row.
                If ds1.Tables(0).Rows(Rows)("CANCELED") = "C" Then
                    If ds1.Tables(0).Rows(Rows)("UomCode") = "PZA" Or ds1.Tables(0).Rows(Rows)("UomCode") = "Manual" Then
                        ' Quantity is multiplied by NumPerMsr whatever the unit, e.g. Quantity 3
                        ' with NumPerMsr 12 gives OuQty 36, stored as the text "36" because the
                        ' column is a String. CodCaja and CodApertura stay empty, and WhsCode is
                        ' written to both WhsCodeOrigen and WhsCodeDestino.
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), 0, ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "ANUFP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))
                    Else
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), 0, ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "ANUFP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))
                    End If
                Else

                    If ds1.Tables(0).Rows(Rows)("UomCode") = "PZA" Or ds1.Tables(0).Rows(Rows)("UomCode") = "Manual" Then
                        ' For a line that is not cancelled the same product lands in InQty and
                        ' OuQty is 0, e.g. Quantity 2 with NumPerMsr 6 gives InQty "12" and
                        ' TipoDoc "FP".
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "FP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))
                    Else
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "FP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))

                    End If

                End If
            End If


        Next
        ' The adapter has already closed the connection after Fill; Dispose releases the
        ' connection object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Dim Contenedor As String
        Contenedor = JsonConvert.SerializeObject(ds2)
        Return Contenedor
    End Function
    ''' <summary>
    ''' Returns, as JSON in the same "HDR" layout as GetFacturaProveedorPorCompraGenerico, the
    ''' supplier invoice lines whose warehouse appears in the comma-separated CodAlm list. It keeps
    ''' only lines whose base type passes both the query filter and the per-line check in the loop.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las facturas de proveedores SAP B1 - generico")> Public Function GetFacturaProveedorPorCompraIntegradorAll(ByVal CodAlm As String) As String

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds1 As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet
        Dim ds4 As New DataSet

        ' The twenty columns match GetFacturaProveedorPorCompraGenerico in name and order. Keep
        ' both lists and their Add calls in step so the two methods produce JSON of the same
        ' shape.
        ds2.Tables.Add("HDR")
        ds2.Tables(0).Columns.Add("ObjType", GetType(System.String))
        ds2.Tables(0).Columns.Add("DocNum", GetType(System.String))
        ds2.Tables(0).Columns.Add("DocDate", GetType(System.String))
        ds2.Tables(0).Columns.Add("ItemCode", GetType(System.String))
        ds2.Tables(0).Columns.Add("Dscription", GetType(System.String))
        ds2.Tables(0).Columns.Add("InQty", GetType(System.String))
        ds2.Tables(0).Columns.Add("OuQty", GetType(System.String))
        ds2.Tables(0).Columns.Add("Balance", GetType(System.String))
        ds2.Tables(0).Columns.Add("WhsCode", GetType(System.String))
        ds2.Tables(0).Columns.Add("bplid", GetType(System.String))
        ds2.Tables(0).Columns.Add("bplname", GetType(System.String))
        ds2.Tables(0).Columns.Add("ItmsGrpNam", GetType(System.String))
        ds2.Tables(0).Columns.Add("DocTime", GetType(System.String))
        ds2.Tables(0).Columns.Add("CodCaja", GetType(System.String))
        ds2.Tables(0).Columns.Add("CodApertura", GetType(System.String))
        ds2.Tables(0).Columns.Add("TipoDoc", GetType(System.String))
        ds2.Tables(0).Columns.Add("LineNum", GetType(System.Int32))
        ds2.Tables(0).Columns.Add("Comments", GetType(System.String))
        ds2.Tables(0).Columns.Add("WhsCodeOrigen", GetType(System.String))
        ds2.Tables(0).Columns.Add("WhsCodeDestino", GetType(System.String))


        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' This call must run on this same command before CommandText is set. It adds one parameter
        ' per list entry and returns their names joined by commas, and those names are spliced
        ' into the IN clause. For example, "'A01', B02" adds @CodAlm0 = A01 and @CodAlm1 = B02 and
        ' returns "@CodAlm0,@CodAlm1".
        Dim ParametrosAlmacen As String = AgregarParametrosListaAlmacen(cmd, CodAlm)
        ' Besides the warehouse list, a line must have BaseType -1, 18 or 22, and its item must
        ' have both SellItem and InvntItem set to 'Y'. BaseType and BaseEntry are selected and
        ' grouped so the loop can check each line's base document.
        cmd.CommandText = "SELECT OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType, PCH1.ItemCode,PCH1.Dscription,sum((PCH1.Quantity)) Quantity,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,PCH1.uomcode,OPCH.Canceled,PCH1.NumPerMsr,PCH1.BaseType,PCH1.BaseEntry,PCH1.LineNum,OPCH.Comments " _
                           + " FROM OPCH INNER JOIN PCH1 inner join oitm on PCH1.ItemCode = OITM.ItemCode inner join OITB on oitm.ItmsGrpCod = OITB.ItmsGrpCod ON OPCH.DocEntry = PCH1.DocEntry " _
                           + " where PCH1.Whscode in (" + ParametrosAlmacen + ") AND OPCH.DocSubType='--' and (pch1.BaseType in (-1,18,22)) AND OITM.SellItem='Y' AND OITM.InvntItem='Y' group by OPCH.DocNum,OPCH.DocDate, OPCH.bplid,OPCH.bplname,OPCH.ObjType,PCH1.LineNum,PCH1.uomcode, PCH1.ItemCode,PCH1.Dscription,PCH1.WhsCode,OITB.ItmsGrpNam,OPCH.DocTime,OPCH.Canceled,PCH1.NumPerMsr,PCH1.BaseType,PCH1.BaseEntry,OPCH.Comments"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds1)
        For Rows As Integer = 0 To ds1.Tables(0).Rows.Count - 1

            If ds1.Tables(0).Rows.Count > 0 Then
                ' A line with BaseType 18 gets a second check:
                ' GetDocumentoBaseFacturaProveedorIntegrador is called with its BaseEntry, and the
                ' returned value must be 18, -1 or 22. Lines with BaseType -1 or 22 skip this
                ' lookup.
                If ds1.Tables(0).Rows(Rows)("BaseType") = 18 Then
                    Dim RetornVerificacion As Integer = GetDocumentoBaseFacturaProveedorIntegrador(ds1.Tables(0).Rows(Rows)("BaseEntry"))
                    If (RetornVerificacion = 18 Or RetornVerificacion = -1 Or RetornVerificacion = 22) Then

                    Else
                        ' Continue For runs before any row is added, so a rejected line leaves
                        ' nothing in "HDR".
                        Continue For
                    End If
                End If

                ' From here the mapping is the same as in GetFacturaProveedorPorCompraGenerico. A
                ' cancelled ("C") line puts Quantity * NumPerMsr in OuQty with TipoDoc "ANUFP";
                ' any other line puts it in InQty with TipoDoc "FP".
                If ds1.Tables(0).Rows(Rows)("CANCELED") = "C" Then
                    If ds1.Tables(0).Rows(Rows)("UomCode") = "PZA" Or ds1.Tables(0).Rows(Rows)("UomCode") = "Manual" Then
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), 0, ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "ANUFP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))
                    Else
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), 0, ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "ANUFP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))
                    End If
                Else

                    If ds1.Tables(0).Rows(Rows)("UomCode") = "PZA" Or ds1.Tables(0).Rows(Rows)("UomCode") = "Manual" Then
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "FP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))
                    Else
                        ds2.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ObjType"), ds1.Tables(0).Rows(Rows)("DocNum"), FormatoCadena(ds1.Tables(0).Rows(Rows)("DocDate")), ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("Dscription"), ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), 0, 0, ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("bplid"), ds1.Tables(0).Rows(Rows)("bplname"), ds1.Tables(0).Rows(Rows)("ItmsGrpNam"), ds1.Tables(0).Rows(Rows)("DocTime"), "", "", "FP", ds1.Tables(0).Rows(Rows)("LineNum"), ds1.Tables(0).Rows(Rows)("Comments"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("WhsCode"))

                    End If

                End If
            End If


        Next
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Dim Contenedor As String
        Contenedor = JsonConvert.SerializeObject(ds2)
        Return Contenedor
    End Function



    ''' <summary>
    ''' Returns the Code and Name columns of the user table in the query, filtered by branch through
    ''' U_SUCURSAL. The result is a plain DataSet that the web service framework serializes itself,
    ''' unlike the JSON-string methods above.
    ''' </summary>
    <WebMethod(Description:="Devuelve las notas de debito de proveedor de sap")> Public Function GetNDPIntegrador(ByVal BplID As String) As DataSet

        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' A null BplID is replaced with an empty string so the parameter always has a value.
        cmd.Parameters.Add("@BplID", SqlDbType.NVarChar).Value = If(BplID, "")
        cmd.CommandText = "select Code, Name from [@NORVALOR_NDEVPROVEEDOR] where U_SUCURSAL=@BplID"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Returns a DataSet whose single table holds the DocSubType of each supplier invoice whose
    ''' OPCH.DocNum equals the argument. The value is matched against DocNum even though the
    ''' parameter is named DocEntry. No row comes back when nothing matches.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas de articulos de sap")> Public Function GetObtieneTipoFacturaProveedor(ByVal DocEntry As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds1 As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        ' Unlike the other methods, this argument is passed as given, with no replacement for
        ' null.
        cmd.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = DocEntry
        cmd.CommandText = "select opch.DocSubType FROM OPCH Where opch.DocNum = @Entrada"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds1)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds1

    End Function
    ''' <summary>
    ''' Reads the lines of one 'DM' subtype document, identified by OPCH.DocEntry. It returns them
    ''' in a five-column "HDR" table of item, warehouse, quantity, unit and line number.
    ''' </summary>
    <WebMethod(Description:="Devuelve las entradas de articulos de sap")> Public Function GetNotaDebitoProveedorSapSucursal1(ByVal DocEntry As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds1 As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet

        ds3.Tables.Add("HDR")
        ds3.Tables(0).Columns.Add("ItemCode", GetType(System.String))
        ds3.Tables(0).Columns.Add("WhsCode", GetType(System.String))
        ds3.Tables(0).Columns.Add("Quantity", GetType(System.String))
        ds3.Tables(0).Columns.Add("UomCode", GetType(System.String))
        ds3.Tables(0).Columns.Add("LineNum", GetType(System.Int32))

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = If(DocEntry, "")
        ' isnull(...,0) turns a missing item, warehouse, quantity or unit into 0, so the unit
        ' comparison below sees "0" and takes the multiplying branch. The base-type and item-flag
        ' filters are the same as in GetFacturaProveedorPorCompraIntegradorAll, but the per-line
        ' base-document check is not applied.
        cmd.CommandText = "select isnull(PCH1.itemcode,0) itemcode, isnull(PCH1.whscode,0) whscode, isnull(PCH1.Quantity,0) Quantity,isnull(PCH1.UomCode,0) UomCode, PCH1.NumPerMsr,PCH1.LineNum,PCH1.BaseType,PCH1.BaseEntry,PCH1.BaseLine from PCH1 " + vbCrLf _
                                + "inner join OPCH on pch1.DocEntry=opch.DocEntry  " + vbCrLf _
                                + "Left Join Owhs on Owhs.WhsCode = PCH1.WhsCode " + vbCrLf _
                                + "Left Join Obpl On Obpl.BPLId = Owhs.BPLid " + vbCrLf _
                                + "inner join OITM on PCH1.ItemCode=OITM.ItemCode" + vbCrLf _
                                + "Where ((opch.DocEntry = @DocEntry And opch.DocSubType ='DM') and (pch1.BaseType=-1 or pch1.BaseType=18 or pch1.BaseType=22)) and (oitm.sellitem='Y' AND oitm.InvntItem='Y')"

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds1)
        For Rows As Integer = 0 To ds1.Tables(0).Rows.Count - 1
            If ds1.Tables(0).Rows.Count > 0 Then
                ' Unlike the invoice methods, a quantity in the PZA or Manual unit is copied
                ' unchanged, and any other unit is multiplied by NumPerMsr. For example, Quantity
                ' 2 with NumPerMsr 6 becomes "12", text because Quantity is a String column.
                If ds1.Tables(0).Rows(Rows)("UomCode") = "PZA" Or ds1.Tables(0).Rows(Rows)("UomCode") = "Manual" Then
                    ds3.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("Quantity"), ds1.Tables(0).Rows(Rows)("UomCode"), ds1.Tables(0).Rows(Rows)("LineNum"))
                Else
                    ds3.Tables(0).Rows.Add(ds1.Tables(0).Rows(Rows)("ItemCode"), ds1.Tables(0).Rows(Rows)("WhsCode"), ds1.Tables(0).Rows(Rows)("Quantity") * ds1.Tables(0).Rows(Rows)("NumPerMsr"), ds1.Tables(0).Rows(Rows)("UomCode"), ds1.Tables(0).Rows(Rows)("LineNum"))
                End If
            End If
        Next
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds3
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of warehouse codes into named NVarChar parameters on cmd, so
    ''' the values are bound rather than written into the command text. Each entry is trimmed, and
    ''' an entry wrapped in single quotes is unwrapped with doubled quotes collapsed, so "'O''X'"
    ''' becomes O'X. Names are numbered from zero by the count already collected in this call.
    ''' </summary>
    Private Shared Function AgregarParametrosListaAlmacen(ByVal cmd As SqlCommand, ByVal Lista As String) As String
        Dim Nombres As New List(Of String)
        ' A null or empty list splits into one empty entry, so the result is the single parameter
        ' @CodAlm0 and the IN clause always has at least one item. An empty entry between two
        ' commas likewise becomes its own parameter.
        For Each Elemento As String In If(Lista, "").Split(","c)
            Dim Valor As String = Elemento.Trim()
            ' The length check keeps a lone "'" from being unwrapped, since Substring(1, -1) would
            ' throw for it.
            If Valor.Length >= 2 AndAlso Valor.StartsWith("'") AndAlso Valor.EndsWith("'") Then
                Valor = Valor.Substring(1, Valor.Length - 2).Replace("''", "'")
            End If
            Dim Nombre As String = "@CodAlm" & Nombres.Count.ToString()
            cmd.Parameters.Add(Nombre, SqlDbType.NVarChar).Value = Valor
            Nombres.Add(Nombre)
        Next
        ' The names are joined in the order their parameters were added, so the IN clause lists
        ' them as @CodAlm0, @CodAlm1 and so on.
        Return String.Join(",", Nombres)
    End Function


End Class
