-- OITT: bills of materials (headers) in SAP Business One's company database (catalog SAP).
CREATE TABLE OITT (
    Code NVARCHAR(50),
    Name NVARCHAR(100),
    TreeType NVARCHAR(1)
)
