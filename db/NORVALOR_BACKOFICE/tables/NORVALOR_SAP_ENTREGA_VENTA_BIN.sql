CREATE TABLE NORVALOR_SAP_ENTREGA_VENTA_BIN (
    DocEntry INT,
    DocBase INT,
    CodeBars NVARCHAR(50),
    BoxNumber INT,
    AbsEntry INT,
    OpenQty DECIMAL(18,4),
    CountQty DECIMAL(18,4),
    Quantity DECIMAL(18,4)
)
