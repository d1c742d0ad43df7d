-- saVendedor: sellers in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saVendedor (
    co_ven NVARCHAR(6),
    ven_des NVARCHAR(60),
    inactivo BIT,
    comisionv DECIMAL(18,4)
)
