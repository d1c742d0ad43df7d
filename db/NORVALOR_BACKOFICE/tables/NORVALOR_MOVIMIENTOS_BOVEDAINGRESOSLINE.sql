CREATE TABLE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE (
    NroTransaccion NVARCHAR(100),
    NroLinea INT,
    Monto DECIMAL(18,4),
    TipoMoneda NVARCHAR(100),
    FechaTransaccion DATE,
    CodSucursalDestino NVARCHAR(100),
    SucursalDestino NVARCHAR(100),
    CodSucursalOrigen NVARCHAR(100),
    SucursalOrigen NVARCHAR(100),
    CodCtaSAP NVARCHAR(100),
    TasaUSD DECIMAL(18,4),
    TasaEUR DECIMAL(18,4),
    TasaCOP DECIMAL(18,4),
    CodTipoMoneda NVARCHAR(100)
)
