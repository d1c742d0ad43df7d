CREATE TABLE NORVALOR_FORMAPAGO (
    CodFPago NVARCHAR(50),
    Descripcion NVARCHAR(100),
    Activo BIT,
    TipoFPago NVARCHAR(50),
    CuentaSAP NVARCHAR(50),
    PorcRetISLR DECIMAL(18,4),
    PorcDebBanc DECIMAL(18,4),
    CodCtaSAP NVARCHAR(50),
    TarjetaCredito NVARCHAR(50),
    IdFPagoSAP NVARCHAR(50),
    CodigoBanco NVARCHAR(50),
    CodigoTarjeta NVARCHAR(50),
    CodigoCuentaBancaria NVARCHAR(50),
    CodigoCajaERP NVARCHAR(50),
    FormaPagoERP NVARCHAR(50)
)
