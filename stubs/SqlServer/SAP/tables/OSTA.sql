-- OSTA: sales tax codes in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OSTA] (
    Code nvarchar(8) NOT NULL PRIMARY KEY,
    Name nvarchar(100),
    Rate numeric(19,6)
)
