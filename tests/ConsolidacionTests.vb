''' <summary>
''' Consolidation of a branch's documents to the central office (job 27) and the stand-alone
''' synchronisation (job 28): a document is read from the branch, stored at the other end, found
''' there, and marked sent so it is not listed again.
''' </summary>
<Collection("Servicio")>
Public Class ConsolidacionTests

    ''' <summary>
    ''' Returns the values of one column of the first table as strings, for Contains and
    ''' DoesNotContain checks; a null cell would make CStr throw.
    ''' </summary>
    Private Shared Function Columna(Datos As DataSet, Nombre As String) As String()
        Return Datos.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(Nombre))).ToArray()
    End Function

    Private Shared Function Nuevo(Prefijo As String) As String
        ' Ticks modulo 1e9 keeps up to nine digits, so Nuevo("K") gives K followed by those
        ' digits. Two calls within the same tick would give the same code.
        Return Prefijo & (DateTime.Now.Ticks Mod 1000000000L).ToString()
    End Function

    <Fact>
    Public Sub UnaFacturaDeLaSucursalLlegaALaCentralYQuedaEnviada()
        Dim Numero As String = Nuevo("K")
        ' A read with "-" as number and apertura is used for its table layout, which the Fila
        ' calls that follow fill.
        Dim Factura As DataSet = Servicio.Tablas("GetTablasFacturasByCodigoStandAlone", "NDocumento", "-", "CodCaja", "K1", "CodApertura", "-")
        Servicio.Fila(Factura.Tables(0), "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA", "Total", 116D)
        ' The two lines share one article but differ in AplicoDescuentoEspecial and technician, so
        ' any mix-up between lines would show.
        Servicio.Fila(Factura.Tables(1), "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA", "NumLineas", 1, "CodArticulo", "K-ART", "Cantidad", 2D, "AplicoDescuentoEspecial", False)
        Servicio.Fila(Factura.Tables(1), "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA", "NumLineas", 2, "CodArticulo", "K-ART", "Cantidad", 1D, "AplicoDescuentoEspecial", True, "CodTecnico", "5", "NomTecnico", "Juan")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateFacturaTransStandAlone", "Factura", Factura))
        ' Once saved at the branch, the invoice is listed among those to consolidate.
        Assert.Contains(Numero, Columna(Servicio.Tablas("GetFacturasHDRConsolidado"), "NumFactura"))

        ' Read with the branch's register and apertura, then sent to the central office as read.
        Dim Copia As DataSet = Servicio.Tablas("GetTablasFacturasByCodigoConsolidado", "NDocumento", Numero, "CodCaja", "K1", "CodApertura", "KA")
        ' Each line keeps its own special-discount flag and its technician's name.
        Assert.Equal({False, True}, Copia.Tables(1).Rows.Cast(Of DataRow).Select(Function(f) CBool(f("AplicoDescuentoEspecial"))))
        Assert.Equal("Juan", Copia.Tables(1).Rows(1)("NomTecnico"))
        ' A line that fails leaves no header behind, so the resend stores the whole invoice.
        Dim Rota As DataSet = Copia.Copy()
        ' Dropping one line column makes the consolidated save of the lines fail.
        Rota.Tables(1).Columns.Remove("PrecioUntUSD_UM")
        Assert.ThrowsAny(Of Exception)(Function() Servicio.Llamar("CreateUpdateFacturaTransConsolidado", "Factura", Rota, "IDSucursal", "K17", "Sucursal", "Sucursal K"))
        ' The existence check is per branch; false for K17 shows nothing of the failed send was
        ' stored.
        Assert.Equal("false", Servicio.Valor("GetFacturaExisteConsolidado", "Factura", Numero, "Caja", "K1", "CodApertura", "KA", "Sucursal", "K17"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateFacturaTransConsolidado", "Factura", Copia, "IDSucursal", "K17", "Sucursal", "Sucursal K"))
        Assert.Equal("true", Servicio.Valor("GetFacturaExisteConsolidado", "Factura", Numero, "Caja", "K1", "CodApertura", "KA", "Sucursal", "K17"))
        ' The same invoice under branch K18 is not found, so number, register and apertura alone
        ' do not match it.
        Assert.Equal("false", Servicio.Valor("GetFacturaExisteConsolidado", "Factura", Numero, "Caja", "K1", "CodApertura", "KA", "Sucursal", "K18"))

        ' Marking the invoice sent takes it off the consolidation list, while an unknown number
        ' returns UNSUCCESSFULL.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateFacturaEnviadoASAPConsolidado", "NumFactura", Numero, "CodCaja", "K1", "CodApertura", "KA"))
        Assert.DoesNotContain(Numero, Columna(Servicio.Tablas("GetFacturasHDRConsolidado"), "NumFactura"))
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("UpdateFacturaEnviadoASAPConsolidado", "NumFactura", "K-NINGUNA", "CodCaja", "K1", "CodApertura", "KA"))
    End Sub

    <Fact>
    Public Sub UnCobroSeSincronizaConSusBilletesYVueltos()
        Dim Numero As String = Nuevo("KC")
        ' The read gives four tables in order: header, lines, denominations and change.
        Dim Cobro As DataSet = Servicio.Tablas("GetTablaCobrosByCodigoStandAlone", "NDocumento", "-", "CodCaja", "K2", "CodApertura", "-")
        Servicio.Fila(Cobro.Tables(0), "NroCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "MontoCobro", 50D)
        Servicio.Fila(Cobro.Tables(1), "NroCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "NroLinea", 1, "Monto", 50D)
        Servicio.Fila(Cobro.Tables(2), "NCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "NumLinea", 1, "Denominacion", 20)
        Servicio.Fila(Cobro.Tables(3), "NCobro", Numero, "CodCaja", "K2", "CodApertura", "KA", "NumLinea", 1, "MontoVuelto", 5D)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateCobroStandAlone", "Cobro", Cobro))
        Assert.Contains(Numero, Columna(Servicio.Tablas("GetTablaCobrosHDRStandAlone"), "NroCobro"))

        Dim Copia As DataSet = Servicio.Tablas("GetTablaCobrosByCodigoStandAlone", "NDocumento", Numero, "CodCaja", "K2", "CodApertura", "KA")
        ' After the round trip each of the four tables holds exactly one row.
        Assert.Equal({1, 1, 1, 1}, Copia.Tables.Cast(Of DataTable).Select(Function(t) t.Rows.Count).ToArray())
        Assert.Equal("true", Servicio.Valor("GetCobroExisteStandAlone", "Cobro", Numero, "Caja", "K2", "CodApertura", "KA"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateCobroEnviadoStandAlone", "NumCobro", Numero, "CodCaja", "K2", "CodApertura", "KA"))
        Assert.DoesNotContain(Numero, Columna(Servicio.Tablas("GetTablaCobrosHDRStandAlone"), "NroCobro"))
    End Sub

    <Fact>
    Public Sub UnValeDeLaSucursalLlegaALaCentralYQuedaEnviado()
        Dim Numero As String = Servicio.Valor("GetValesCorrelativo")
        ' Clone copies the layout only, with no rows, so whatever the read returns is dropped
        ' before the new voucher's rows are added.
        Dim Vale As DataSet = Servicio.Tablas("GetTablasValesByCodigoConsolidado", "NroVale", "-", "CodTransaccion", 1, "EnviadoASAP", False).Clone()
        Servicio.Fila(Vale.Tables(0), "NroVale", Numero, "Monto", 8D)
        Servicio.Fila(Vale.Tables(1), "NroVale", Numero, "CodTransaccion", 1, "NroLinea", 1, "Monto", 8D)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("Create_Vales", "datos", Vale))
        ' The voucher is re-read from the branch as unsent, with whatever the save filled in,
        ' before being sent with the branch id.
        Vale = Servicio.Tablas("GetTablasValesByCodigoConsolidado", "NroVale", Numero, "CodTransaccion", 1, "EnviadoASAP", False)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateValesTransConsolidado", "Vales", Vale, "IDSucursal", "K17", "Sucursal", "Sucursal K"))
        Assert.Equal("true", Servicio.Valor("GetValesExisteConsolidado", "NroVale", Numero, "CodTransaccion", "1", "IDSucursal", "K17"))
        ' Existence is keyed by transaction code as well, so code 2 is not found.
        Assert.Equal("false", Servicio.Valor("GetValesExisteConsolidado", "NroVale", Numero, "CodTransaccion", "2", "IDSucursal", "K17"))

        ' Marking with the wrong transaction code fails. With code 1 it succeeds, and the unsent
        ' read then has no header.
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("UpdateValesEnviadoASAPConsolidado", "NroVale", Numero, "CodTransaccion", 2))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateValesEnviadoASAPConsolidado", "NroVale", Numero, "CodTransaccion", 1))
        Assert.Empty(Servicio.Tablas("GetTablasValesByCodigoConsolidado", "NroVale", Numero, "CodTransaccion", 1, "EnviadoASAP", False).Tables("HDR").Rows)
    End Sub

    ''' <summary>
    ''' Runs once for each InlineData row, the vault movement and the vault income movement, each
    ''' named by its correlativo, create, read and mark methods.
    ''' </summary>
    <Theory>
    <InlineData("GetMovimientoBovedaCorrelativo", "CreateUpdate_MovimientoBoveda", "GetTablasMovimientoBovedaByCodigoConsolidado", "UpdateMovimientoBovedaEnviadoASAPConsolidado")>
    <InlineData("GetMovimientoBovedaCorrelativoIngresos", "CreateUpdate_MovimientoBovedaIngresos", "GetTablasMovimientoBovedaIngresosByCodigoConsolidado", "UpdateMovimientoBovedaIngresosEnviadoASAPConsolidado")>
    Public Sub UnMovimientoDeBovedaSeLeeParaLaCentralHastaQueSeEnvia(Correlativo As String, Crear As String, Leer As String, Marcar As String)
        Dim Numero As String = Servicio.Valor(Correlativo)
        ' Clone drops any rows read and keeps only the layout.
        Dim Mov As DataSet = Servicio.Tablas(Leer, "NroTransaccion", "-", "EnviadoASAP", False).Clone()
        Servicio.Fila(Mov.Tables(0), "NroTransaccion", Numero, "Monto", 70D)
        Servicio.Fila(Mov.Tables(1), "NroTransaccion", Numero, "NroLinea", 1, "Monto", 70D)
        Assert.Equal("SUCCESSFULL", Servicio.Valor(Crear, "datos", Mov))
        ' Before marking, the unsent read finds the one line.
        Assert.Single(Servicio.Tablas(Leer, "NroTransaccion", Numero, "EnviadoASAP", False).Tables("LINE").Rows)
        Assert.Equal("SUCCESSFULL", Servicio.Valor(Marcar, "NroTransaccion", Numero))
        ' After marking, the unsent read has no header, while the sent read still finds the line.
        Assert.Empty(Servicio.Tablas(Leer, "NroTransaccion", Numero, "EnviadoASAP", False).Tables("HDR").Rows)
        Assert.Single(Servicio.Tablas(Leer, "NroTransaccion", Numero, "EnviadoASAP", True).Tables("LINE").Rows)
    End Sub

    <Fact>
    Public Sub UnTrasladoConsolidadoSeLeeEnLaCentralYQuedaEnviadoASap()
        Dim Numero As String = Nuevo("KT")
        Dim Traslado As DataSet = Servicio.Tablas("GetTablasTrasladoBySucursalCons", "NDocumento", "-").Clone()
        ' The header names origin and destination warehouses and the branches K17 and K18.
        Servicio.Fila(Traslado.Tables(0), "NDocumento", Numero, "CodAlmOrigen", "KA1", "CodAlDestino", "KA2", "CodSucursalOrigen", "K17", "CodSucursalDestino", "K18")
        Servicio.Fila(Traslado.Tables(1), "NDocumento", Numero, "CodArticulo", "K-ART", "Cantidad", 3D)
        ' A line that fails leaves no header behind to be posted to SAP.
        Dim Rota As DataSet = Traslado.Copy()
        Rota.Tables(1).Columns.Remove("Cantidad")
        Assert.ThrowsAny(Of Exception)(Function() Servicio.Llamar("CreateUpdateTrasladosConsolidado", "Datos", Rota, "Ndocumento", Numero))
        ' The failed save leaves the number off the list of transfers still to send.
        Assert.DoesNotContain(Numero, Columna(Servicio.Tablas("GetTrasladosPorEnviarCons"), "NDocumento"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateTrasladosConsolidado", "Datos", Traslado, "Ndocumento", Numero))
        Assert.Contains(Numero, Columna(Servicio.Tablas("GetTrasladosPorEnviarCons"), "NDocumento"))
        Dim Leido As DataSet = Servicio.Tablas("GetTablasTrasladoBySucursalCons", "NDocumento", Numero)
        Assert.Equal("K18", Leido.Tables("HDR").Rows(0)("CodSucursalDestino"))
        Assert.Equal(3D, CDec(Leido.Tables("LINE").Rows(0)("Cantidad")))
        ' Marking the transfer sent removes it from that list.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateTrasladoSAPEnviadoCons", "NDocumento", Numero))
        Assert.DoesNotContain(Numero, Columna(Servicio.Tablas("GetTrasladosPorEnviarCons"), "NDocumento"))
    End Sub

    <Fact>
    Public Sub UnCierreXYaSincronizadoNoSeSobrescribe()
        Dim Numero As String = Nuevo("KX")
        ' The same X cut number is saved twice, first with a total of 9, then 99.
        For Each Total As Decimal In {9D, 99D}
            Dim Cierre As DataSet = Servicio.Tablas("GetCierreXStandAlone").Clone()
            Servicio.Fila(Cierre.Tables(0), "NcorteX", Numero, "CodCaja", "K5", "CodApertura", "KA", "Total", Total)
            Assert.Equal("SUCCESSFULL", Servicio.Valor("NORVALORCierreDeCajaXStandAlone", "DatosCierre", Cierre))
        Next
        Assert.Equal("true", Servicio.Valor("GetCierreXExisteStandAlone", "NcorteX", Numero, "Caja", "K5", "CodApertura", "KA"))
        ' The total read back is 9, so the second save left the first row as it was. Numero holds
        ' only letters and digits, so quoting it in the Select filter is enough.
        Assert.Equal(9D, CDec(Servicio.Tablas("GetCierreXStandAlone").Tables(0).Select("NcorteX = '" & Numero & "'")(0)("Total")))
    End Sub

    <Fact>
    Public Sub LaEntradaDeUnArticuloEnSapSumaAmbasTablasConSuUltimaFecha()
        Dim Articulo As String = Nuevo("KE")
        ' Rows go straight into the catalogue's IGN1 table, with @p0 for the article and @p1 for
        ' the date: 3 units in warehouse K1.
        Servicio.EnCatalogo("SAP", "INSERT INTO IGN1 (DocEntry, LineNum, ItemCode, Quantity, WhsCode, DocDate) VALUES (1, 0, @p0, 3, 'K1', @p1)", Articulo, New Date(2026, 12, 15))
        Dim Entrada As DataRow = Servicio.Tablas("GetConsultaEntradaPorAlmacenDataset", "ItemCode", Articulo, "Almacen", "K1").Tables(0).Rows(0)
        ' Quantity comes back as text with a comma decimal separator and six decimals, and the
        ' date as text with the day first.
        Assert.Equal("3,000000", Entrada("Quantity"))
        Assert.StartsWith("15/12/2026", CStr(Entrada("DocDate")))
    End Sub

End Class
