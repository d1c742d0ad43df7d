CREATE TABLE [@NORVALOR_ARTICULOS] (
    Codigo NVARCHAR(50),
    Sucursal NVARCHAR(50),
    Enviado BIT,
    Fecha DATETIME
)
