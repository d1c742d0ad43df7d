CREATE TABLE traslado_reng (
    tras_num INT,
    reng_num INT,
    co_art NVARCHAR(30),
    total_art DECIMAL(18,4)
)
