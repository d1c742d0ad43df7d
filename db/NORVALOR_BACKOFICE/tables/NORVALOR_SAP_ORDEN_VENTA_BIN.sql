CREATE TABLE NORVALOR_SAP_ORDEN_VENTA_BIN (
    DocEntry INT,
    DocBase INT,
    CodeBars NVARCHAR(50),
    AbsEntry INT,
    Quantity DECIMAL(18,4),
    Usuario NVARCHAR(50)
)
