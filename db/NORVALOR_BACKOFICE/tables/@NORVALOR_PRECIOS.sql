CREATE TABLE [@NORVALOR_PRECIOS] (
    Codigo NVARCHAR(50),
    ListaPrecio NVARCHAR(50),
    Sucursal NVARCHAR(50),
    Enviado BIT,
    Fecha DATETIME
)
