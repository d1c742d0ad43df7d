-- NAF ERP (Oracle) table ARCCRU, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARCCRU (
    NO_CIA NVARCHAR(100),
    CENTRO NVARCHAR(100),
    CODIGO NVARCHAR(100),
    DESCRIPCION NVARCHAR(100)
);
