CREATE TABLE NORVALOR_SAP_ALMACEN (
    CodigoAlmacen NVARCHAR(50),
    NombreAlmacen NVARCHAR(100),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    CodSucursal NVARCHAR(50)
)
