CREATE TABLE caja (
    cod_caja NVARCHAR(30),
    descrip NVARCHAR(100),
    moneda NVARCHAR(30),
    saldo DECIMAL(18,4)
)
