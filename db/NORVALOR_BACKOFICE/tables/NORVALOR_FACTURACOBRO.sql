CREATE TABLE NORVALOR_FACTURACOBRO (
    NumFactura NVARCHAR(50),
    CodCaja NVARCHAR(50),
    CodCliente NVARCHAR(50),
    Orden INT,
    NCobro NVARCHAR(50),
    DocEntry INT,
    Total DECIMAL(18,4)
)
