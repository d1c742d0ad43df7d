CREATE TABLE NORVALOR_ENTRADAPDA_HDR_CONS (
    DocEntry INT,
    DocNum INT,
    Currency NVARCHAR(250),
    BPLId NVARCHAR(250),
    BPLName NVARCHAR(250),
    WhsCode NVARCHAR(250),
    DocStatus NVARCHAR(250),
    Enviada BIT,
    EnviadaSAP BIT
)
