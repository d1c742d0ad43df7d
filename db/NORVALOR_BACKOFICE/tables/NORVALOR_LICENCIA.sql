CREATE TABLE NORVALOR_LICENCIA (
    Rif NVARCHAR(50),
    Llave NVARCHAR(250),
    Sucursal NVARCHAR(100),
    Estatus BIT,
    FechaVencimiento DATE
)
