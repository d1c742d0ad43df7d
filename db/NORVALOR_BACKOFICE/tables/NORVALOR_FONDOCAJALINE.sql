CREATE TABLE NORVALOR_FONDOCAJALINE (
    NroFDC NVARCHAR(100),
    Numlinea INT,
    CodApertura NVARCHAR(100),
    CodCaja NVARCHAR(100),
    NomCaja NVARCHAR(100),
    Fecha DATE,
    TipoMoneda NVARCHAR(100),
    Monto DECIMAL(18,4),
    MontoBs DECIMAL(18,4),
    MontoUSD DECIMAL(18,4),
    CodVendedorPOS NVARCHAR(100),
    NomVendedorPOS NVARCHAR(100),
    TasaUsd DECIMAL(18,4),
    TasaEur DECIMAL(18,4),
    TasaCOP DECIMAL(18,4)
)
