-- saTipoPrecio: price types (price lists) in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saTipoPrecio (
    co_precio NVARCHAR(6),
    des_precio NVARCHAR(60)
)
