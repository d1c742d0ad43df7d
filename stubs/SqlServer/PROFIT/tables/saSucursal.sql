-- saSucursal: branches in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saSucursal (
    co_sucur NVARCHAR(6),
    sucur_des NVARCHAR(60)
)
