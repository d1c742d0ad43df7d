CREATE TABLE NORVALOR_AUDITORIA_PDA (
    DocEntry NVARCHAR(50),
    ItemCode NVARCHAR(50),
    OpenQty DECIMAL(18,4),
    LeftOverQty DECIMAL(18,4),
    ArtNoEnviado BIT,
    CreateDate DATETIME,
    CorreoEnviado BIT,
    CreateUser NVARCHAR(50)
)
