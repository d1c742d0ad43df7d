-- OITL: inventory transaction log in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OITL] (
    LogEntry int NOT NULL PRIMARY KEY,
    DocType int,
    DocEntry int,
    LocCode nvarchar(8)
)
