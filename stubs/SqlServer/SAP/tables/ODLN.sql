-- ODLN: delivery headers in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [ODLN] (
    DocEntry int NOT NULL PRIMARY KEY,
    DocNum int,
    DocCur nvarchar(3),
    BPLId int,
    BPLName nvarchar(100),
    DocStatus char(1),
    U_Destino nvarchar(50)
)
