CREATE TABLE NORVALOR_AUDITORIA_TASACAMBIO (
    TipoTasaCambio NVARCHAR(50),
    Fecha DATE,
    FechaCreacion DATE,
    FechaModificacion DATE,
    Tasa DECIMAL(18,4),
    TasaAnterior DECIMAL(18,4),
    ID_Usuario NVARCHAR(50),
    Usuario NVARCHAR(100),
    Hora TIME
)
