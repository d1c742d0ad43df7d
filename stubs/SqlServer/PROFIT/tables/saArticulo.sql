-- saArticulo: articles in Profit Plus's company database (catalog PROFIT).
-- The stand-in for Profit's REST API used by WSPOS for tests and local runs (stubs/ProfitApi) reads/writes it.
CREATE TABLE saArticulo (
    co_art NVARCHAR(30),
    art_des NVARCHAR(120),
    co_lin NVARCHAR(6),
    tipo NVARCHAR(1),
    tipo_iva NVARCHAR(6),
    uni_venta NVARCHAR(6),
    equivalencia DECIMAL(18,4),
    maneja_serial BIT,
    codigoBarra_Ref NVARCHAR(30),
    codigoBarra_Mod NVARCHAR(30)
)
