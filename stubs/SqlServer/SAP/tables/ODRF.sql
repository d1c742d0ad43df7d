-- ODRF: draft document headers in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [ODRF] (
    DocNum int,
    U_NORVALOR_CAJA nvarchar(50),
    U_NORVALOR_Z nvarchar(50),
    U_NORVALOR_SERIAL nvarchar(50)
)
