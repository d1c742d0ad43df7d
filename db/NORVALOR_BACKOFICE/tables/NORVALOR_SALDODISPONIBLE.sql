CREATE TABLE NORVALOR_SALDODISPONIBLE (
    CodigoTipoCaja NVARCHAR(100),
    TipoCaja NVARCHAR(100),
    CodigoMoneda NVARCHAR(100),
    TipoMoneda NVARCHAR(100),
    MontoApertura DECIMAL(18,4),
    SaldoDisponible DECIMAL(18,4),
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(100),
    EnviadoASAP BIT,
    EnviadoConsolidado BIT
)
