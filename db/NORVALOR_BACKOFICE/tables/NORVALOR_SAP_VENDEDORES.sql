CREATE TABLE NORVALOR_SAP_VENDEDORES (
    CodVendedor NVARCHAR(50),
    NomVendedor NVARCHAR(100),
    Comision DECIMAL(18,4),
    Telefono NVARCHAR(50),
    Telefono1 NVARCHAR(50),
    Correo NVARCHAR(100),
    GrupoComision INT,
    Activo NVARCHAR(50),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
