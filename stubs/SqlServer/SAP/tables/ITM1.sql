-- ITM1: item prices per price list in SAP Business One's company database (catalog SAP).
CREATE TABLE ITM1 (
    ItemCode NVARCHAR(50),
    PriceList INT,
    Price DECIMAL(18,4),
    Currency NVARCHAR(3)
)
