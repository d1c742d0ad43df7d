CREATE TABLE NORVALOR_TIPOEMBALAJE (
    Codigo NVARCHAR(50),
    NroId NVARCHAR(50),
    TipoEmbalaje NVARCHAR(100),
    Alto DECIMAL(18,4),
    Ancho DECIMAL(18,4),
    Largo DECIMAL(18,4),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    Disponible BIT
)
