-- saTarjetaCredito: credit cards in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saTarjetaCredito (
    co_tar NVARCHAR(6),
    des_tar NVARCHAR(60)
)
