-- saAlmacen: warehouses in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saAlmacen (
    co_alma NVARCHAR(6),
    des_alma NVARCHAR(60)
)
