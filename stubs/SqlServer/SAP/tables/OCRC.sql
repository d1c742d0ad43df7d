-- OCRC: credit cards in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OCRC] (
    CreditCard int NOT NULL PRIMARY KEY,
    AcctCode nvarchar(15)
)
