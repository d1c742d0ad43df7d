CREATE TABLE factura (
    fact_num INT,
    saldo DECIMAL(18,4)
)
