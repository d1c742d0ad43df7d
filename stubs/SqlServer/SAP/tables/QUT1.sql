-- QUT1: sales quotation (offer) lines in SAP Business One's company database (catalog SAP).
-- Only SAP writes it; WSPOS reads it to break offers down into boxes and containers.
CREATE TABLE QUT1 (
    DocEntry   int NOT NULL,
    LineNum    int NOT NULL,
    ItemCode   nvarchar(50),
    Dscription nvarchar(200),
    Quantity   numeric(19,6),
    Price      numeric(19,6),
    Currency   nvarchar(3),
    LineTotal  numeric(19,6),
    WhsCode    nvarchar(8),
    CodeBars   nvarchar(254),
    TaxCode    nvarchar(8),
    Weight1    numeric(19,6),
    unitMsr    nvarchar(100),
    NumPerMsr  numeric(19,6),
    ObjType    nvarchar(20),
    LineStatus char(1),
    BaseType   int,
    BaseEntry  int,
    BaseLine   int
)
