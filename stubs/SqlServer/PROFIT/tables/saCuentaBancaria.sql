-- saCuentaBancaria: bank accounts in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saCuentaBancaria (
    cod_cta NVARCHAR(30),
    co_ban NVARCHAR(6),
    co_mone NVARCHAR(6)
)
