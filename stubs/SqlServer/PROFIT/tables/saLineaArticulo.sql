-- saLineaArticulo: article lines (groups) in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saLineaArticulo (
    co_lin NVARCHAR(6),
    lin_des NVARCHAR(60)
)
