CREATE TABLE NORVALOR_EMPRESA (
    Rif NVARCHAR(50),
    RazonSocial NVARCHAR(250),
    Direccion NVARCHAR(250),
    Telefono NVARCHAR(50),
    Telefono1 NVARCHAR(50),
    Correo NVARCHAR(100),
    PaginaWeb NVARCHAR(100),
    IGTF BIT,
    CodRetencion NVARCHAR(50),
    Estado INT
)
