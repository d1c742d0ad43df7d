-- OSRN: serial numbers in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OSRN] (
    ItemCode nvarchar(50),
    SysNumber int,
    DistNumber nvarchar(36)
)
