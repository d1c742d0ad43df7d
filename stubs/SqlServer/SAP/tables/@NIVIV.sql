-- @NIVIV: user table of item classification NIVIV in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [@NIVIV] (
    Code nvarchar(50) NOT NULL PRIMARY KEY,
    Name nvarchar(100)
)
