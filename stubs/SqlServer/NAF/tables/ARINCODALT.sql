-- NAF ERP (Oracle) table ARINCODALT, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARINCODALT (
    NO_CIA NVARCHAR(100),
    COD_ALTERNO NVARCHAR(100),
    NO_ARTI NVARCHAR(100)
);
