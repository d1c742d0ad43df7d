''' <summary>
''' Consolidation of a branch's documents to the central office (job 27) and the stand-alone
''' synchronisation (job 28): a document is read from the branch, stored at the other end, found
''' there, and marked sent so it is not listed again.
''' </summary>
<Collection("Servicio")>
Public Class ConsolidacionTests

    Private Shared Function Tablas(Metodo As String, ParamArray Argumentos() As Object) As DataSet
        Return Servicio.ComoDataSet(Servicio.Llamar(Metodo, Argumentos))
    End Function

    Private Shared Function Valor(Metodo As String, ParamArray Argumentos() As Object) As String
        Return Servicio.Llamar(Metodo, Argumentos).Value
    End Function

    ''' <summary>Adds a row with every column filled (text empty, figures 0, today) and the given pairs set.</summary>
    Private Shared Sub Fila(Tabla As DataTable, ParamArray Valores() As Object)
        Dim Nueva As DataRow = Tabla.Rows.Add()
        For Each Columna As DataColumn In Tabla.Columns
            Dim Tipo As Type = Columna.DataType
            Nueva(Columna) = If(Tipo Is GetType(String), "", If(Tipo Is GetType(Boolean), False, If(Tipo Is GetType(Date), CObj(Date.Today), If(Tipo Is GetType(TimeSpan), CObj(TimeSpan.Zero), Convert.ChangeType(0, Tipo)))))
        Next
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Nueva(CStr(Valores(i))) = Valores(i + 1)
        Next
    End Sub

    Private Shared Function Columna(Datos As DataSet, Nombre As String) As String()
        Return Datos.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(Nombre))).ToArray()
    End Function

    Private Shared Function Nuevo(Prefijo As String) As String
        Return Prefijo & (DateTime.Now.Ticks Mod 1000000000L).ToString()
    End Function

    <Fact>
    Public Sub UnaFacturaDeLaSucursalLlegaALaCentralYQuedaEnviada()
        Dim Numero As String = Nuevo("K")
        Dim Factura As DataSet = Tablas("GetTablasFacturasByCodigoStandAlone", "NDocumento", "-", "CodCaja", "K1", "CodApertura", "-")
        Fila(Factura.Tables(0), "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA", "Total", 116D)
        Fila(Factura.Tables(1), "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA", "NumLineas", 1, "CodArticulo", "K-ART", "Cantidad", 2D, "AplicoDescuentoEspecial", False)
        Assert.Equal("SUCCESSFULL", Valor("CreateUpdateFacturaTransStandAlone", "Factura", Factura))
        Assert.Contains(Numero, Columna(Tablas("GetFacturasHDRConsolidado"), "NumFactura"))

        Dim Copia As DataSet = Tablas("GetTablasFacturasByCodigoConsolidado", "NDocumento", Numero, "CodCaja", "K1", "CodApertura", "KA")
        Assert.Equal("false", Valor("GetFacturaExisteConsolidado", "Factura", Numero, "Caja", "K1", "CodApertura", "KA", "Sucursal", "K17"))
        Assert.Equal("SUCCESSFULL", Valor("CreateUpdateFacturaTransConsolidado", "Factura", Copia, "IDSucursal", "K17", "Sucursal", "Sucursal K"))
        Assert.Equal("true", Valor("GetFacturaExisteConsolidado", "Factura", Numero, "Caja", "K1", "CodApertura", "KA", "Sucursal", "K17"))
        Assert.Equal("false", Valor("GetFacturaExisteConsolidado", "Factura", Numero, "Caja", "K1", "CodApertura", "KA", "Sucursal", "K18"))

        Assert.Equal("SUCCESSFULL", Valor("UpdateFacturaEnviadoASAPConsolidado", "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA"))
        Assert.DoesNotContain(Numero, Columna(Tablas("GetFacturasHDRConsolidado"), "NumFactura"))
        Assert.Equal("UNSUCCESSFULL", Valor("UpdateFacturaEnviadoASAPConsolidado", "NumFactura", "K-NINGUNA", "CodCaja", "K1", "CodApertura", "KA"))
    End Sub

    <Fact>
    Public Sub UnCobroSeSincronizaConSusBilletesYVueltos()
        Dim Numero As String = Nuevo("KC")
        Dim Cobro As DataSet = Tablas("GetTablaCobrosByCodigoStandAlone", "NDocumento", "-", "CodCaja", "K2", "CodApertura", "-")
        Fila(Cobro.Tables(0), "NroCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "MontoCobro", 50D)
        Fila(Cobro.Tables(1), "NroCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "NroLinea", 1, "Monto", 50D)
        Fila(Cobro.Tables(2), "NCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "NumLinea", 1, "Denominacion", 20)
        Fila(Cobro.Tables(3), "NCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "NumLinea", 1, "MontoVuelto", 5D)
        Assert.Equal("SUCCESSFULL", Valor("CreateUpdateCobroStandAlone", "Cobro", Cobro))
        Assert.Contains(Numero, Columna(Tablas("GetTablaCobrosHDRStandAlone"), "NroCobro"))

        Dim Copia As DataSet = Tablas("GetTablaCobrosByCodigoStandAlone", "NDocumento", Numero, "CodCaja", "K2", "CodApertura", "KA")
        Assert.Equal({1, 1, 1, 1}, Copia.Tables.Cast(Of DataTable).Select(Function(t) t.Rows.Count).ToArray())
        Assert.Equal("true", Valor("GetCobroExisteStandAlone", "Cobro", Numero, "Caja", "K2", "CodApertura", "KA"))
        Assert.Equal("SUCCESSFULL", Valor("UpdateCobroEnviadoStandAlone", "NumCobro", Numero, "CodCaja", "K2", "CodApertura", "KA"))
        Assert.DoesNotContain(Numero, Columna(Tablas("GetTablaCobrosHDRStandAlone"), "NroCobro"))
    End Sub

    <Fact>
    Public Sub UnValeConsolidadoSeEncuentraEnLaCentral()
        Dim Numero As String = Nuevo("KV")
        Dim Vale As DataSet = Tablas("GetTablasValesByCodigoConsolidado", "NroVale", "-", "CodTransaccion", 1, "EnviadoASAP", False).Clone()
        Fila(Vale.Tables(0), "NroVale", Numero, "CodTransaccion", 1, "Monto", 8D)
        Fila(Vale.Tables(1), "NroVale", Numero, "CodTransaccion", 1, "NroLinea", 1, "Monto", 8D)
        Assert.Equal("SUCCESSFULL", Valor("CreateUpdateValesTransConsolidado", "Vales", Vale, "IDSucursal", "K17", "Sucursal", "Sucursal K"))
        Assert.Equal("true", Valor("GetValesExisteConsolidado", "NroVale", Numero, "CodTransaccion", "1", "IDSucursal", "K17"))
        Assert.Equal("false", Valor("GetValesExisteConsolidado", "NroVale", Numero, "CodTransaccion", "2", "IDSucursal", "K17"))
    End Sub

    <Fact>
    Public Sub UnCierreXYaSincronizadoNoSeSobrescribe()
        Dim Numero As String = Nuevo("KX")
        For Each Total As Decimal In {9D, 99D}
            Dim Cierre As DataSet = Tablas("GetCierreXStandAlone").Clone()
            Fila(Cierre.Tables(0), "NcorteX", Numero, "CodCaja", "K5", "CodApertura", "KA", "Total", Total)
            Assert.Equal("SUCCESSFULL", Valor("NORVALORCierreDeCajaXStandAlone", "DatosCierre", Cierre))
        Next
        Assert.Equal("true", Valor("GetCierreXExisteStandAlone", "NcorteX", Numero, "Caja", "K5", "CodApertura", "KA"))
        Assert.Equal(9D, CDec(Tablas("GetCierreXStandAlone").Tables(0).Select("NcorteX = '" & Numero & "'")(0)("Total")))
    End Sub

    <Fact>
    Public Sub LaEntradaDeUnArticuloEnSapSumaAmbasTablasConSuUltimaFecha()
        Dim Articulo As String = Nuevo("KE")
        Using Cn As New SqlClient.SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=SAP;User ID=wspos;Password=wspos")
            Cn.Open()
            Dim Cmd As New SqlClient.SqlCommand("INSERT INTO IGN1 (DocEntry, LineNum, ItemCode, Quantity, WhsCode, DocDate) VALUES (1, 0, @p0, 3, 'K1', @p1)", Cn)
            Cmd.Parameters.AddWithValue("@p0", Articulo)
            Cmd.Parameters.AddWithValue("@p1", New Date(2026, 12, 15))
            Cmd.ExecuteNonQuery()
        End Using
        Dim Entrada As DataRow = Tablas("GetConsultaEntradaPorAlmacenDataset", "ItemCode", Articulo, "Almacen", "K1").Tables(0).Rows(0)
        Assert.Equal("3", Entrada("Quantity"))
        Assert.StartsWith("15/12/2026", CStr(Entrada("DocDate")))
    End Sub

End Class
