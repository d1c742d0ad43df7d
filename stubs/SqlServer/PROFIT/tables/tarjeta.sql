CREATE TABLE tarjeta (
    co_tar NVARCHAR(30),
    des_tar NVARCHAR(100)
)
