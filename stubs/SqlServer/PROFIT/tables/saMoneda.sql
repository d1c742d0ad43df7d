-- saMoneda: currencies in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saMoneda (
    co_mone NVARCHAR(6),
    mone_des NVARCHAR(60)
)
