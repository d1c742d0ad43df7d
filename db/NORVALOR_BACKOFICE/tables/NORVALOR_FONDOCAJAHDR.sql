CREATE TABLE NORVALOR_FONDOCAJAHDR (
    NroFDC NVARCHAR(100),
    CodApertura NVARCHAR(100),
    CodCaja NVARCHAR(100),
    NomCaja NVARCHAR(100),
    Fecha DATE,
    MontoApertura DECIMAL(18,4),
    MontoAperturaUSD DECIMAL(18,4),
    SaldoFDC DECIMAL(18,4),
    SaldoFDCUSD DECIMAL(18,4),
    CodVendedorPOS NVARCHAR(100),
    NomVendedorPOS NVARCHAR(100),
    CodigoSerieCaja NVARCHAR(100),
    FechaHora DATETIME
)
