-- OITB: item groups in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OITB] (
    ItmsGrpCod int NOT NULL PRIMARY KEY,
    ItmsGrpNam nvarchar(100)
)
