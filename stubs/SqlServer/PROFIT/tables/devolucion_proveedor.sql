CREATE TABLE devolucion_proveedor (
    fact_num INT,
    fec_emis DATETIME
)
