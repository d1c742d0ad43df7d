CREATE TABLE NORVALOR_PARAMETRIZACION_SERIALES_OM (
    CodMoneda NVARCHAR(50),
    TipoMoneda NVARCHAR(50),
    ValorMoneda DECIMAL(18,4),
    SerialSolicitado BIT,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
