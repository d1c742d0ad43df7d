CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateMoneda @CodigoMoneda NVARCHAR(100), @DescripcionMoneda NVARCHAR(100), @FechaCreacion DATE,
    @FechaModificacion DATE, @Usuario NVARCHAR(100) AS
UPDATE NORVALOR_SAP_MONEDA SET DescripcionMoneda = @DescripcionMoneda, FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoMoneda = @CodigoMoneda;
INSERT INTO NORVALOR_SAP_MONEDA (CodigoMoneda, DescripcionMoneda, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodigoMoneda, @DescripcionMoneda, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_MONEDA WHERE CodigoMoneda = @CodigoMoneda)
GO
