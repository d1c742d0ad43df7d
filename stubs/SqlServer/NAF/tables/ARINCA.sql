-- NAF ERP (Oracle) table ARINCA, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARINCA (
    NO_CIA NVARCHAR(100),
    CODIGO NVARCHAR(100),
    DESCRIPCION NVARCHAR(100)
);
