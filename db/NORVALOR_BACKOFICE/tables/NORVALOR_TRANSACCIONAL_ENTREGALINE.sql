CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGALINE (
    Documento NVARCHAR(50),
    NumLineas INT,
    CodArticulo NVARCHAR(50),
    Descripcion NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    CantidadContada DECIMAL(18,4),
    Diferencia DECIMAL(18,4),
    TipoDocumento NVARCHAR(50),
    Fecha DATE,
    Cantidad_Procesada DECIMAL(18,4),
    Cantidad_Devuelta DECIMAL(18,4),
    StatusDocumento NVARCHAR(250),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(250),
    Usuario NVARCHAR(250),
    Almacen NVARCHAR(250)
)
