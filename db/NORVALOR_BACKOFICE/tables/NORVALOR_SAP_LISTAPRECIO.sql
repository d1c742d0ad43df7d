CREATE TABLE NORVALOR_SAP_LISTAPRECIO (
    CodigoListaPrecio NVARCHAR(50),
    NombreListaPrecio NVARCHAR(100),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    CodListaBase NVARCHAR(50),
    Factor DECIMAL(18,4),
    CodMonedaPrimaria NVARCHAR(50),
    Bloqueado BIT,
    PermiteVenta BIT
)
