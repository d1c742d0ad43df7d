CREATE PROCEDURE NORVALOR_UpdateSaldoAFavorClienteSuma @CodCliente NVARCHAR(50), @MontoBs DECIMAL(18,4), @MontoUSD DECIMAL(18,4) AS
UPDATE NORVALOR_SaldoAFavorCliente SET MontoBs = MontoBs + @MontoBs, MontoUSD = MontoUSD + @MontoUSD
WHERE CodCliente = @CodCliente;
INSERT INTO NORVALOR_SaldoAFavorCliente (CodCliente, MontoBs, MontoUSD)
SELECT @CodCliente, @MontoBs, @MontoUSD
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SaldoAFavorCliente WHERE CodCliente = @CodCliente)
GO
CREATE PROCEDURE NORVALOR_CreateORUpdate_SaldoAFavorClienteHistorico
    @CodCliente NVARCHAR(50), @NomCliente NVARCHAR(100), @Fecha DATETIME, @Hora TIME,
    @NumDoc NVARCHAR(50), @TipoDoc NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @MontoAFavorUSD DECIMAL(18,4), @SaldoUSD DECIMAL(18,4), @SaldoUSDAnterior DECIMAL(18,4),
    @Tasa DECIMAL(18,4) AS
UPDATE NORVALOR_SaldoAFavorClienteHistorico SET
    NomCliente = @NomCliente, Fecha = @Fecha, Hora = @Hora, CodApertura = @CodApertura,
    CodCaja = @CodCaja, MontoAFavorUSD = @MontoAFavorUSD, SaldoUSD = @SaldoUSD,
    SaldoUSDAnterior = @SaldoUSDAnterior, Tasa = @Tasa
WHERE CodCliente = @CodCliente AND NumDoc = @NumDoc AND TipoDoc = @TipoDoc;
INSERT INTO NORVALOR_SaldoAFavorClienteHistorico (
    CodCliente, NomCliente, Fecha, Hora, NumDoc, TipoDoc, CodApertura, CodCaja,
    MontoAFavorUSD, SaldoUSD, SaldoUSDAnterior, Tasa)
SELECT
    @CodCliente, @NomCliente, @Fecha, @Hora, @NumDoc, @TipoDoc, @CodApertura, @CodCaja,
    @MontoAFavorUSD, @SaldoUSD, @SaldoUSDAnterior, @Tasa
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SaldoAFavorClienteHistorico
    WHERE CodCliente = @CodCliente AND NumDoc = @NumDoc AND TipoDoc = @TipoDoc)
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllArticulos AS
SELECT * FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_COTIZACION @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @Codigo
GO
CREATE PROCEDURE NORVALOR_COTIZACIONHDR_SelectRow AS
SELECT * FROM NORVALOR_COTIZACIONHDR ORDER BY CodCaja, NumFactura
GO
CREATE PROCEDURE NORVALOR_COTIZACIONHDR_DELETE @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_COTIZACIONHDR WHERE NumFactura = @Codigo
GO
CREATE PROCEDURE NORVALOR_COTIZACION_IMPRIME @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONHDR WHERE NumFactura = @Codigo;
SELECT * FROM NORVALOR_COTIZACIONLINE WHERE NumFactura = @Codigo ORDER BY CodCaja, NumLineas
GO
CREATE PROCEDURE NORVALOR_COTIZACIONHDR_en_Espera_SelectAllNew @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONHDR
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND EnEspera = 1 AND Procesado = 0
ORDER BY NumFactura
GO
CREATE PROCEDURE NORVALOR_COTIZACIONLINE_SelectRow @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONLINE WHERE NumFactura = @NumFactura ORDER BY CodCaja, NumLineas
GO
CREATE PROCEDURE NORVALOR_COTIZACIONLINE_EnEspera_SelectRow @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_COTIZACION_SelectRowEspera @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONHDR WHERE NumFactura = @NumFactura;
SELECT * FROM NORVALOR_COTIZACIONLINE WHERE NumFactura = @NumFactura ORDER BY CodCaja, NumLineas;
SELECT CodImpuesto, PorcImpuesto, SUM(TotalLinea) AS BaseImponible, SUM(MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_COTIZACIONLINE WHERE NumFactura = @NumFactura
GROUP BY CodImpuesto, PorcImpuesto ORDER BY CodImpuesto
GO
CREATE PROCEDURE NORVALOR_COTIZACION_SelectRowEsperaNew @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONHDR
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas;
SELECT CodImpuesto, PorcImpuesto, SUM(TotalLinea) AS BaseImponible, SUM(MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GROUP BY CodImpuesto, PorcImpuesto ORDER BY CodImpuesto;
SELECT DISTINCT CodArticulo, Descripcion, CodBarra, ArtSerializado, ArtIMEI, ArtMedible, ArtUMVenta, ArtFactorUM
FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY CodArticulo;
SELECT CodCombo, CodArticulo, Cantidad FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND CodCombo <> ''
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_DELETE_COTIZACION_EnEspera @NumFactura NVARCHAR(50), @Rif NVARCHAR(50), @CodApertura NVARCHAR(50) AS
DELETE FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodApertura = @CodApertura AND CodCaja IN (SELECT CodCaja FROM NORVALOR_COTIZACIONHDR
    WHERE NumFactura = @NumFactura AND Rif = @Rif AND CodApertura = @CodApertura);
DELETE FROM NORVALOR_COTIZACIONHDR WHERE NumFactura = @NumFactura AND Rif = @Rif AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UPDATE_COTIZACION_EnEspera @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Rif NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_COTIZACIONHDR SET EnEspera = 0
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND Rif = @Rif AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UPDATE_COTIZACION_Procesada @NCotizacion NVARCHAR(50), @CodCaja NVARCHAR(50), @Rif NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_COTIZACIONHDR SET Procesado = 1
WHERE NumFactura = @NCotizacion AND CodCaja = @CodCaja AND Rif = @Rif AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_POSGetNextCotizacion @CodCaja NVARCHAR(50) AS
SELECT MAX(CorrelativoCotizacion) AS CorrelativoCotizacion FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaCotizacion @CodCaja NVARCHAR(50), @Correlativo NVARCHAR(50) AS
UPDATE NORVALOR_CAJA SET CorrelativoCotizacion = @Correlativo WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, CorrelativoCotizacion)
SELECT @CodCaja, @Correlativo
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_COTIZACIONHDR_COTIZACIONLINE_SelectRow @NroDoc NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONHDR
WHERE NumFactura = @NroDoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NroDoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_COTIZACIONLINE_DELETE @NroDoc NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
DELETE FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NroDoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
