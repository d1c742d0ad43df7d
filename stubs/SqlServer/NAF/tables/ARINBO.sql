-- NAF ERP (Oracle) table ARINBO, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARINBO (
    NO_CIA NVARCHAR(100),
    CODIGO NVARCHAR(100),
    DESCRIPCION NVARCHAR(100),
    IND_TIENDA_NORVALOR NVARCHAR(100)
);
