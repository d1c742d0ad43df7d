CREATE TABLE NORVALOR_SAP_FORMAPAGO (
    CodPago NVARCHAR(50),
    Descripcion NVARCHAR(100),
    MediosPago NVARCHAR(50),
    ClasePago NVARCHAR(50),
    Banco NVARCHAR(50),
    Sucursal NVARCHAR(50),
    Cuenta NVARCHAR(50),
    Activo NVARCHAR(50),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
