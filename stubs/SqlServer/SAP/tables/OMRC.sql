-- OMRC: manufacturers (brands) in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OMRC] (
    FirmCode int NOT NULL PRIMARY KEY,
    FirmName nvarchar(100)
)
