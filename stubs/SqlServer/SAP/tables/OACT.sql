-- OACT: chart of accounts in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OACT] (
    AcctCode nvarchar(15) NOT NULL PRIMARY KEY,
    AcctName nvarchar(100),
    Postable char(1)
)
