CREATE TABLE NORVALOR_NOTIFICACIONES_SMS (
    Nombre NVARCHAR(100),
    Telefono NVARCHAR(50),
    ClaveDescuentoMayorParametrizado BIT,
    PagoEnOM BIT,
    FacturacionconDescuento BIT,
    CambiodePrecio BIT,
    FacturacionenNegativo BIT,
    InicioSesionGerente BIT,
    FechaCreacion DATE,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
