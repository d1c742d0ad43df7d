CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL_CONS (
    NrodocumentoSap NVARCHAR(250),
    NumLineas INT,
    Fecha DATE,
    CodArticulo NVARCHAR(250),
    Serial NVARCHAR(250),
    Enviada BIT,
    StatusDocumento NVARCHAR(250),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(250),
    Usuario NVARCHAR(250),
    Almacen NVARCHAR(250),
    IdSucursal NVARCHAR(250),
    sucursal NVARCHAR(250)
)
