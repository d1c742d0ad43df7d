CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateCajasConsolidado @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @IDSucursal NVARCHAR(50),
    @Sucursal NVARCHAR(100) AS
UPDATE NORVALOR_CAJA_CONSOLIDADO SET NomCaja = @NomCaja, Sucursal = @Sucursal WHERE CodCaja = @CodCaja AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_CAJA_CONSOLIDADO (CodCaja, NomCaja, IDSucursal, Sucursal)
SELECT @CodCaja, @NomCaja, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA_CONSOLIDADO WHERE CodCaja = @CodCaja AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_UPDATE_FACTURAHDR_ErrorEnviadoCobrado @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Cobrada BIT,
    @EnviadoASAP BIT, @DocEntry INT, @CodClienteContado NVARCHAR(50), @Error NVARCHAR(250), @FechaModificacion DATETIME AS
UPDATE NORVALOR_FACTURAHDR SET Cobrada = @Cobrada, EnviadoASAP = @EnviadoASAP, DocEntry = @DocEntry,
    CodClienteContado = @CodClienteContado, Error = @Error, FechaModificacion = @FechaModificacion
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateStatusReposicion @Codigo NVARCHAR(50), @FechaReposicion DATE AS
UPDATE NORVALOR_REPOSICION SET Enviado = 1 WHERE Codigo = @Codigo AND FechaReposicion = @FechaReposicion
GO
CREATE PROCEDURE NORVALOR_UPDATE_NCREDITOHDR_DocEntryCodClienteContado @FacturaAfectada NVARCHAR(50), @CodCaja NVARCHAR(50),
    @DocEntry INT, @CodClienteContado NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOHDR SET DocEntry = @DocEntry, CodClienteContado = @CodClienteContado
WHERE FacturaAfectada = @FacturaAfectada AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UPDATE_NCREDITOHDR_ErrorEnviadoCobrado @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @EnviadoASAP BIT,
    @Error NVARCHAR(250), @FechaModificacion DATETIME AS
UPDATE NORVALOR_NCREDITOHDR SET EnviadoASAP = @EnviadoASAP, Error = @Error, FechaModificacion = @FechaModificacion
WHERE NumNota = @NumNota AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UPDATE_COBROSHDR_ErrorEnviado @NroCobro NVARCHAR(50), @CodCaja NVARCHAR(50), @EnviadoASAP BIT,
    @Error NVARCHAR(250), @FechaModificacion DATETIME AS
UPDATE NORVALOR_COBROSHDR SET EnviadoASAP = @EnviadoASAP, Error = @Error, FechaModificacion = @FechaModificacion
WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACIONES_UpdateNumDocConsPOS @NumDocConsPOS INT AS
UPDATE NORVALOR_PARAMETRIZACIONES SET NumDocConsPOS = @NumDocConsPOS
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACIONES_UpdateNumCobroConsPOS @NumCobroConsPOS INT AS
UPDATE NORVALOR_PARAMETRIZACIONES SET NumCobroConsPOS = @NumCobroConsPOS
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACIONES_UpdatePrecioDolar @TasaCambio DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_ARTICULO SET PrecioUsd = Precio * 1.0 / @TasaCambio WHERE @TasaCambio > 0;
UPDATE NORVALOR_SAP_PRECIOS SET PrecioUSD = PrecioBs * 1.0 / @TasaCambio WHERE @TasaCambio > 0
GO
CREATE PROCEDURE NORVALOR_UpdatePrecioDolarPlantilla @CodArticulo NVARCHAR(50), @PrecioUsd DECIMAL(18,4), @TasaCambio DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_ARTICULO SET PrecioUsd = @PrecioUsd, Precio = @PrecioUsd * @TasaCambio WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_GetNextNumFacturaenEspera @CodCaja NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT MAX(CAST(SUBSTRING(NumFactura, 2, 49) AS INT)) AS Numero FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND NumFactura LIKE 'E%' AND EnEspera = 1
GO
