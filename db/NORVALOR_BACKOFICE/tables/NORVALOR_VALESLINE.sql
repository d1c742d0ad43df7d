CREATE TABLE NORVALOR_VALESLINE (
    NroVale NVARCHAR(100),
    CodTransaccion INT,
    NroLinea INT,
    Monto DECIMAL(18,4),
    TipoMoneda NVARCHAR(100),
    FechaTransaccion DATE,
    CodCtaSAP NVARCHAR(100),
    EnviadoASAP BIT,
    TasaUSD DECIMAL(18,4),
    TasaEUR DECIMAL(18,4),
    CodTipoMoneda NVARCHAR(100),
    CodBovedaPrincipal NVARCHAR(100),
    NomBovedaPrincipal NVARCHAR(100)
)
