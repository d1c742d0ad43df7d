-- saImpuesto: sales taxes in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saImpuesto (
    tipo_imp NVARCHAR(6),
    porc_vent DECIMAL(18,4)
)
