CREATE TABLE NORVALOR_ARQUEOCAJA_EGRESOS (
    CodApertura NVARCHAR(100),
    CodCaja NVARCHAR(100),
    CodigoVendedorPOS NVARCHAR(100),
    Orden INT,
    CodEgreso INT,
    CodTipoEgreso NVARCHAR(100),
    TipoEgreso NVARCHAR(100),
    Monto DECIMAL(18,4),
    Id_Usuario NVARCHAR(100),
    NombreUsuario NVARCHAR(100),
    Comentario NVARCHAR(250)
)
