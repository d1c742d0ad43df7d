-- OUGP: unit-of-measure groups in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OUGP] (
    UgpEntry int NOT NULL PRIMARY KEY,
    UgpCode nvarchar(50)
)
