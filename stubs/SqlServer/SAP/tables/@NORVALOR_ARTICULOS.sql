-- @NORVALOR_ARTICULOS: user table of items changed for the branches in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [@NORVALOR_ARTICULOS] (
    Code nvarchar(50),
    Name nvarchar(50),
    U_SUCURSAL nvarchar(50),
    U_FECHA datetime,
    U_ACCION nvarchar(50),
    U_ACTUALIZADO char(1)
)
