-- RCT2: invoices paid by incoming payments (DocNum is the ORCT DocEntry, DocEntry the invoice's) in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE RCT2 (
    DocNum     int NOT NULL,
    InvoiceId  int NOT NULL,
    DocEntry   int,
    DocLine    int,
    InvType    nvarchar(20),
    SumApplied numeric(19,6)
)
