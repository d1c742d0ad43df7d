-- ODSC: banks in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [ODSC] (
    BankCode nvarchar(30) NOT NULL PRIMARY KEY,
    BankName nvarchar(250),
    CountryCod nvarchar(3),
    Locked char(1)
)
