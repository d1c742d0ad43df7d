-- DLN1: delivery lines in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [DLN1] (
    DocEntry int NOT NULL,
    LineNum int,
    ItemCode nvarchar(50),
    LineStatus char(1),
    Quantity numeric(19,6),
    Price numeric(19,6),
    Currency nvarchar(3),
    Dscription nvarchar(200),
    UomCode nvarchar(20),
    UomEntry int,
    BaseQty numeric(19,6),
    TaxCode nvarchar(8),
    WhsCode nvarchar(8),
    CodeBars nvarchar(254)
)
