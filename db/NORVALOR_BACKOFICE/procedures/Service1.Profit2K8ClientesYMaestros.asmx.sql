CREATE PROCEDURE sp_NORVALOR_BANCO_INT_SelectAll AS
SELECT * FROM NORVALOR_SAP_BANCO_INT ORDER BY CodigoBanco
GO
CREATE PROCEDURE NORVALOR_GET_SAP_CAJA AS
SELECT * FROM NORVALOR_SAP_CAJA ORDER BY CodCaja
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateBancoInt @CodigoBanco NVARCHAR(100), @NombreBanco NVARCHAR(100), @CodigoPais NVARCHAR(100),
    @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(100) AS
UPDATE NORVALOR_SAP_BANCO_INT SET NombreBanco = @NombreBanco, CodigoPais = @CodigoPais, FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoBanco = @CodigoBanco;
INSERT INTO NORVALOR_SAP_BANCO_INT (CodigoBanco, NombreBanco, CodigoPais, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodigoBanco, @NombreBanco, @CodigoPais, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_BANCO_INT WHERE CodigoBanco = @CodigoBanco)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateCajaERP @CodCaja NVARCHAR(100), @NomCaja NVARCHAR(100), @Moneda NVARCHAR(100) AS
UPDATE NORVALOR_SAP_CAJA SET NomCaja = @NomCaja, Moneda = @Moneda
WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_SAP_CAJA (CodCaja, NomCaja, Moneda)
SELECT @CodCaja, @NomCaja, @Moneda
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateTarjeta @CodigoTarjeta NVARCHAR(100), @NombreTarjeta NVARCHAR(100), @CodigoPais NVARCHAR(100),
    @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(100),
    @CodigoMoneda NVARCHAR(100) AS
UPDATE NORVALOR_SAP_TARJETA SET NombreTarjeta = @NombreTarjeta, CodigoPais = @CodigoPais, FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario, CodigoMoneda = @CodigoMoneda
WHERE CodigoTarjeta = @CodigoTarjeta;
INSERT INTO NORVALOR_SAP_TARJETA (CodigoTarjeta, NombreTarjeta, CodigoPais, FechaCreacion, FechaModificacion, Usuario, CodigoMoneda)
SELECT @CodigoTarjeta, @NombreTarjeta, @CodigoPais, @FechaCreacion, @FechaModificacion, @Usuario,
    @CodigoMoneda
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_TARJETA WHERE CodigoTarjeta = @CodigoTarjeta)
GO
