-- OCRN: currencies in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OCRN] (
    CurrCode nvarchar(3) NOT NULL PRIMARY KEY,
    CurrName nvarchar(20)
)
