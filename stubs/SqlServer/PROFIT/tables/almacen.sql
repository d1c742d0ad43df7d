CREATE TABLE almacen (
    co_sub NVARCHAR(30),
    des_sub NVARCHAR(100)
)
