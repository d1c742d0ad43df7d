CREATE TABLE banco (
    co_ban NVARCHAR(30),
    des_ban NVARCHAR(100)
)
