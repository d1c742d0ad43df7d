CREATE TABLE NORVALOR_TRANSACCIONALLINE (
    NrodocumentoSap NVARCHAR(50),
    NumLineas INT,
    Fecha DATE,
    CodArticulo NVARCHAR(50),
    Cantidad DECIMAL(18,4),
    Cantidad_Procesada DECIMAL(18,4),
    Cantidad_Devuelta DECIMAL(18,4),
    TipoDocumento NVARCHAR(50),
    Enviada BIT,
    StatusDocumento NVARCHAR(50),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(50),
    Usuario NVARCHAR(50),
    Almacen NVARCHAR(50)
)
