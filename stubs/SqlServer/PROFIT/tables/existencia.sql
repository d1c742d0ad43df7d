CREATE TABLE existencia (
    co_art NVARCHAR(30),
    co_alma NVARCHAR(30),
    stock_act DECIMAL(18,4)
)
