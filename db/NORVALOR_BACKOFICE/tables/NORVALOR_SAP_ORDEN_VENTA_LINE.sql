CREATE TABLE NORVALOR_SAP_ORDEN_VENTA_LINE (
    DocEntry INT,
    DocBase INT,
    CodeBars NVARCHAR(50),
    Quantity DECIMAL(18,4),
    Usuario NVARCHAR(50)
)
