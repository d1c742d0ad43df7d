CREATE TABLE moneda (
    co_mone NVARCHAR(30),
    mone_des NVARCHAR(100)
)
