CREATE TABLE NORVALOR_CONTENEDORDESGLOSE (
    Codigo NVARCHAR(50),
    NroSerial NVARCHAR(50),
    Nombre NVARCHAR(100),
    Alto DECIMAL(18,4),
    Ancho DECIMAL(18,4),
    Largo DECIMAL(18,4),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    Disponible BIT
)
