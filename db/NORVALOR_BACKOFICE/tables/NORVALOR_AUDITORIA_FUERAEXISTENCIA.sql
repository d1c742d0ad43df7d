CREATE TABLE NORVALOR_AUDITORIA_FUERAEXISTENCIA (
    IdUsuario NVARCHAR(50),
    Sucursal NVARCHAR(100),
    NroDocumento NVARCHAR(50),
    CodBarra NVARCHAR(50),
    Descripcion NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    Existencia DECIMAL(18,4),
    Fecha DATETIME,
    AprobadoPor NVARCHAR(50),
    Modulo NVARCHAR(100),
    CodArticulo NVARCHAR(50)
)
