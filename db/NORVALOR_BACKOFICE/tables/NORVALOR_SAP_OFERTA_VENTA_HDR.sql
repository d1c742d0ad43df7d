CREATE TABLE NORVALOR_SAP_OFERTA_VENTA_HDR (
    DocEntry INT,
    DocNum INT,
    ObjType NVARCHAR(50),
    DocDate DATETIME,
    DocDueDate DATETIME,
    CardCode NVARCHAR(50),
    CardName NVARCHAR(100),
    NumAtCard NVARCHAR(100),
    VatSum DECIMAL(18,4),
    DocTotal DECIMAL(18,4),
    BplName NVARCHAR(100),
    DocStatus NVARCHAR(50),
    CANCELED NVARCHAR(50),
    Procesado BIT,
    EnviadoASAP BIT
)
