-- PDN1: purchase goods receipt lines in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [PDN1] (
    DocEntry int NOT NULL,
    LineNum int,
    ItemCode nvarchar(50),
    Dscription nvarchar(200),
    Quantity numeric(19,6),
    WhsCode nvarchar(8),
    UomCode nvarchar(20),
    NumPerMsr numeric(19,6),
    VatPrcnt numeric(19,6),
    DocDate datetime
)
