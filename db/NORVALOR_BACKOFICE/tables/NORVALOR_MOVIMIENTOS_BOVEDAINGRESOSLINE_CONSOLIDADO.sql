CREATE TABLE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE_CONSOLIDADO (
    NroTransaccion NVARCHAR(250),
    NroLinea INT,
    FechaTransaccion DATETIME,
    Monto DECIMAL(18,4),
    TipoMoneda NVARCHAR(250),
    SucursalOrigen NVARCHAR(250),
    CodSucursalOrigen NVARCHAR(250),
    SucursalDestino NVARCHAR(250),
    CodSucursalDestino NVARCHAR(250),
    CodCtaSAP NVARCHAR(250),
    EnviadoASAP BIT,
    TasaUSD DECIMAL(18,4),
    TasaEUR DECIMAL(18,4),
    CodTipoMoneda NVARCHAR(250),
    IDSucursal NVARCHAR(250),
    Sucursal NVARCHAR(250)
)
