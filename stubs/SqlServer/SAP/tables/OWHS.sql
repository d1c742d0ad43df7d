-- OWHS: warehouses in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OWHS] (
    WhsCode nvarchar(8) NOT NULL PRIMARY KEY,
    WhsName nvarchar(100),
    Locked char(1),
    BPLid int
)
