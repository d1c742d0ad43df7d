CREATE PROCEDURE NORVALOR_CONTENEDORDESGLOSE_Next_CorrelativoNumber AS
SELECT MAX(Codigo) FROM NORVALOR_CONTENEDORDESGLOSE
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdate_ContenedorDesglose @Codigo NVARCHAR(100), @NroSerial NVARCHAR(100), @Nombre NVARCHAR(100), @Alto DECIMAL(18,4),
    @Ancho DECIMAL(18,4), @Largo DECIMAL(18,4), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(100), @Disponible BIT AS
UPDATE NORVALOR_CONTENEDORDESGLOSE SET NroSerial = @NroSerial, Nombre = @Nombre, Alto = @Alto, Ancho = @Ancho, Largo = @Largo,
    FechaCreacion = @FechaCreacion, FechaModificacion = @FechaModificacion, Usuario = @Usuario,
    Disponible = @Disponible
WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_CONTENEDORDESGLOSE (Codigo, NroSerial, Nombre, Alto, Ancho, Largo, FechaCreacion, FechaModificacion, Usuario, Disponible)
SELECT @Codigo, @NroSerial, @Nombre, @Alto, @Ancho, @Largo, @FechaCreacion, @FechaModificacion, @Usuario,
    @Disponible
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CONTENEDORDESGLOSE WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE sp_NORVALOR_CONTENEDORDESGLOSE_DeleteRow @Codigo NVARCHAR(100) AS
DELETE FROM NORVALOR_CONTENEDORDESGLOSE WHERE Codigo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_CONTENEDORDESGLOSE_SelectRow @Codigo NVARCHAR(100) AS
SELECT * FROM NORVALOR_CONTENEDORDESGLOSE WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_CONTENEDORDESGLOSE_SelectAll AS
SELECT * FROM NORVALOR_CONTENEDORDESGLOSE ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_CONTENEDORDESGLOSE_SelectAll_Disponibles AS
SELECT * FROM NORVALOR_CONTENEDORDESGLOSE WHERE Disponible = 1 ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_CONTENEDORDESGLOSE_UpdateStatusDisponible @NroSerial NVARCHAR(100), @Disponible BIT AS
UPDATE NORVALOR_CONTENEDORDESGLOSE SET Disponible = @Disponible WHERE NroSerial = @NroSerial
GO
CREATE PROCEDURE sp_NORVALOR_Documentos_Select_Cobros_IntegradorNC @NCobro NVARCHAR(100), @NFactura NVARCHAR(100), @CodCaja NVARCHAR(100), @CodApertura NVARCHAR(100),
    @CodCliente NVARCHAR(100) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NCobro AND NFactura = @NFactura AND CodCaja = @CodCaja
    AND CodApertura = @CodApertura AND CodCliente = @CodCliente;
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NCobro AND NFactura = @NFactura AND CodCaja = @CodCaja
    AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_STOCK_InsertOrUpdate_Transaccion @ObjType NVARCHAR(100), @DocNum NVARCHAR(100), @DocDate DATETIME, @ItemCode NVARCHAR(100),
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
