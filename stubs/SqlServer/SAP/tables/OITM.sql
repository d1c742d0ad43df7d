-- OITM: items in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, reads it.
CREATE TABLE OITM (
    ItemCode nvarchar(50) NOT NULL PRIMARY KEY
)
