CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGAHDR (
    Documento NVARCHAR(50),
    Fecha DATETIME,
    CodigoAlmacen NVARCHAR(50),
    Recibido BIT,
    EnviadoASAP BIT,
    Rechazado BIT,
    EnviadoConsolidado BIT,
    TipoDocumento NVARCHAR(250),
    StatusDocumento NVARCHAR(250),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(250),
    Usuario NVARCHAR(250)
)
