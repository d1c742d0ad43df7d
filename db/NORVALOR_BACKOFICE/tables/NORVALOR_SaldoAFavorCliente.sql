CREATE TABLE NORVALOR_SaldoAFavorCliente (
    CodCliente NVARCHAR(50),
    MontoBs DECIMAL(18,4),
    MontoUSD DECIMAL(18,4)
)
