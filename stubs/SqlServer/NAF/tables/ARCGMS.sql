-- NAF ERP (Oracle) table ARCGMS, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARCGMS (
    NO_CIA NVARCHAR(100),
    CUENTA NVARCHAR(100),
    DESCRI NVARCHAR(100)
);
