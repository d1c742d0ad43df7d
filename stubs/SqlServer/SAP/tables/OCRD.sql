-- OCRD: business partners in SAP Business One's company database (catalog SAP).
-- The stand-in for SAP Business One's DI API (stubs/SAPbobsCOM), used by WSPOS for tests and local runs, reads and writes it.
CREATE TABLE OCRD (
    CardCode   nvarchar(50) NOT NULL PRIMARY KEY,
    CardName   nvarchar(100),
    CardType   char(1),
    LicTradNum nvarchar(32),
    Address    nvarchar(254),
    Currency   nvarchar(3),
    Phone1     nvarchar(20),
    Phone2     nvarchar(20),
    E_Mail     nvarchar(100),
    WTLiable   char(1)
)
