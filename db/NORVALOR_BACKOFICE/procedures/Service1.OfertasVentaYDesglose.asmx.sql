CREATE PROCEDURE NORVALOR_POS_InsertOfertaVentaSAPB1 @DocEntry INT, @DocNum INT, @ObjType NVARCHAR(50),
    @DocDate DATETIME, @DocDueDate DATETIME, @CardCode NVARCHAR(50), @CardName NVARCHAR(100),
    @NumAtCard NVARCHAR(100), @VatSum DECIMAL(18,4), @DocTotal DECIMAL(18,4), @BplName NVARCHAR(100),
    @DocStatus NVARCHAR(50), @CANCELED NVARCHAR(50) AS
UPDATE NORVALOR_SAP_OFERTA_VENTA_HDR SET DocNum = @DocNum, ObjType = @ObjType, DocDate = @DocDate,
    DocDueDate = @DocDueDate, CardCode = @CardCode, CardName = @CardName, NumAtCard = @NumAtCard,
    VatSum = @VatSum, DocTotal = @DocTotal, BplName = @BplName, DocStatus = @DocStatus, CANCELED = @CANCELED
WHERE DocEntry = @DocEntry;
INSERT INTO NORVALOR_SAP_OFERTA_VENTA_HDR (DocEntry, DocNum, ObjType, DocDate, DocDueDate, CardCode, CardName,
    NumAtCard, VatSum, DocTotal, BplName, DocStatus, CANCELED, Procesado, EnviadoASAP)
SELECT @DocEntry, @DocNum, @ObjType, @DocDate, @DocDueDate, @CardCode, @CardName, @NumAtCard, @VatSum,
    @DocTotal, @BplName, @DocStatus, @CANCELED, 0, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_OFERTA_VENTA_HDR WHERE DocEntry = @DocEntry)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOfertaVentalineSAPB1 @DocEntry INT, @LineNum INT, @ItemCode NVARCHAR(50),
    @Dscription NVARCHAR(200), @Quantity DECIMAL(18,4), @Price DECIMAL(18,4), @Currency NVARCHAR(50),
    @LineTotal DECIMAL(18,4), @WhsCode NVARCHAR(50), @CodeBars NVARCHAR(250), @TaxCode NVARCHAR(50),
    @Weight1 DECIMAL(18,4), @Procesado BIT, @unitMsr NVARCHAR(100) = NULL, @NumPerMsr DECIMAL(18,4) = NULL,
    @ObjType NVARCHAR(50) = NULL, @LineStatus NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_OFERTA_VENTA_LINE SET ItemCode = @ItemCode, Dscription = @Dscription, Quantity = @Quantity,
    Price = @Price, Currency = @Currency, LineTotal = @LineTotal, WhsCode = @WhsCode, CodeBars = @CodeBars,
    TaxCode = @TaxCode, Weight1 = @Weight1, unitMsr = @unitMsr, NumPerMsr = @NumPerMsr, ObjType = @ObjType,
    LineStatus = @LineStatus
WHERE DocEntry = @DocEntry AND LineNum = @LineNum;
INSERT INTO NORVALOR_SAP_OFERTA_VENTA_LINE (DocEntry, LineNum, ItemCode, Dscription, Quantity, Price, Currency,
    LineTotal, WhsCode, CodeBars, TaxCode, Weight1, Procesado, unitMsr, NumPerMsr, ObjType, LineStatus,
    OpenQty, DelivrdQty, EnviadoASAP)
SELECT @DocEntry, @LineNum, @ItemCode, @Dscription, @Quantity, @Price, @Currency, @LineTotal, @WhsCode,
    @CodeBars, @TaxCode, @Weight1, @Procesado, @unitMsr, @NumPerMsr, @ObjType, @LineStatus, @Quantity, 0, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_OFERTA_VENTA_LINE WHERE DocEntry = @DocEntry AND LineNum = @LineNum)
GO
CREATE PROCEDURE sp_NORVALOR_OFERTA_VENTA_To_DesgloseSelectAll AS
SELECT * FROM NORVALOR_SAP_OFERTA_VENTA_HDR
WHERE ISNULL(Procesado, 0) = 0 AND ISNULL(CANCELED, 'N') <> 'Y'
ORDER BY DocEntry
GO
CREATE PROCEDURE sp_NORVALOR_DESGLOSE_Listado_SelectAll AS
SELECT * FROM NORVALOR_DESGLOSE_HDR ORDER BY NumDesglose
GO
CREATE PROCEDURE NORVALOR_Desglose_SelectRow @NumDesglose NVARCHAR(50), @NCaja NVARCHAR(50), @NContenedor NVARCHAR(50) AS
SELECT * FROM NORVALOR_DESGLOSE_HDR WHERE NumDesglose = @NumDesglose;
SELECT * FROM NORVALOR_DESGLOSE_LINE
WHERE NumDesglose = @NumDesglose AND ((TipoConteo = 'CAJA' AND Ncaja = @NCaja) OR (TipoConteo = 'CONTENEDOR' AND Ncaja = @NContenedor))
ORDER BY NumLinea
GO
CREATE PROCEDURE NORVALOR_TIPOEMBALAJE_SelectAll AS
SELECT * FROM NORVALOR_TIPOEMBALAJE ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_TIPOEMBALAJE_SelectDisponible AS
SELECT * FROM NORVALOR_TIPOEMBALAJE WHERE Disponible = 1 ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_TIPOEMBALAJE_LISTADO_SelectAll AS
SELECT Codigo, NroId, TipoEmbalaje, Alto, Ancho, Largo, Disponible FROM NORVALOR_TIPOEMBALAJE ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_DESGLOSE_LINE_Select_ContenedoresByNumOferta @NumDoc NVARCHAR(50) AS
SELECT Ncaja, CodTipoEmbalaje, TipoEmbalaje, SUM(Quantity) AS Quantity, SUM(Weight1) AS Weight1
FROM NORVALOR_DESGLOSE_LINE WHERE NumOferta = @NumDoc AND TipoConteo = 'CONTENEDOR'
GROUP BY Ncaja, CodTipoEmbalaje, TipoEmbalaje ORDER BY Ncaja
GO
CREATE PROCEDURE NORVALOR_DESGLOSE_LINE_Select_CajasByNumOferta @NumDoc NVARCHAR(50) AS
SELECT Ncaja, CodTipoEmbalaje, TipoEmbalaje, SUM(Quantity) AS Quantity, SUM(Weight1) AS Weight1
FROM NORVALOR_DESGLOSE_LINE WHERE NumOferta = @NumDoc AND TipoConteo = 'CAJA'
GROUP BY Ncaja, CodTipoEmbalaje, TipoEmbalaje ORDER BY Ncaja
GO
CREATE PROCEDURE NORVALOR_SAP_OFERTA_VENTA_SelectRow @DocEntry NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_OFERTA_VENTA_HDR WHERE DocEntry = @DocEntry;
SELECT * FROM NORVALOR_SAP_OFERTA_VENTA_LINE WHERE DocEntry = @DocEntry ORDER BY LineNum
GO
CREATE PROCEDURE NORVALOR_DESGLOSE_LINE_SelectRow @DocEntry NVARCHAR(50) AS
SELECT * FROM NORVALOR_DESGLOSE_LINE WHERE NumOferta = @DocEntry ORDER BY NumDesglose, NumLinea
GO
