CREATE TABLE NORVALOR_SALDODISPONIBLE_CONSOLIDADO (
    CodigoTipoCaja NVARCHAR(250),
    TipoCaja NVARCHAR(250),
    CodigoMoneda NVARCHAR(250),
    TipoMoneda NVARCHAR(250),
    MontoApertura DECIMAL(18,4),
    SaldoDisponible DECIMAL(18,4),
    FechaCreacion DATE,
    FechaModificacion DATE,
    usuario NVARCHAR(250),
    EnviadoASAP BIT,
    IDSucursal NVARCHAR(250),
    Sucursal NVARCHAR(250)
)
