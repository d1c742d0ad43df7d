CREATE TABLE NORVALOR_APERTURACAJA_EGRESO (
    Codigo NVARCHAR(100),
    TipoCaja NVARCHAR(100),
    Fecha NVARCHAR(100),
    MontoApertura DECIMAL(18,4),
    SaldoAnterior DECIMAL(18,4),
    TotalApertura DECIMAL(18,4),
    Estatus BIT,
    CodigoTipoCaja NVARCHAR(100),
    Fecha_Creacion DATETIME,
    Fecha_Modificacion DATETIME,
    Usuario NVARCHAR(100),
    SaldoTotal DECIMAL(18,4),
    Debitos DECIMAL(18,4),
    Estatus1 BIT,
    Transferencia DECIMAL(18,4),
    Transferido DECIMAL(18,4)
)
