-- @NIVII: user table of item classification NIVII in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [@NIVII] (
    Code nvarchar(50) NOT NULL PRIMARY KEY,
    Name nvarchar(100)
)
