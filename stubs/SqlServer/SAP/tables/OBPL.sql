-- OBPL: branches in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OBPL] (
    BPLId int NOT NULL PRIMARY KEY,
    BPLName nvarchar(100),
    U_IP_POS nvarchar(254),
    DflWhs nvarchar(8)
)
