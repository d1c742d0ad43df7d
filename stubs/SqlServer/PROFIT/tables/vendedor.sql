CREATE TABLE vendedor (
    co_ven NVARCHAR(30),
    ven_des NVARCHAR(100),
    condic NVARCHAR(30),
    comisionv DECIMAL(18,4)
)
