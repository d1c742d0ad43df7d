-- IQR1: inventory posting lines in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [IQR1] (
    DocEntry int NOT NULL,
    DocLineNum int,
    ItemCode nvarchar(50),
    ItemName nvarchar(200),
    Quantity numeric(19,6),
    WhsCode nvarchar(8),
    UomCode nvarchar(20)
)
