CREATE TABLE NORVALOR_SaldoAFavorClienteHistorico (
    CodCliente NVARCHAR(50),
    NomCliente NVARCHAR(100),
    Fecha DATETIME,
    Hora TIME,
    NumDoc NVARCHAR(50),
    TipoDoc NVARCHAR(50),
    CodApertura NVARCHAR(50),
    CodCaja NVARCHAR(50),
    MontoAFavorUSD DECIMAL(18,4),
    SaldoUSD DECIMAL(18,4),
    SaldoUSDAnterior DECIMAL(18,4),
    Tasa DECIMAL(18,4)
)
