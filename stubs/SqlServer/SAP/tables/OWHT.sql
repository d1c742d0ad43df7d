-- OWHT: withholding tax codes in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OWHT] (
    WTCode nvarchar(4) NOT NULL PRIMARY KEY,
    WTName nvarchar(50),
    PrctBsAmnt numeric(19,6),
    Account nvarchar(15),
    BaseType char(1),
    Category char(1)
)
