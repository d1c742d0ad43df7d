CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGALINE_CONS (
    NrodocumentoSap NVARCHAR(250),
    NumLineas INT,
    Fecha DATE,
    CodArticulo NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    Cantidad_Procesada DECIMAL(18,4),
    Cantidad_Devuelta DECIMAL(18,4),
    TipoDocumento NVARCHAR(250),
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
