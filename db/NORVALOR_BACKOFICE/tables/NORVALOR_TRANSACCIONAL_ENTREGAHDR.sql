CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGAHDR (
    Documento NVARCHAR(50),
    Fecha DATETIME,
    CodigoAlmacen NVARCHAR(50),
    Recibido BIT,
    EnviadoASAP BIT,
    Rechazado BIT
)
