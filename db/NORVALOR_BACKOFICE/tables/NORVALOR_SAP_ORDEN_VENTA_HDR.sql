CREATE TABLE NORVALOR_SAP_ORDEN_VENTA_HDR (
    DocEntry INT,
    DocBase INT,
    Usuario NVARCHAR(50),
    Fecha DATETIME,
    Enviar BIT
)
