-- saSerial: serials by article and warehouse in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saSerial (
    serial NVARCHAR(100),
    co_art NVARCHAR(30),
    co_alma NVARCHAR(6)
)
