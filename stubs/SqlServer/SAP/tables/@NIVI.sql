-- @NIVI: user table of item classification NIVI in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [@NIVI] (
    Code nvarchar(50) NOT NULL PRIMARY KEY,
    Name nvarchar(100)
)
