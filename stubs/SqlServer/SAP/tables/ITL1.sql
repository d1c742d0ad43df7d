-- ITL1: inventory transaction log lines in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [ITL1] (
    LogEntry int,
    ItemCode nvarchar(50),
    SysNumber int
)
