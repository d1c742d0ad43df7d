-- ITT1: bill of materials components in SAP Business One's company database (catalog SAP).
CREATE TABLE ITT1 (
    Father NVARCHAR(50),
    Code NVARCHAR(50),
    ItemName NVARCHAR(100),
    Quantity DECIMAL(18,4),
    Price DECIMAL(18,4),
    Warehouse NVARCHAR(50)
)
