-- NAF ERP (Oracle) table ARINTB, as the SQL Server stand-in keeps it for WSPOS tests and local runs.
CREATE TABLE ARINTB (
    NO_CIA NVARCHAR(100),
    TIPO_CODIGO NVARCHAR(100),
    CODIGO NVARCHAR(100),
    NOMBRE NVARCHAR(100),
    INACTIVO NVARCHAR(100)
);
