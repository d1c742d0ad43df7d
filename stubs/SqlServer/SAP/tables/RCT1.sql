-- RCT1: checks of incoming payments (DocNum is the ORCT DocEntry) in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE RCT1 (
    DocNum     int NOT NULL,
    LineID     int NOT NULL,
    CheckAct   nvarchar(50),
    CheckSum   numeric(19,6),
    BankCode   nvarchar(30),
    CountryCod nvarchar(3),
    DueDate    datetime,
    CheckNum   int
)
