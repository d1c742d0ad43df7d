CREATE TABLE cuenta_bancaria (
    cod_cta NVARCHAR(30),
    num_cta NVARCHAR(30),
    co_banco NVARCHAR(30),
    moneda NVARCHAR(30),
    saldo DECIMAL(18,4)
)
