-- OUOM: units of measure in SAP Business One's company database (catalog SAP).
-- Only SAP writes it; WSPOS reads it for an item's pieces per unit.
CREATE TABLE OUOM (
    UomEntry int NOT NULL PRIMARY KEY,
    UomCode  nvarchar(20)
)
