CREATE TABLE NORVALOR_ENTRADAPDA_HDR (
    DocEntry INT,
    DocNum INT,
    Currency NVARCHAR(50),
    BPLId NVARCHAR(50),
    BPLName NVARCHAR(100),
    WhsCode NVARCHAR(50),
    DocStatus NVARCHAR(50),
    Enviada BIT,
    EnviadaSAP BIT,
    EnviadoConsolidado BIT
)
