CREATE TABLE NORVALOR_REPOSICION (
    Codigo NVARCHAR(50),
    CodigoBarra NVARCHAR(50),
    Descripcion NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    CantDias DECIMAL(18,4),
    Enviado BIT,
    FechaReposicion DATE,
    Usuario NVARCHAR(50)
)
