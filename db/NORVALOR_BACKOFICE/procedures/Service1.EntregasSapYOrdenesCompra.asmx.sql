CREATE PROCEDURE sp_NORVALOR_TRANSACCIONAL_ENTREGASHDR_SelectRow @Documento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR WHERE Documento = @Documento
GO
CREATE PROCEDURE sp_NORVALOR_ENTREGASLINE_SelectRow @Documento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGALINE WHERE Documento = @Documento ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_TRANSACCONAL_ENTREGA_SERIAL_SelectRow @CodArticle NVARCHAR(50), @NroDoc NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL WHERE CodArticulo = @CodArticle AND Documento = @NroDoc ORDER BY Serial
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_AlmacenPosTransaccionalEntrega AS
SELECT CodigoAlmacen, NombreAlmacen FROM NORVALOR_PARAMETRIZACION_ALMACENES ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_ENTREGASLINE_UpdateCantidadesContadasEntrega
    @NrodocumentoSap NVARCHAR(50), @CodArticulo NVARCHAR(50), @NumLineas INT, @CantidadContada DECIMAL(18,4),
    @Diferencia DECIMAL(18,4), @TipoDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGALINE SET CantidadContada = @CantidadContada, Diferencia = @Diferencia, TipoDocumento = @TipoDocumento
WHERE Documento = @NrodocumentoSap AND CodArticulo = @CodArticulo AND NumLineas = @NumLineas
GO
CREATE PROCEDURE NORVALOR_SERIAL_InsertSerialDestinoTraslado
    @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100), @CodAlmacen NVARCHAR(50), @Ubicacion NVARCHAR(50), @NombreUbicacion NVARCHAR(100) AS
UPDATE NORVALOR_SAP_SERIALES SET Almacen = @CodAlmacen, Ubicacion = @Ubicacion, NombreUbicacion = @NombreUbicacion, Disponible = 1
WHERE CodArticulo = @CodArticulo AND Serial = @Serial;
INSERT INTO NORVALOR_SAP_SERIALES (CodArticulo, Serial, Almacen, Ubicacion, NombreUbicacion, Disponible)
SELECT @CodArticulo, @Serial, @CodAlmacen, @Ubicacion, @NombreUbicacion, 1
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_SERIALES WHERE CodArticulo = @CodArticulo AND Serial = @Serial)
GO
CREATE PROCEDURE sp_NORVALOR_Transaccional_Entrega_SelectAll AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR ORDER BY Documento
GO
CREATE PROCEDURE NORVALOR_Get_Transaccional_Entrega_HdrYLine AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR WHERE Recibido = 1 AND ISNULL(EnviadoASAP, 0) = 0 ORDER BY Documento;
SELECT l.* FROM NORVALOR_TRANSACCIONAL_ENTREGALINE l
WHERE l.Documento IN (SELECT h.Documento FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR h WHERE h.Recibido = 1 AND ISNULL(h.EnviadoASAP, 0) = 0)
ORDER BY l.Documento, l.NumLineas
GO
CREATE PROCEDURE NORVALOR_Get_Transaccional_Entrega_HdrYLine_Estructura @Documento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR WHERE Documento = @Documento;
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGALINE WHERE Documento = @Documento ORDER BY NumLineas;
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL WHERE Documento = @Documento ORDER BY CodArticulo, Serial
GO
CREATE PROCEDURE NORVALOR_UpdateEntradaEnviadoASAPConsolidado @Documento NVARCHAR(50) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGAHDR SET EnviadoASAP = 1 WHERE Documento = @Documento
GO
CREATE PROCEDURE NORVALOR_USUARIOS_ValidarUsuario @pCodigoUsuario NVARCHAR(50), @pPassword NVARCHAR(100) AS
SELECT Id_Usuario, Nombre, Nivel FROM NORVALOR_USUARIOS
WHERE Id_Usuario = @pCodigoUsuario AND Password1 = @pPassword AND Bloqueado = 0
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACIONES_PDA_SelectAll AS
SELECT * FROM NORVALOR_PARAMETRIZACIONES
GO
CREATE PROCEDURE PA_Seguridad_NORVALOR_Sel @pCodigoUsuario NVARCHAR(50) AS
SELECT s.UserID, s.WindowName, s.Mark FROM NORVALOR_SEGURIDAD s
WHERE s.UserID IN (SELECT Nivel FROM NORVALOR_USUARIOS WHERE Id_Usuario = @pCodigoUsuario)
ORDER BY s.WindowName
GO
CREATE PROCEDURE PA_Roles_NORVALOR_Sel_all @pCodigoRol NVARCHAR(50), @pTipo NVARCHAR(50), @pCaso NVARCHAR(50) AS
SELECT * FROM NORVALOR_SEGURIDAD_NIVEL n WHERE (n.Id_Usuario = @pCodigoRol OR ISNULL(@pCodigoRol, '') = '')
    AND (ISNULL(@pTipo, '') = '' OR EXISTS (SELECT 1 FROM NORVALOR_SEGURIDAD s WHERE s.UserID = n.Id_Usuario AND s.WindowName = @pTipo AND s.Mark = @pCaso))
ORDER BY Jerarquia, Id_Usuario
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_HDR_selectStatusOpen AS
SELECT * FROM NORVALOR_ENTRADAPDA_HDR WHERE DocStatus = 'O' AND ISNULL(Enviada, 0) = 0 ORDER BY DocEntry
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_ManejaSerial @pCodeBars NVARCHAR(254) AS
SELECT ISNULL(Serial, 'NO') AS ManejaSerial FROM NORVALOR_SAP_ARTICULO WHERE CodBarra = @pCodeBars
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_InsUpd_Articulo
    @pDocEntry INT, @pCrtUserId NVARCHAR(50), @LineNum INT, @pCodeBars NVARCHAR(254), @pOpenQty DECIMAL(18,4),
    @pCountQuantity DECIMAL(18,4), @pLeftOverQty DECIMAL(18,4), @Quantity DECIMAL(18,4), @ItemCode NVARCHAR(50),
    @LineStatus NVARCHAR(50), @Price DECIMAL(18,4), @Currency NVARCHAR(50), @Dscription NVARCHAR(100), @UomCode NVARCHAR(50),
    @UomEntry INT, @BaseQty DECIMAL(18,4), @TaxCode NVARCHAR(50), @WhsCode NVARCHAR(50), @ArtNoPedido BIT, @BinAbs INT,
    @ScanEndTime DATETIME, @ScanDuration INT AS
UPDATE NORVALOR_ENTRADAPDA_LINE SET
    CodeBars = @pCodeBars, OpenQty = @pOpenQty, CountQuantity = @pCountQuantity, LeftOverQty = @pLeftOverQty,
    Quantity = @Quantity, ItemCode = @ItemCode, LineStatus = @LineStatus, Price = @Price, Currency = @Currency,
    Dscription = @Dscription, UomCode = @UomCode, UomEntry = @UomEntry, BaseQty = @BaseQty, TaxCode = @TaxCode,
    WhsCode = @WhsCode, ArtNoPedido = @ArtNoPedido, BinAbs = @BinAbs, ScanEndTime = @ScanEndTime, ScanDuration = @ScanDuration
WHERE DocEntry = @pDocEntry AND CrtUserId = @pCrtUserId AND LineNum = @LineNum;
INSERT INTO NORVALOR_ENTRADAPDA_LINE (
    DocEntry, CrtUserId, LineNum, CodeBars, OpenQty, CountQuantity, LeftOverQty, Quantity, ItemCode, LineStatus, Price,
    Currency, Dscription, UomCode, UomEntry, BaseQty, TaxCode, WhsCode, ArtNoPedido, BinAbs, ScanEndTime, ScanDuration)
SELECT @pDocEntry, @pCrtUserId, @LineNum, @pCodeBars, @pOpenQty, @pCountQuantity, @pLeftOverQty, @Quantity, @ItemCode,
    @LineStatus, @Price, @Currency, @Dscription, @UomCode, @UomEntry, @BaseQty, @TaxCode, @WhsCode, @ArtNoPedido, @BinAbs,
    @ScanEndTime, @ScanDuration
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAPDA_LINE WHERE DocEntry = @pDocEntry AND CrtUserId = @pCrtUserId AND LineNum = @LineNum)
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_Sel_Articulos @CodeBars NVARCHAR(254), @Entrada NVARCHAR(50) AS
SELECT * FROM NORVALOR_ENTRADAPDA_LINE WHERE CodeBars = @CodeBars AND DocEntry = @Entrada ORDER BY LineNum
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_Upd_Articulos
    @CodeBars NVARCHAR(254), @Entrada NVARCHAR(50), @UomCode NVARCHAR(50), @UomEntry NVARCHAR(50), @Cantidad DECIMAL(18,4),
    @Precio DECIMAL(18,4), @LineNum INT AS
UPDATE NORVALOR_ENTRADAPDA_LINE SET UomCode = @UomCode, UomEntry = @UomEntry, CountQuantity = @Cantidad, Price = @Precio
WHERE CodeBars = @CodeBars AND DocEntry = @Entrada AND LineNum = @LineNum
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_SelectByCodBars @pDocEntry INT, @pCodeBars NVARCHAR(254), @pCrtUserId NVARCHAR(50) AS
SELECT * FROM NORVALOR_ENTRADAPDA_LINE
WHERE DocEntry = @pDocEntry AND CodeBars = @pCodeBars AND (CrtUserId = @pCrtUserId OR ISNULL(CrtUserId, '') = '')
ORDER BY LineNum
GO
