-- saTasa: exchange rates by currency and date in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saTasa (
    co_mone NVARCHAR(6),
    fecha DATETIME,
    tasa_v DECIMAL(18,4)
)
