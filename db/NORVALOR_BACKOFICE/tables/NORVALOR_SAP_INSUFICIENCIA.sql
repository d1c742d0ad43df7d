CREATE TABLE NORVALOR_SAP_INSUFICIENCIA (
    IdSucursal NVARCHAR(50),
    Sucursal NVARCHAR(100),
    Almacen NVARCHAR(50),
    Articulo NVARCHAR(50),
    Descripcion NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    Existencia DECIMAL(18,4),
    Diferencia DECIMAL(18,4),
    Fecha DATE
)
