CREATE PROCEDURE NORVALOR_CheckSerialAvailability @CodSerial NVARCHAR(100) AS
SELECT COUNT(*) AS available FROM NORVALOR_SAP_SERIALES WHERE Serial = @CodSerial AND Disponible = 1
GO
CREATE PROCEDURE NORVALOR_CheckIMEIAvailability @IMEI NVARCHAR(100) AS
SELECT COUNT(*) AS available FROM NORVALOR_SAP_SERIALES WHERE Imei = @IMEI AND Disponible = 1
GO
CREATE PROCEDURE NorvalorSerialSelectAll AS
SELECT * FROM NORVALOR_SAP_SERIALES ORDER BY CodArticulo, Serial
GO
CREATE PROCEDURE NORVALOR_Check_Serializado @CodArticulo NVARCHAR(50) AS
SELECT CodArticulo, NomArticulo, Serial, HasIMEI FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_SERIAL_MarcarImeiSerialNoDisponible @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100),
    @Imei NVARCHAR(100), @CodAlmOrigen NVARCHAR(50) AS
UPDATE NORVALOR_SAP_SERIALES SET Disponible = 0
WHERE CodArticulo = @CodArticulo AND Almacen = @CodAlmOrigen
    AND ((Serial = @Serial AND @Serial <> '') OR (Imei = @Imei AND @Imei <> ''))
GO
CREATE PROCEDURE NORVALOR_GetSerial @CodArticle NVARCHAR(50), @CodAlmacen NVARCHAR(50) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticle AND Almacen = @CodAlmacen AND Disponible = 1 ORDER BY Serial
GO
CREATE PROCEDURE NORVALOR_GetSerial1 @CodArticle NVARCHAR(50), @CodAlmacen NVARCHAR(50) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion, Disponible FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticle AND Almacen = @CodAlmacen ORDER BY Serial
GO
CREATE PROCEDURE CheckSerial @CodArticulo NVARCHAR(50) AS
SELECT COUNT(*) AS HasSerial FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo AND Serial = 'SI'
GO
CREATE PROCEDURE IsSerialExists @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100), @Almacen NVARCHAR(50) AS
SELECT COUNT(*) AS SerialExists FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Serial = @Serial AND Almacen = @Almacen
GO
CREATE PROCEDURE NORVALOR_IsCodSerialExists @CodSerial NVARCHAR(100) AS
SELECT COUNT(*) AS IsCodSerialExists FROM NORVALOR_SAP_SERIALES WHERE Serial = @CodSerial
GO
CREATE PROCEDURE IsImeiExists @CodArticulo NVARCHAR(50), @Imei NVARCHAR(100), @Almacen NVARCHAR(50) AS
SELECT COUNT(*) AS ImeiExists FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Imei = @Imei AND Almacen = @Almacen
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_vERIFICACION_iMEI_SERIAL AS
SELECT CodArticulo, NomArticulo, Serial, HasIMEI FROM NORVALOR_SAP_ARTICULO
WHERE Serial = 'SI' OR HasIMEI = 1 ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_SearchSerialAndImeiByCodArticle @CodArticulo NVARCHAR(50), @Almacen NVARCHAR(50) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Almacen = @Almacen AND Disponible = 1 ORDER BY Serial
GO
CREATE PROCEDURE NORVALOR_BuscarSerialeImeiByFactura @CodArticulo NVARCHAR(50), @Factura NVARCHAR(50),
    @Codigocaja NVARCHAR(50), @CodigoApertura NVARCHAR(50) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion, Devuelto FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND NroFactura = @Factura AND CodCaja = @Codigocaja AND CodApertura = @CodigoApertura
ORDER BY Serial
GO
CREATE PROCEDURE NORVALOR_SearchImeiByCodArticle @CodArticle NVARCHAR(50), @Almacen NVARCHAR(50) AS
SELECT CodArticulo, Imei, Serial, Almacen, Ubicacion FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticle AND Almacen = @Almacen AND Disponible = 1 AND ISNULL(Imei, '') <> '' ORDER BY Imei
GO
CREATE PROCEDURE NORVALOR_buscarSerialyEmei_especifico @CodArticulo NVARCHAR(50), @serial NVARCHAR(100) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion, Disponible FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Serial = @serial
GO
CREATE PROCEDURE NORVALOR_buscarIMEIySerial_especifico @CodArticulo NVARCHAR(50), @IMEI NVARCHAR(100) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion, Disponible FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Imei = @IMEI
GO
CREATE PROCEDURE NORVALOR_buscarEmei_especifico @CodArticulo NVARCHAR(50), @EMEI NVARCHAR(100) AS
SELECT CodArticulo, Imei, Almacen, Ubicacion, Disponible FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Imei = @EMEI
GO
CREATE PROCEDURE NORVALOR_HasImei @CodArticle NVARCHAR(50) AS
SELECT COUNT(*) AS HasImei FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticle AND HasIMEI = 1
GO
CREATE PROCEDURE CheckImei @CodArticulo NVARCHAR(50) AS
SELECT COUNT(*) AS HasImei FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo AND HasIMEI = 1
GO
CREATE PROCEDURE NORVALOR_IsCodImeiExists @CodImei NVARCHAR(100) AS
SELECT COUNT(*) AS IsCodImeiExists FROM NORVALOR_SAP_SERIALES WHERE Imei = @CodImei
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_ALMACENES_All AS
SELECT * FROM NORVALOR_PARAMETRIZACION_ALMACENES ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_Update_TRANSACCIONAL_ENTREGAHDR_RECIBIDO @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGAHDR SET Recibido = 1, Rechazado = 0 WHERE Documento = @NDocumento
GO
CREATE PROCEDURE NORVALOR_Update_TRANSACCIONALHDR_RECHAZADO @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGAHDR SET Recibido = 0, Rechazado = 1 WHERE Documento = @NDocumento
GO
