-- ORCT: incoming payments in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE ORCT (
    DocEntry   int NOT NULL PRIMARY KEY,
    DocNum     int,
    DocType    char(1),
    CardCode   nvarchar(50),
    CardName   nvarchar(100),
    DocCurr    nvarchar(3),
    DocDate    datetime,
    TaxDate    datetime,
    Comments   nvarchar(254),
    Ref1       nvarchar(100),
    BPLId      int,
    ApplyVAT   char(1),
    CashAcct   nvarchar(50),
    CashSum    numeric(19,6),
    TrsfrAcct  nvarchar(50),
    TrsfrSum   numeric(19,6),
    TfrRealAmt numeric(19,6),
    TrsfrDate  datetime,
    TrsfrRef   nvarchar(100),
    DocTotal   numeric(19,6)
)
