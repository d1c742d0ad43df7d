-- NAF ERP (Oracle) table ARGETB, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARGETB (
    BANCO NVARCHAR(100),
    DESCRIPCION NVARCHAR(100)
);
