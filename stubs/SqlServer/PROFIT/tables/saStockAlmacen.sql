-- saStockAlmacen: stock by warehouse in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saStockAlmacen (
    co_alma NVARCHAR(6),
    co_art NVARCHAR(30),
    stock DECIMAL(18,4)
)
