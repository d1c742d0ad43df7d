-- @NORVALOR_DESTINO: user table of delivery destinations in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [@NORVALOR_DESTINO] (
    Code nvarchar(50) NOT NULL PRIMARY KEY,
    U_URL nvarchar(254),
    U_ALMACEN nvarchar(8),
    U_IDSUCURSAL nvarchar(50)
)
