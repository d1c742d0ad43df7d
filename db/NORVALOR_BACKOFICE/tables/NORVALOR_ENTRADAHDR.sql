CREATE TABLE NORVALOR_ENTRADAHDR (
    Id_Transaccion NVARCHAR(50),
    Id_Proveedor NVARCHAR(50),
    NombreProvedor NVARCHAR(100),
    FechaModificacion DATE,
    FechaCreacion DATE,
    CodSucursal NVARCHAR(50),
    Sucursal NVARCHAR(100),
    Comentario NVARCHAR(250),
    Referencia NVARCHAR(100),
    Enviado BIT,
    Id_Orden NVARCHAR(50),
    TotalBs DECIMAL(18,4),
    TotalOM DECIMAL(18,4),
    Moneda NVARCHAR(50),
    Tasa DECIMAL(18,4),
    Anulado NVARCHAR(50)
)
