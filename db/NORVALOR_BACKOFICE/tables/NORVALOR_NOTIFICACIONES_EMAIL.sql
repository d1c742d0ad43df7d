CREATE TABLE NORVALOR_NOTIFICACIONES_EMAIL (
    Nombre NVARCHAR(100),
    Email NVARCHAR(100),
    ClaveDescuentoMayorParametrizado BIT,
    SolicitudReposicionStock BIT,
    SolicitudTransferenciaStock BIT,
    ModificacionsdeTasaCambio BIT,
    FechaCreacion DATE,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
