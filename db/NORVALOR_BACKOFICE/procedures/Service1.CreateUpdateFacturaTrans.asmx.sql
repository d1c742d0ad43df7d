CREATE PROCEDURE NORVALOR_INSERTAR_FACTURAHDR
    @NumFactura NVARCHAR(50), @NumTicketFiscal NVARCHAR(50), @FechaFactura DATETIME,
    @CodCliente NVARCHAR(50), @NomCliente NVARCHAR(100), @Direccion NVARCHAR(250),
    @CodigoVendedorSAP NVARCHAR(50), @NombreVendedorSAP NVARCHAR(100),
    @CodigoVendedorPOS NVARCHAR(50), @NombreVendedorPOS NVARCHAR(100), @SubTotal DECIMAL(18,4),
    @PorcDescuento DECIMAL(18,4), @MontoDescuento DECIMAL(18,4), @MontoImpuesto DECIMAL(18,4),
    @Exento DECIMAL(18,4), @Total DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4),
    @NCobro NVARCHAR(50), @Comentario NVARCHAR(250), @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100),
    @NCorteZ NVARCHAR(50), @SerieSAP NVARCHAR(50), @Rif NVARCHAR(50), @Telefono NVARCHAR(50),
    @Cobrada BIT, @EnEspera BIT, @EnviadoASAP BIT, @NumNotaCredito NVARCHAR(50),
    @Almacen NVARCHAR(50), @CodApertura NVARCHAR(50), @Orden INT, @CodigoMoneda NVARCHAR(50),
    @NumDocConsPOS INT, @DocEntry INT, @CodClienteContado NVARCHAR(50), @Error NVARCHAR(250),
    @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50),
    @Retencion DECIMAL(18,4), @Comprobante NVARCHAR(50), @Tasa DECIMAL(18,4), @CantDiasCredito INT,
    @FechaVencimiento DATETIME, @TipoFacturacion NVARCHAR(50), @Hora TIME, @TasaUSD DECIMAL(18,4),
    @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @MontoIGTF DECIMAL(18,4),
    @BaseIGTF DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @FacturaACredito BIT,
    @RefFactCredito NVARCHAR(50), @Anulado BIT, @Procesado BIT, @DocumentoBase NVARCHAR(50),
    @NCotizacion NVARCHAR(50), @TipoDescuento NVARCHAR(50), @NoFiscal BIT AS
UPDATE NORVALOR_FACTURAHDR SET
    NumTicketFiscal = @NumTicketFiscal, FechaFactura = @FechaFactura, CodCliente = @CodCliente,
    NomCliente = @NomCliente, Direccion = @Direccion, CodigoVendedorSAP = @CodigoVendedorSAP,
    NombreVendedorSAP = @NombreVendedorSAP, CodigoVendedorPOS = @CodigoVendedorPOS,
    NombreVendedorPOS = @NombreVendedorPOS, SubTotal = @SubTotal, PorcDescuento = @PorcDescuento,
    MontoDescuento = @MontoDescuento, MontoImpuesto = @MontoImpuesto, Exento = @Exento,
    Total = @Total, MontoSinAplicar = @MontoSinAplicar, NCobro = @NCobro, Comentario = @Comentario,
    NomCaja = @NomCaja, NCorteZ = @NCorteZ, SerieSAP = @SerieSAP, Rif = @Rif, Telefono = @Telefono,
    Cobrada = @Cobrada, EnEspera = @EnEspera, EnviadoASAP = @EnviadoASAP,
    NumNotaCredito = @NumNotaCredito, Almacen = @Almacen, CodApertura = @CodApertura,
    Orden = @Orden, CodigoMoneda = @CodigoMoneda, NumDocConsPOS = @NumDocConsPOS,
    DocEntry = @DocEntry, CodClienteContado = @CodClienteContado, Error = @Error,
    FechaCreacion = @FechaCreacion, FechaModificacion = @FechaModificacion, Usuario = @Usuario,
    Retencion = @Retencion, Comprobante = @Comprobante, Tasa = @Tasa,
    CantDiasCredito = @CantDiasCredito, FechaVencimiento = @FechaVencimiento,
    TipoFacturacion = @TipoFacturacion, Hora = @Hora, TasaUSD = @TasaUSD, TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP, MontoIGTF = @MontoIGTF, BaseIGTF = @BaseIGTF,
    MontoSinAplicarUSD = @MontoSinAplicarUSD, FacturaACredito = @FacturaACredito,
    RefFactCredito = @RefFactCredito, Anulado = @Anulado, Procesado = @Procesado,
    DocumentoBase = @DocumentoBase, NCotizacion = @NCotizacion, TipoDescuento = @TipoDescuento, NoFiscal = @NoFiscal
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja;
INSERT INTO NORVALOR_FACTURAHDR (
    NumFactura, NumTicketFiscal, FechaFactura, CodCliente, NomCliente, Direccion,
    CodigoVendedorSAP, NombreVendedorSAP, CodigoVendedorPOS, NombreVendedorPOS, SubTotal,
    PorcDescuento, MontoDescuento, MontoImpuesto, Exento, Total, MontoSinAplicar, NCobro,
    Comentario, CodCaja, NomCaja, NCorteZ, SerieSAP, Rif, Telefono, Cobrada, EnEspera, EnviadoASAP,
    NumNotaCredito, Almacen, CodApertura, Orden, CodigoMoneda, NumDocConsPOS, DocEntry,
    CodClienteContado, Error, FechaCreacion, FechaModificacion, Usuario, Retencion, Comprobante,
    Tasa, CantDiasCredito, FechaVencimiento, TipoFacturacion, Hora, TasaUSD, TasaEUR, TasaCOP,
    MontoIGTF, BaseIGTF, MontoSinAplicarUSD, FacturaACredito, RefFactCredito, Anulado, Procesado,
    DocumentoBase, NCotizacion, TipoDescuento, NoFiscal)
SELECT
    @NumFactura, @NumTicketFiscal, @FechaFactura, @CodCliente, @NomCliente, @Direccion,
    @CodigoVendedorSAP, @NombreVendedorSAP, @CodigoVendedorPOS, @NombreVendedorPOS, @SubTotal,
    @PorcDescuento, @MontoDescuento, @MontoImpuesto, @Exento, @Total, @MontoSinAplicar, @NCobro,
    @Comentario, @CodCaja, @NomCaja, @NCorteZ, @SerieSAP, @Rif, @Telefono, @Cobrada, @EnEspera,
    @EnviadoASAP, @NumNotaCredito, @Almacen, @CodApertura, @Orden, @CodigoMoneda, @NumDocConsPOS,
    @DocEntry, @CodClienteContado, @Error, @FechaCreacion, @FechaModificacion, @Usuario,
    @Retencion, @Comprobante, @Tasa, @CantDiasCredito, @FechaVencimiento, @TipoFacturacion, @Hora,
    @TasaUSD, @TasaEUR, @TasaCOP, @MontoIGTF, @BaseIGTF, @MontoSinAplicarUSD, @FacturaACredito,
    @RefFactCredito, @Anulado, @Procesado, @DocumentoBase, @NCotizacion, @TipoDescuento, @NoFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_FACTURALINE
    @NumFactura NVARCHAR(50), @NumLineas INT, @CodArticulo NVARCHAR(50),
    @Descripcion NVARCHAR(250), @Cantidad DECIMAL(18,4), @Precio DECIMAL(18,4),
    @PorcDescuento DECIMAL(18,4), @MontoDescuento DECIMAL(18,4), @TotalLinea DECIMAL(18,4),
    @Exento DECIMAL(18,4), @CodigoAlmacen NVARCHAR(50), @CodBarra NVARCHAR(50),
    @MontoImpuesto DECIMAL(18,4), @CodCaja NVARCHAR(50), @CodImpuesto NVARCHAR(50),
    @CodApertura NVARCHAR(50), @Orden INT, @PorcImpuesto DECIMAL(18,4), @Devolucion BIT,
    @NumNotaCredito NVARCHAR(50), @FechaFactura DATETIME, @CodTecnico INT,
    @NomTecnico NVARCHAR(100), @TipoFacturacion NVARCHAR(50), @PrecioUSD DECIMAL(18,4),
    @TotalLineaUSD DECIMAL(18,4), @IvaUSD DECIMAL(18,4), @DescuentoUSD DECIMAL(18,4),
    @Serial NVARCHAR(50), @Imei NVARCHAR(50), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4),
    @TasaCOP DECIMAL(18,4), @TienePromocion NVARCHAR(50), @CodPromocion NVARCHAR(50),
    @ModPromocion NVARCHAR(50), @PorcDescPro DECIMAL(18,4), @CantidadLlevar DECIMAL(18,4),
    @CantidadPagar DECIMAL(18,4), @CantidadMaximaExistencia DECIMAL(18,4), @CostoBs DECIMAL(18,4),
    @CostoUsd DECIMAL(18,4), @ArtSerializado BIT, @ArtIMEI BIT, @CodCombo NVARCHAR(50),
    @AutorizaDesc NVARCHAR(50), @AutorizaCambioPrecio NVARCHAR(50), @ArtMedible BIT,
    @ArtUMVenta NVARCHAR(50), @ArtFactorUM DECIMAL(18,4), @CodigoListaPrecio NVARCHAR(50),
    @CodVendedorPOS NVARCHAR(50), @NumFactFiscal NVARCHAR(50),
    @NoFiscal BIT, @AplicoDescuentoEspecial BIT, @PrecioUnt DECIMAL(18,4), @PrecioUntUSD DECIMAL(18,4),
    @CodListaArtAlt NVARCHAR(50), @TotalCantidadXUndMed DECIMAL(18,4),
    @Precio_UM DECIMAL(18,4) = 0, @PrecioUsd_UM DECIMAL(18,4) = 0, @PrecioUnt_UM DECIMAL(18,4) = 0,
    @PrecioUntUSD_UM DECIMAL(18,4) = 0 AS
UPDATE NORVALOR_FACTURALINE SET
    CodArticulo = @CodArticulo, Descripcion = @Descripcion, Cantidad = @Cantidad, Precio = @Precio,
    PorcDescuento = @PorcDescuento, MontoDescuento = @MontoDescuento, TotalLinea = @TotalLinea,
    Exento = @Exento, CodigoAlmacen = @CodigoAlmacen, CodBarra = @CodBarra,
    MontoImpuesto = @MontoImpuesto, CodImpuesto = @CodImpuesto, CodApertura = @CodApertura,
    Orden = @Orden, PorcImpuesto = @PorcImpuesto, Devolucion = @Devolucion,
    NumNotaCredito = @NumNotaCredito, FechaFactura = @FechaFactura, CodTecnico = @CodTecnico,
    NomTecnico = @NomTecnico, TipoFacturacion = @TipoFacturacion, PrecioUSD = @PrecioUSD,
    TotalLineaUSD = @TotalLineaUSD, IvaUSD = @IvaUSD, DescuentoUSD = @DescuentoUSD,
    Serial = @Serial, Imei = @Imei, TasaUSD = @TasaUSD, TasaEUR = @TasaEUR, TasaCOP = @TasaCOP,
    TienePromocion = @TienePromocion, CodPromocion = @CodPromocion, ModPromocion = @ModPromocion,
    PorcDescPro = @PorcDescPro, CantidadLlevar = @CantidadLlevar, CantidadPagar = @CantidadPagar,
    CantidadMaximaExistencia = @CantidadMaximaExistencia, CostoBs = @CostoBs, CostoUsd = @CostoUsd,
    ArtSerializado = @ArtSerializado, ArtIMEI = @ArtIMEI, CodCombo = @CodCombo,
    AutorizaDesc = @AutorizaDesc, AutorizaCambioPrecio = @AutorizaCambioPrecio,
    ArtMedible = @ArtMedible, ArtUMVenta = @ArtUMVenta, ArtFactorUM = @ArtFactorUM,
    CodigoListaPrecio = @CodigoListaPrecio, CodVendedorPOS = @CodVendedorPOS,
    NumFactFiscal = @NumFactFiscal, NoFiscal = @NoFiscal, AplicoDescuentoEspecial = @AplicoDescuentoEspecial,
    PrecioUnt = @PrecioUnt, PrecioUntUSD = @PrecioUntUSD, CodListaArtAlt = @CodListaArtAlt,
    TotalCantidadXUndMed = @TotalCantidadXUndMed, Precio_UM = @Precio_UM,
    PrecioUsd_UM = @PrecioUsd_UM, PrecioUnt_UM = @PrecioUnt_UM, PrecioUntUSD_UM = @PrecioUntUSD_UM
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND NumLineas = @NumLineas;
INSERT INTO NORVALOR_FACTURALINE (
    NumFactura, NumLineas, CodArticulo, Descripcion, Cantidad, Precio, PorcDescuento,
    MontoDescuento, TotalLinea, Exento, CodigoAlmacen, CodBarra, MontoImpuesto, CodCaja,
    CodImpuesto, CodApertura, Orden, PorcImpuesto, Devolucion, NumNotaCredito, FechaFactura,
    CodTecnico, NomTecnico, TipoFacturacion, PrecioUSD, TotalLineaUSD, IvaUSD, DescuentoUSD,
    Serial, Imei, TasaUSD, TasaEUR, TasaCOP, TienePromocion, CodPromocion, ModPromocion,
    PorcDescPro, CantidadLlevar, CantidadPagar, CantidadMaximaExistencia, CostoBs, CostoUsd,
    ArtSerializado, ArtIMEI, CodCombo, AutorizaDesc, AutorizaCambioPrecio, ArtMedible, ArtUMVenta,
    ArtFactorUM, CodigoListaPrecio, CodVendedorPOS, NumFactFiscal, NoFiscal, AplicoDescuentoEspecial,
    PrecioUnt, PrecioUntUSD, CodListaArtAlt, TotalCantidadXUndMed, Precio_UM, PrecioUsd_UM,
    PrecioUnt_UM, PrecioUntUSD_UM)
SELECT
    @NumFactura, @NumLineas, @CodArticulo, @Descripcion, @Cantidad, @Precio, @PorcDescuento,
    @MontoDescuento, @TotalLinea, @Exento, @CodigoAlmacen, @CodBarra, @MontoImpuesto, @CodCaja,
    @CodImpuesto, @CodApertura, @Orden, @PorcImpuesto, @Devolucion, @NumNotaCredito, @FechaFactura,
    @CodTecnico, @NomTecnico, @TipoFacturacion, @PrecioUSD, @TotalLineaUSD, @IvaUSD, @DescuentoUSD,
    @Serial, @Imei, @TasaUSD, @TasaEUR, @TasaCOP, @TienePromocion, @CodPromocion, @ModPromocion,
    @PorcDescPro, @CantidadLlevar, @CantidadPagar, @CantidadMaximaExistencia, @CostoBs, @CostoUsd,
    @ArtSerializado, @ArtIMEI, @CodCombo, @AutorizaDesc, @AutorizaCambioPrecio, @ArtMedible,
    @ArtUMVenta, @ArtFactorUM, @CodigoListaPrecio, @CodVendedorPOS, @NumFactFiscal, @NoFiscal,
    @AplicoDescuentoEspecial, @PrecioUnt, @PrecioUntUSD, @CodListaArtAlt, @TotalCantidadXUndMed,
    @Precio_UM, @PrecioUsd_UM, @PrecioUnt_UM, @PrecioUntUSD_UM
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND NumLineas = @NumLineas)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_FACTURAIMPUESTOS @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodImpuesto NVARCHAR(50),
    @PorcImpuesto DECIMAL(18,4), @MontoImpuesto DECIMAL(18,4) AS
UPDATE NORVALOR_FACTURAIMPUESTOS SET PorcImpuesto = @PorcImpuesto, MontoImpuesto = @MontoImpuesto
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodImpuesto = @CodImpuesto;
INSERT INTO NORVALOR_FACTURAIMPUESTOS (NumFactura, CodCaja, CodImpuesto, PorcImpuesto, MontoImpuesto)
SELECT @NumFactura, @CodCaja, @CodImpuesto, @PorcImpuesto, @MontoImpuesto
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURAIMPUESTOS WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodImpuesto = @CodImpuesto)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_FACTURACOBRO @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodCliente NVARCHAR(50),
    @Orden INT, @NCobro NVARCHAR(50), @DocEntry INT, @Total DECIMAL(18,4) AS
UPDATE NORVALOR_FACTURACOBRO SET CodCliente = @CodCliente, Orden = @Orden, NCobro = @NCobro, DocEntry = @DocEntry, Total = @Total
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja;
INSERT INTO NORVALOR_FACTURACOBRO (NumFactura, CodCaja, CodCliente, Orden, NCobro, DocEntry, Total)
SELECT @NumFactura, @CodCaja, @CodCliente, @Orden, @NCobro, @DocEntry, @Total
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURACOBRO WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja)
GO
