-- OINV: A/R invoice headers in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE OINV (
    DocEntry   int NOT NULL PRIMARY KEY,
    DocNum     int,
    DocType    char(1),
    DocStatus  char(1),
    DocSubType nvarchar(2),
    Handwrtten char(1),
    CardCode   nvarchar(50),
    CardName   nvarchar(100),
    NumAtCard  nvarchar(100),
    DocDate    datetime,
    DocDueDate datetime,
    TaxDate    datetime,
    DocCur     nvarchar(3),
    Comments   nvarchar(254),
    BPLId      int,
    VatSum     numeric(19,6),
    DocTotal   numeric(19,6),
    PaidToDate numeric(19,6),
    SlpCode    int,
    WTSum      numeric(19,6),
    WTApplied  numeric(19,6),
    U_Destino  nvarchar(50),
    U_NumFacturaPOS nvarchar(50),
    U_NumDocConsPOS nvarchar(50),
    U_CodCaja  nvarchar(50)
)
