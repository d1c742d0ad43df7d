-- OIQR: inventory posting (count) headers in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OIQR] (
    DocEntry int NOT NULL PRIMARY KEY,
    DocNum int,
    DocDate datetime,
    BPLId int,
    BPLName nvarchar(100),
    ObjType nvarchar(20),
    DocTime int,
    CANCELED char(1),
    DocStatus char(1),
    Comments nvarchar(254)
)
