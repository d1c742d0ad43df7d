CREATE TABLE NORVALOR_PROVEEDOR (
    Id_Proveedor NVARCHAR(50),
    NombreProveedor NVARCHAR(100),
    Rif NVARCHAR(50),
    Telefono NVARCHAR(50),
    Correo NVARCHAR(100),
    Direccion NVARCHAR(250)
)
