-- saCuentaIngEgr: income/expense accounts in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saCuentaIngEgr (
    co_cta_ingr_egr NVARCHAR(30),
    descrip NVARCHAR(100)
)
