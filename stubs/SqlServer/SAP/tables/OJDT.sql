-- OJDT: journal entry headers in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE OJDT (
    TransId  int NOT NULL PRIMARY KEY,
    Number   int,
    RefDate  datetime,
    DueDate  datetime,
    TaxDate  datetime,
    Memo     nvarchar(254),
    Ref1     nvarchar(100),
    Ref2     nvarchar(100),
    LocTotal numeric(19,6)
)
