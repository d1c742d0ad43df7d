-- saCliente: customers in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saCliente (
    co_cli NVARCHAR(16),
    cli_des NVARCHAR(100),
    rif NVARCHAR(20)
)
