-- saArtPrecio: article prices by price type and warehouse in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saArtPrecio (
    co_art NVARCHAR(30),
    co_precio NVARCHAR(6),
    co_alma NVARCHAR(6),
    monto DECIMAL(18,4),
    incluye_imp BIT
)
