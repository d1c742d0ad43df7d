CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGALINE (
    Documento NVARCHAR(50),
    NumLineas INT,
    CodArticulo NVARCHAR(50),
    Descripcion NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    CantidadContada DECIMAL(18,4),
    Diferencia DECIMAL(18,4),
    TipoDocumento NVARCHAR(50)
)
