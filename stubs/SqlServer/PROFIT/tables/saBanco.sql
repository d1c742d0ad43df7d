-- saBanco: banks in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saBanco (
    co_ban NVARCHAR(6),
    des_ban NVARCHAR(60)
)
