CREATE TABLE NORVALOR_VALESLINE_CONSOLIDADO (
    NroVale NVARCHAR(250),
    CodTransaccion INT,
    NroLinea INT,
    FechaTransaccion DATETIME,
    Monto DECIMAL(18,4),
    TipoMoneda NVARCHAR(250),
    CodCtaSAP NVARCHAR(250),
    TasaUSD DECIMAL(18,4),
    TasaEUR DECIMAL(18,4),
    CodTipoMoneda NVARCHAR(250),
    CodBovedaPrincipal NVARCHAR(250),
    NomBovedaPrincipal NVARCHAR(250),
    IDSucursal NVARCHAR(250),
    Sucursal NVARCHAR(250)
)
