CREATE TABLE NORVALOR_SAP_VENDEDOR (
    CodigoVendedor NVARCHAR(50),
    NombreVendedor NVARCHAR(100),
    Activo BIT,
    Usuario NVARCHAR(50),
    PorcComision DECIMAL(18,4)
)
