-- JDT1: journal entry lines in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE JDT1 (
    TransId   int NOT NULL,
    Line_ID   int NOT NULL,
    Account   nvarchar(50),
    ShortName nvarchar(50),
    ContraAct nvarchar(50),
    Debit     numeric(19,6),
    Credit    numeric(19,6),
    DueDate   datetime,
    RefDate   datetime,
    TaxDate   datetime
)
