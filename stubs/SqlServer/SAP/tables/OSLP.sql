-- OSLP: sales employees in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OSLP] (
    SlpCode int NOT NULL PRIMARY KEY,
    SlpName nvarchar(155),
    Active char(1),
    Commission numeric(19,6)
)
