-- OSTC: tax codes and their rates in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, reads it.
CREATE TABLE OSTC (
    Code nvarchar(8) NOT NULL PRIMARY KEY,
    Rate numeric(19,6)
)
