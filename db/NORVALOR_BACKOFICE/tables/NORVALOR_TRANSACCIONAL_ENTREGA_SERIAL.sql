CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL (
    Documento NVARCHAR(50),
    CodArticulo NVARCHAR(50),
    Serial NVARCHAR(100),
    NumLineas INT,
    Fecha DATE,
    StatusDocumento NVARCHAR(250),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(250),
    Usuario NVARCHAR(250),
    Almacen NVARCHAR(250)
)
