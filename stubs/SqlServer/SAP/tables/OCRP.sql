-- OCRP: credit card payment methods in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OCRP] (
    CrTypeCode int NOT NULL PRIMARY KEY,
    CreditCard int
)
