-- RCT3: credit vouchers of incoming payments (DocNum is the ORCT DocEntry) in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE RCT3 (
    DocNum     int NOT NULL,
    LineID     int NOT NULL,
    CreditCard int,
    CreditAcct nvarchar(50),
    CrCardNum  nvarchar(50),
    CardValid  datetime,
    VoucherNum nvarchar(50),
    OwnerIdNum nvarchar(50),
    CrTypeCode int,
    FirstDue   datetime,
    FirstSum   numeric(19,6),
    CreditSum  numeric(19,6),
    CreditType char(1)
)
