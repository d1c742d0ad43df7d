CREATE PROCEDURE NORVALOR_POS_InsertOrUpdatePlandeCuenta @CodigoCuenta NVARCHAR(50), @DescripcionCuenta NVARCHAR(100),
    @TarjetaCredito NVARCHAR(50), @IdFPagoSAP NVARCHAR(50),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_PLANDECUENTA SET DescripcionCuenta = @DescripcionCuenta, TarjetaCredito = @TarjetaCredito, IdFPagoSAP = @IdFPagoSAP,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoCuenta = @CodigoCuenta;
INSERT INTO NORVALOR_SAP_PLANDECUENTA (CodigoCuenta, DescripcionCuenta, TarjetaCredito, IdFPagoSAP, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodigoCuenta, @DescripcionCuenta, @TarjetaCredito, @IdFPagoSAP, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PLANDECUENTA WHERE CodigoCuenta = @CodigoCuenta)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateSeries @CodigoSerie NVARCHAR(50), @Serie NVARCHAR(50), @DescripcionSerie NVARCHAR(100),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_SERIE SET DescripcionSerie = @DescripcionSerie, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoSerie = @CodigoSerie AND Serie = @Serie;
INSERT INTO NORVALOR_SAP_SERIE (CodigoSerie, Serie, DescripcionSerie, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodigoSerie, @Serie, @DescripcionSerie, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_SERIE WHERE CodigoSerie = @CodigoSerie AND Serie = @Serie)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateRetenciones @Codigo NVARCHAR(50), @Nombre NVARCHAR(100), @Tasa DECIMAL(18,4),
    @Tipo NVARCHAR(50), @Cuenta NVARCHAR(50) AS
UPDATE NORVALOR_SAPRETENCIONES SET Nombre = @Nombre, Tasa = @Tasa, Tipo = @Tipo, Cuenta = @Cuenta WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_SAPRETENCIONES (Codigo, Nombre, Tasa, Tipo, Cuenta)
SELECT @Codigo, @Nombre, @Tasa, @Tipo, @Cuenta
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAPRETENCIONES WHERE Codigo = @Codigo)
GO
