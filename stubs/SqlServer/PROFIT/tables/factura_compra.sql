CREATE TABLE factura_compra (
    fact_num INT,
    fec_emis DATETIME
)
