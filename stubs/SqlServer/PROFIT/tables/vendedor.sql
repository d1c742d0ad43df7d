CREATE TABLE vendedor (
    co_ven NVARCHAR(30),
    ven_des NVARCHAR(100),
    condic BIT,
    comisionv DECIMAL(18,4)
)
