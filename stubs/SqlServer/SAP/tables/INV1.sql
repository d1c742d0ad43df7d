-- INV1: A/R invoice lines in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, writes it.
CREATE TABLE INV1 (
    DocEntry   int NOT NULL,
    LineNum    int NOT NULL,
    LineStatus char(1),
    ItemCode   nvarchar(50),
    Dscription nvarchar(200),
    Quantity   numeric(19,6),
    PriceBefDi numeric(19,6),
    DiscPrcnt  numeric(19,6),
    Price      numeric(19,6),
    LineTotal  numeric(19,6),
    Currency   nvarchar(3),
    TaxCode    nvarchar(8),
    VatPrcnt   numeric(19,6),
    VatSum     numeric(19,6),
    WhsCode    nvarchar(8),
    TranType   int,
    UseBaseUn  char(1),
    WtLiable   char(1),
    UomCode    nvarchar(20),
    UomEntry   int,
    BaseQty    numeric(19,6),
    BaseEntry  int,
    CodeBars   nvarchar(254)
)
