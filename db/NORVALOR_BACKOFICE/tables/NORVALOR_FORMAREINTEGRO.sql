CREATE TABLE NORVALOR_FORMAREINTEGRO (
    CodFPago NVARCHAR(50),
    Descripcion NVARCHAR(100),
    Activo BIT,
    TipoFPago NVARCHAR(50),
    CuentaSAP NVARCHAR(50),
    PorcRetISLR DECIMAL(18,4),
    PorcDebBanc DECIMAL(18,4),
    CodCtaSAP NVARCHAR(50),
    TarjetaCredito NVARCHAR(50),
    IdFPagoSAP NVARCHAR(50)
)
