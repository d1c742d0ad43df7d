-- @NORVALOR_ENTRADAINV: user table of pending ENTRADAINV documents for the branches (Code = DocEntry) in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [@NORVALOR_ENTRADAINV] (
    Code nvarchar(50) NOT NULL PRIMARY KEY,
    Name nvarchar(50),
    U_SUCURSAL nvarchar(50)
)
