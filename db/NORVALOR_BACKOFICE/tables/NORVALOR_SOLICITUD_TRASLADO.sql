CREATE TABLE NORVALOR_SOLICITUD_TRASLADO (
    IdSolicitud NVARCHAR(50),
    CodBarra NVARCHAR(50),
    CodArticulo NVARCHAR(50),
    NomArticulo NVARCHAR(100),
    Cantidad INT,
    SucOrigen NVARCHAR(50),
    SucDestino NVARCHAR(50),
    Fecha DATETIME,
    Enviado BIT
)
