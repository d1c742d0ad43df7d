CREATE TABLE devolucion_proveedor_reng (
    fact_num INT,
    reng_num INT,
    co_art NVARCHAR(30),
    co_alma NVARCHAR(30),
    total_art DECIMAL(18,4),
    sincronizado BIT
)
