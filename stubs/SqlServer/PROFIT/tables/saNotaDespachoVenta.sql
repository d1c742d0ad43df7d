-- saNotaDespachoVenta: dispatch notes posted through the REST API, the posted JSON in datos in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saNotaDespachoVenta (
    doc_num NVARCHAR(20),
    co_cli NVARCHAR(16),
    datos NVARCHAR(4000)
)
