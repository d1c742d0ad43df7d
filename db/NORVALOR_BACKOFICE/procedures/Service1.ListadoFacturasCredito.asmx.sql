CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectINFORMETodas @FechaInicio DATETIME, @FechaFin DATETIME, @Sucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @Sucursal)
ORDER BY CodCaja, FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectINFORMECredito @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND FacturaACredito = 1 AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectINFORMECredito_New @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND FacturaACredito = 1 AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectINFORMECreditoTodas @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE FacturaACredito = 1 AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0
ORDER BY CodCaja, FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectINFORMECreditoTodas_New @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE FacturaACredito = 1 AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0
ORDER BY CodCaja, FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectEliminacionFacturaEnEspera @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE EnEspera = 1 AND ISNULL(EsperaPermanente, 0) = 0 AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin
ORDER BY CodCaja, NumFactura
GO
