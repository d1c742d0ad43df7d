-- OQUT: sales quotation (offer) headers in SAP Business One's company database (catalog SAP).
-- Only SAP writes it; WSPOS reads it to break offers down into boxes and containers.
CREATE TABLE OQUT (
    DocEntry   int NOT NULL PRIMARY KEY,
    DocNum     int,
    ObjType    nvarchar(20),
    DocType    char(1),
    DocStatus  char(1),
    CANCELED   char(1),
    DocDate    datetime,
    DocDueDate datetime,
    CardCode   nvarchar(50),
    CardName   nvarchar(100),
    NumAtCard  nvarchar(100),
    VatSum     numeric(19,6),
    DocTotal   numeric(19,6),
    BplName    nvarchar(100)
)
