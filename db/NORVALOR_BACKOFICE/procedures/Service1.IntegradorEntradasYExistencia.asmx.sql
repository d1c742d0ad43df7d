CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateEntradaMercanciaSAP @ObjType NVARCHAR(100), @DocNum NVARCHAR(100), @DocDate DATETIME, @ItemCode NVARCHAR(100),
    @Dscription NVARCHAR(100), @Balance DECIMAL(18,4), @BplId NVARCHAR(100), @BplName NVARCHAR(100),
    @ItmsGrpNam NVARCHAR(100), @Hora INT, @CodCaja NVARCHAR(100), @CodApertura NVARCHAR(100),
    @TipoDoc NVARCHAR(100), @LineNum INT, @Comments NVARCHAR(100), @WhsCodeOrigen NVARCHAR(100),
    @WhsCodeDestino NVARCHAR(100), @WhsCode NVARCHAR(100), @Inqty DECIMAL(18,4),
    @Ouqty DECIMAL(18,4) AS
UPDATE NORVALOR_AUDITORIA_STOCK SET DocDate = @DocDate, ItemCode = @ItemCode, Dscription = @Dscription, Inqty = @Inqty, Ouqty = @Ouqty,
    Balance = @Balance, BplId = @BplId, BplName = @BplName, ItmsGrpNam = @ItmsGrpNam, Hora = @Hora,
    CodCaja = @CodCaja, CodApertura = @CodApertura, TipoDoc = @TipoDoc, Comments = @Comments,
    WhsCodeHome = @WhsCodeOrigen, WhsCodeDest = @WhsCodeDestino
WHERE ObjType = @ObjType AND DocNum = @DocNum AND NumLine = @LineNum AND WhsCode = @WhsCode;
INSERT INTO NORVALOR_AUDITORIA_STOCK (ObjType, DocNum, DocDate, ItemCode, Dscription, Inqty, Ouqty, Balance, WhsCode, BplId, BplName,
    ItmsGrpNam, Hora, CodCaja, CodApertura, TipoDoc, NumLine, Comments, WhsCodeHome, WhsCodeDest)
SELECT @ObjType, @DocNum, @DocDate, @ItemCode, @Dscription, @Inqty, @Ouqty, @Balance, @WhsCode, @BplId,
    @BplName, @ItmsGrpNam, @Hora, @CodCaja, @CodApertura, @TipoDoc, @LineNum, @Comments,
    @WhsCodeOrigen, @WhsCodeDestino
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_AUDITORIA_STOCK WHERE ObjType = @ObjType AND DocNum = @DocNum AND NumLine = @LineNum AND WhsCode = @WhsCode)
GO
