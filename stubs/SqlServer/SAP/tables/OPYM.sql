-- OPYM: payment methods in SAP Business One's company database (catalog SAP).
CREATE TABLE OPYM (
    PayMethCod NVARCHAR(50),
    Descript NVARCHAR(100),
    BankTransf NVARCHAR(1),
    Type NVARCHAR(1),
    BnkDflt NVARCHAR(50),
    Branch NVARCHAR(50),
    DflAccount NVARCHAR(50),
    Active NVARCHAR(1)
)
