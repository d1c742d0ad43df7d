-- NAF ERP (Oracle) table ARINTP, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARINTP (
    NO_CIA NVARCHAR(100),
    TIPO NVARCHAR(100),
    CODIGO NVARCHAR(100),
    PRECIO DECIMAL(18,4)
);
