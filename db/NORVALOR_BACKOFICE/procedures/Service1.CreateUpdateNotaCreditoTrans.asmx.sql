CREATE PROCEDURE NORVALOR_INSERTAR_NCREDITOHDR @NumNota NVARCHAR(50), @NumTicketFiscal NVARCHAR(50), @FechaNota DATE,
    @CodCliente NVARCHAR(50), @NomCliente NVARCHAR(100), @Direccion NVARCHAR(250), @CodigoVendedorSAP NVARCHAR(50),
    @NombreVendedorSAP NVARCHAR(100), @CodigoVendedorPOS NVARCHAR(50), @NombreVendedorPOS NVARCHAR(100),
    @SubTotal DECIMAL(18,4), @PorcDescuento DECIMAL(18,4), @MontoDescuento DECIMAL(18,4), @MontoImpuesto DECIMAL(18,4),
    @Exento DECIMAL(18,4), @Total DECIMAL(18,4), @Comentario NVARCHAR(250), @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100),
    @NCorteZ NVARCHAR(50), @SerieSAP NVARCHAR(50), @Rif NVARCHAR(50), @Telefono NVARCHAR(50), @EnviadoASAP BIT,
    @FacturaAfectada NVARCHAR(50), @FechaFactura DATE, @CodApertura NVARCHAR(50), @Orden INT, @CodigoMoneda NVARCHAR(50),
    @NumDocConsPOS INT, @DocEntry INT, @CodClienteContado NVARCHAR(50), @Error NVARCHAR(250), @FechaCreacion DATE,
    @FechaModificacion DATE, @Usuario NVARCHAR(50), @Devuelto BIT, @Aplicado BIT, @Hora TIME, @TasaUSD DECIMAL(18,4),
    @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @TasaUSDFact DECIMAL(18,4), @TasaEURFact DECIMAL(18,4),
    @TasaCOPFact DECIMAL(18,4), @MontoIGTF DECIMAL(18,4), @CodCajaFactAfectada NVARCHAR(50),
    @CodAperturaFactAfectada NVARCHAR(50), @FormadePagoIGTF NVARCHAR(100), @TipoCobroIGTF NVARCHAR(50),
    @CodFPagoIGTF NVARCHAR(50), @CuentaSAPIGTF NVARCHAR(50), @TipoNotaCredito NVARCHAR(50), @TotalUSD DECIMAL(18,4),
    @Motivo NVARCHAR(250), @Aplicable BIT, @DocumentoBase NVARCHAR(50), @MontoAplicable DECIMAL(18,4),
    @MontoAplicableUSD DECIMAL(18,4), @NumFactFiscalAfectada NVARCHAR(50), @SerialImpresoraFiscalAfectada NVARCHAR(50),
    @NoFiscal BIT, @Retencion DECIMAL(18,4), @PorcRetencion DECIMAL(18,4) AS
INSERT INTO NORVALOR_NCREDITOHDR (NumNota, NumTicketFiscal, FechaNota, CodCliente, NomCliente, Direccion, CodigoVendedorSAP,
    NombreVendedorSAP, CodigoVendedorPOS, NombreVendedorPOS, SubTotal, PorcDescuento, MontoDescuento, MontoImpuesto, Exento, Total,
    Comentario, CodCaja, NomCaja, NCorteZ, SerieSAP, Rif, Telefono, EnviadoASAP, FacturaAfectada, FechaFactura, CodApertura, Orden,
    CodigoMoneda, NumDocConsPOS, DocEntry, CodClienteContado, Error, FechaCreacion, FechaModificacion, Usuario, Devuelto, Aplicado,
    Hora, TasaUSD, TasaEUR, TasaCOP, TasaUSDFact, TasaEURFact, TasaCOPFact, MontoIGTF, CodCajaFactAfectada,
    CodAperturaFactAfectada, FormadePagoIGTF, TipoCobroIGTF, CodFPagoIGTF, CuentaSAPIGTF, TipoNotaCredito, TotalUSD, Motivo,
    Aplicable, DocumentoBase, MontoAplicable, MontoAplicableUSD, NumFactFiscalAfectada, SerialImpresoraFiscalAfectada, NoFiscal,
    Retencion, PorcRetencion)
VALUES (@NumNota, @NumTicketFiscal, @FechaNota, @CodCliente, @NomCliente, @Direccion, @CodigoVendedorSAP,
    @NombreVendedorSAP, @CodigoVendedorPOS, @NombreVendedorPOS, @SubTotal, @PorcDescuento, @MontoDescuento, @MontoImpuesto, @Exento,
    @Total, @Comentario, @CodCaja, @NomCaja, @NCorteZ, @SerieSAP, @Rif, @Telefono, @EnviadoASAP, @FacturaAfectada, @FechaFactura,
    @CodApertura, @Orden, @CodigoMoneda, @NumDocConsPOS, @DocEntry, @CodClienteContado, @Error, @FechaCreacion, @FechaModificacion,
    @Usuario, @Devuelto, @Aplicado, @Hora, @TasaUSD, @TasaEUR, @TasaCOP, @TasaUSDFact, @TasaEURFact, @TasaCOPFact, @MontoIGTF,
    @CodCajaFactAfectada, @CodAperturaFactAfectada, @FormadePagoIGTF, @TipoCobroIGTF, @CodFPagoIGTF, @CuentaSAPIGTF,
    @TipoNotaCredito, @TotalUSD, @Motivo, @Aplicable, @DocumentoBase, @MontoAplicable, @MontoAplicableUSD, @NumFactFiscalAfectada,
    @SerialImpresoraFiscalAfectada, @NoFiscal, @Retencion, @PorcRetencion)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_NCREDITOLINE @NumNota NVARCHAR(50), @NumLineas INT, @CodArticulo NVARCHAR(50),
    @Descripcion NVARCHAR(250), @Cantidad DECIMAL(18,4), @Precio DECIMAL(18,4), @PorcDescuento DECIMAL(18,4),
    @MontoDescuento DECIMAL(18,4), @TotalLinea DECIMAL(18,4), @Exento DECIMAL(18,4), @CodigoAlmacen NVARCHAR(50),
    @CodBarra NVARCHAR(50), @MontoImpuesto DECIMAL(18,4), @CodCaja NVARCHAR(50), @CodImpuesto NVARCHAR(50), @Orden NVARCHAR(50),
    @PorcImpuesto DECIMAL(18,4), @FechaNota DATETIME, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4),
    @TasaUSDFact DECIMAL(18,4), @TasaEURFact DECIMAL(18,4), @TasaCOPFact DECIMAL(18,4), @CodCajaFactAfectada NVARCHAR(50),
    @CodAperturaFactAfectada NVARCHAR(50), @PrecioUSD DECIMAL(18,4), @TipoNotaCredito NVARCHAR(50), @Serial NVARCHAR(50),
    @Imei NVARCHAR(50), @ArtSerializado BIT, @ArtIMEI BIT, @CodCombo NVARCHAR(50), @TienePromocion NVARCHAR(50),
    @CodPromocion NVARCHAR(50), @ModPromocion NVARCHAR(50), @PorcDescPro DECIMAL(18,4), @CantidadLlevar DECIMAL(18,4),
    @CantidadPagar DECIMAL(18,4), @CantidadMaximaExistencia DECIMAL(18,4), @CostoBs DECIMAL(18,4), @CostoUsd DECIMAL(18,4),
    @NumLineaFacturaAfectada INT, @ArtMedible BIT, @ArtUMVenta NVARCHAR(50), @ArtFactorUM DECIMAL(18,4),
    @NumNCFiscal NVARCHAR(50), @CodigoListaPrecio NVARCHAR(50), @NoFiscal BIT, @AplicoDescuentoEspecial BIT,
    @PrecioUnt DECIMAL(18,4), @PrecioUntUSD DECIMAL(18,4), @CodListaArtAlt NVARCHAR(50), @TotalCantidadXUndMed DECIMAL(18,4),
    @Precio_UM DECIMAL(18,4), @PrecioUsd_UM DECIMAL(18,4), @PrecioUnt_UM DECIMAL(18,4), @PrecioUntUSD_UM DECIMAL(18,4) AS
INSERT INTO NORVALOR_NCREDITOLINE (NumNota, NumLineas, CodArticulo, Descripcion, Cantidad, Precio, PorcDescuento, MontoDescuento,
    TotalLinea, Exento, CodigoAlmacen, CodBarra, MontoImpuesto, CodCaja, CodImpuesto, Orden, PorcImpuesto, FechaNota, TasaUSD,
    TasaEUR, TasaCOP, TasaUSDFact, TasaEURFact, TasaCOPFact, CodCajaFactAfectada, CodAperturaFactAfectada, PrecioUSD,
    TipoNotaCredito, Serial, Imei, ArtSerializado, ArtIMEI, CodCombo, TienePromocion, CodPromocion, ModPromocion, PorcDescPro,
    CantidadLlevar, CantidadPagar, CantidadMaximaExistencia, CostoBs, CostoUsd, NumLineaFacturaAfectada, ArtMedible, ArtUMVenta,
    ArtFactorUM, NumNCFiscal, CodigoListaPrecio, NoFiscal, AplicoDescuentoEspecial, PrecioUnt, PrecioUntUSD, CodListaArtAlt,
    TotalCantidadXUndMed, Precio_UM, PrecioUsd_UM, PrecioUnt_UM, PrecioUntUSD_UM)
VALUES (@NumNota, @NumLineas, @CodArticulo, @Descripcion, @Cantidad, @Precio, @PorcDescuento, @MontoDescuento,
    @TotalLinea, @Exento, @CodigoAlmacen, @CodBarra, @MontoImpuesto, @CodCaja, @CodImpuesto, @Orden, @PorcImpuesto, @FechaNota,
    @TasaUSD, @TasaEUR, @TasaCOP, @TasaUSDFact, @TasaEURFact, @TasaCOPFact, @CodCajaFactAfectada, @CodAperturaFactAfectada,
    @PrecioUSD, @TipoNotaCredito, @Serial, @Imei, @ArtSerializado, @ArtIMEI, @CodCombo, @TienePromocion, @CodPromocion,
    @ModPromocion, @PorcDescPro, @CantidadLlevar, @CantidadPagar, @CantidadMaximaExistencia, @CostoBs, @CostoUsd,
    @NumLineaFacturaAfectada, @ArtMedible, @ArtUMVenta, @ArtFactorUM, @NumNCFiscal, @CodigoListaPrecio, @NoFiscal,
    @AplicoDescuentoEspecial, @PrecioUnt, @PrecioUntUSD, @CodListaArtAlt, @TotalCantidadXUndMed, @Precio_UM, @PrecioUsd_UM,
    @PrecioUnt_UM, @PrecioUntUSD_UM)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_AUDITORIA @ObjType NVARCHAR(50), @DocNum NVARCHAR(50), @DocDate DATETIME,
    @ItemCode NVARCHAR(50), @Dscription NVARCHAR(250), @Inqty DECIMAL(18,4), @Ouqty DECIMAL(18,4), @Balance DECIMAL(18,4),
    @WhsCode NVARCHAR(50), @Bplid NVARCHAR(50), @BplName NVARCHAR(100), @ItmsGrpNam NVARCHAR(100), @Hora INT,
    @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @TipoDoc NVARCHAR(50), @NumLine INT, @NumDocFiscal NVARCHAR(50),
    @WhsCodeHome NVARCHAR(50), @WhsCodeDest NVARCHAR(50), @Comments NVARCHAR(250) AS
INSERT INTO NORVALOR_AUDITORIA_STOCK (ObjType, DocNum, DocDate, ItemCode, Dscription, Inqty, Ouqty, Balance, WhsCode, BplId,
    BplName, ItmsGrpNam, Hora, CodCaja, CodApertura, TipoDoc, NumLine, NumDocFiscal, WhsCodeHome, WhsCodeDest, Comments)
VALUES (@ObjType, @DocNum, @DocDate, @ItemCode, @Dscription, @Inqty, @Ouqty, @Balance, @WhsCode, @Bplid,
    @BplName, @ItmsGrpNam, @Hora, @CodCaja, @CodApertura, @TipoDoc, @NumLine, @NumDocFiscal, @WhsCodeHome, @WhsCodeDest, @Comments)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_NCREDITOIMPUESTOS @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodImpuesto NVARCHAR(50),
    @PorcImpuesto DECIMAL(18,4), @MontoImpuesto DECIMAL(18,4) AS
INSERT INTO NORVALOR_NCREDITOIMPUESTOS (NumNota, CodCaja, CodImpuesto, PorcImpuesto, MontoImpuesto)
VALUES (@NumNota, @CodCaja, @CodImpuesto, @PorcImpuesto, @MontoImpuesto)
GO
CREATE PROCEDURE NORVALOR_UPDATE_FACTURALINE_NCREDITO @NumFactura NVARCHAR(50), @NumLineas INT, @CodArticulo NVARCHAR(50),
    @NumNotaCredito NVARCHAR(50), @Devolucion BIT AS
UPDATE NORVALOR_FACTURALINE SET NumNotaCredito = @NumNotaCredito, Devolucion = @Devolucion
WHERE NumFactura = @NumFactura AND NumLineas = @NumLineas AND CodArticulo = @CodArticulo
GO
