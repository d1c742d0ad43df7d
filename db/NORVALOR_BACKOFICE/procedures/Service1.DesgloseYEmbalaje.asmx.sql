CREATE PROCEDURE NORVALOR_POSGetNextDesgloseCajaNumber @Ndoc NVARCHAR(50) AS
SELECT MAX(CAST(Ncaja AS INT)) AS Ncaja FROM NORVALOR_DESGLOSE_LINE WHERE NumOferta = @Ndoc AND TipoConteo = 'CAJA'
GO
CREATE PROCEDURE NORVALOR_POSGetNextDesgloseContenedorNumber @Ndoc NVARCHAR(50) AS
SELECT MAX(CAST(Ncaja AS INT)) AS Ncaja FROM NORVALOR_DESGLOSE_LINE WHERE NumOferta = @Ndoc AND TipoConteo = 'CONTENEDOR'
GO
CREATE PROCEDURE NORVALOR_POSGetNextDesgloseNumber AS
SELECT MAX(NumDesglose) AS NumDesglose FROM NORVALOR_DESGLOSE_HDR
GO
CREATE PROCEDURE NORVALOR_INSERTAR_DESGLOSE_HDR @NumDesglose NVARCHAR(50), @NumOferta NVARCHAR(50), @CantCaja NVARCHAR(50),
    @Peso DECIMAL(18,4), @Fecha DATE, @EnviadoaSap BIT, @Estatus BIT, @CantPiezas DECIMAL(18,4), @Cliente NVARCHAR(100),
    @Sucursal NVARCHAR(100), @Supervisor NVARCHAR(100), @Auxiliar NVARCHAR(100), @CantCajaCont NVARCHAR(50) AS
UPDATE NORVALOR_DESGLOSE_HDR SET NumOferta = @NumOferta, CantCaja = @CantCaja, Peso = @Peso, Fecha = @Fecha,
    EnviadoaSap = @EnviadoaSap, Estatus = @Estatus, CantPiezas = @CantPiezas, Cliente = @Cliente, Sucursal = @Sucursal,
    Supervisor = @Supervisor, Auxiliar = @Auxiliar, CantCajaCont = @CantCajaCont
WHERE NumDesglose = @NumDesglose;
INSERT INTO NORVALOR_DESGLOSE_HDR (NumDesglose, NumOferta, CantCaja, Peso, Fecha, EnviadoaSap, Estatus, CantPiezas,
    Cliente, Sucursal, Supervisor, Auxiliar, CantCajaCont)
SELECT @NumDesglose, @NumOferta, @CantCaja, @Peso, @Fecha, @EnviadoaSap, @Estatus, @CantPiezas, @Cliente, @Sucursal,
    @Supervisor, @Auxiliar, @CantCajaCont
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_DESGLOSE_HDR WHERE NumDesglose = @NumDesglose)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_DESGLOSE_LINE @NumDesglose NVARCHAR(50), @NumOferta NVARCHAR(50), @ItemCode NVARCHAR(50),
    @CodeBars NVARCHAR(250), @Dscription NVARCHAR(200), @Quantity DECIMAL(18,4), @WhsCode NVARCHAR(50), @Ncaja NVARCHAR(50),
    @EnviadoASap BIT, @CodTipoEmbalaje NVARCHAR(50), @TipoEmbalaje NVARCHAR(100), @StatusCaja BIT, @Weight1 DECIMAL(18,4),
    @NumLinea INT, @TipoConteo NVARCHAR(50), @BaseLine INT, @unitMsr NVARCHAR(100), @NumPerMsr DECIMAL(18,4) AS
UPDATE NORVALOR_DESGLOSE_LINE SET NumOferta = @NumOferta, ItemCode = @ItemCode, CodeBars = @CodeBars,
    Dscription = @Dscription, Quantity = @Quantity, WhsCode = @WhsCode, Ncaja = @Ncaja, EnviadoASap = @EnviadoASap,
    CodTipoEmbalaje = @CodTipoEmbalaje, TipoEmbalaje = @TipoEmbalaje, StatusCaja = @StatusCaja, Weight1 = @Weight1,
    TipoConteo = @TipoConteo, BaseLine = @BaseLine, unitMsr = @unitMsr, NumPerMsr = @NumPerMsr
WHERE NumDesglose = @NumDesglose AND NumLinea = @NumLinea;
INSERT INTO NORVALOR_DESGLOSE_LINE (NumDesglose, NumOferta, ItemCode, CodeBars, Dscription, Quantity, WhsCode, Ncaja,
    EnviadoASap, CodTipoEmbalaje, TipoEmbalaje, StatusCaja, Weight1, NumLinea, TipoConteo, BaseLine, unitMsr, NumPerMsr)
SELECT @NumDesglose, @NumOferta, @ItemCode, @CodeBars, @Dscription, @Quantity, @WhsCode, @Ncaja, @EnviadoASap,
    @CodTipoEmbalaje, @TipoEmbalaje, @StatusCaja, @Weight1, @NumLinea, @TipoConteo, @BaseLine, @unitMsr, @NumPerMsr
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_DESGLOSE_LINE WHERE NumDesglose = @NumDesglose AND NumLinea = @NumLinea)
GO
CREATE PROCEDURE NORVALOR_UPDATE_Estatus_Caja_Desglose @NumDesglose NVARCHAR(50) AS
UPDATE NORVALOR_DESGLOSE_LINE SET StatusCaja = 1 WHERE NumDesglose = @NumDesglose
GO
CREATE PROCEDURE NORVALOR_UPDATE_Estatus_Caja_Tipo_Embalaje @NroId NVARCHAR(50) AS
UPDATE NORVALOR_TIPOEMBALAJE SET Disponible = 0 WHERE NroId = @NroId
GO
CREATE PROCEDURE NORVALOR_SAP_OFERTA_VENTA_HDR_Procesada @DocEntry NVARCHAR(50) AS
UPDATE NORVALOR_SAP_OFERTA_VENTA_HDR SET Procesado = 1 WHERE DocEntry = @DocEntry
GO
CREATE PROCEDURE Update_NORVALOR_OFERTAS_VENTAS_LINE_Estatus_Procesado @ItemCode NVARCHAR(50), @DocEntry NVARCHAR(50),
    @BaseLine INT, @OpenQty DECIMAL(18,4), @DelivrdQty DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_OFERTA_VENTA_LINE SET OpenQty = @OpenQty, DelivrdQty = @DelivrdQty,
    Procesado = CASE WHEN @OpenQty <= 0 THEN 1 ELSE 0 END
WHERE DocEntry = @DocEntry AND ItemCode = @ItemCode AND LineNum = @BaseLine
GO
CREATE PROCEDURE sp_NORVALOR_DESGLOSE_LINE_IMPRIMIR_SelectRow @NumOferta NVARCHAR(50), @WhsCode NVARCHAR(50) AS
SELECT l.NumDesglose, l.NumOferta, l.Ncaja, l.TipoConteo, l.TipoEmbalaje, l.ItemCode, l.CodeBars, l.Dscription,
    l.Quantity, l.Weight1, l.WhsCode, h.Cliente, h.Sucursal, h.Fecha
FROM NORVALOR_DESGLOSE_LINE l LEFT JOIN NORVALOR_DESGLOSE_HDR h ON h.NumDesglose = l.NumDesglose
WHERE l.NumOferta = @NumOferta AND l.WhsCode = @WhsCode
ORDER BY l.Ncaja, l.NumLinea
GO
CREATE PROCEDURE NORVALOR_OFERTA_VENTA_HDR_Procesadas_PorEnviarASAP AS
SELECT * FROM NORVALOR_SAP_OFERTA_VENTA_HDR WHERE Procesado = 1 AND ISNULL(EnviadoASAP, 0) = 0 ORDER BY DocEntry
GO
CREATE PROCEDURE NORVALOR_OFERTA_VENTA_Envio_Sap_SelectRow @DocNum NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_OFERTA_VENTA_HDR WHERE DocNum = @DocNum;
SELECT l.NumOferta, l.ItemCode, l.Dscription, l.WhsCode, l.BaseLine, l.unitMsr, l.NumPerMsr, SUM(l.Quantity) AS Quantity
FROM NORVALOR_DESGLOSE_LINE l
WHERE l.NumOferta IN (SELECT CAST(DocEntry AS NVARCHAR(50)) FROM NORVALOR_SAP_OFERTA_VENTA_HDR WHERE DocNum = @DocNum)
    AND ISNULL(l.EnviadoASap, 0) = 0
GROUP BY l.NumOferta, l.ItemCode, l.Dscription, l.WhsCode, l.BaseLine, l.unitMsr, l.NumPerMsr
ORDER BY l.BaseLine
GO
CREATE PROCEDURE NORVALOR_SAP_OFERTA_OfertaVentaToOrdenVentaEnviadoSAP @Codigo NVARCHAR(50), @ItemCode NVARCHAR(50) AS
UPDATE NORVALOR_SAP_OFERTA_VENTA_LINE SET EnviadoASAP = 1 WHERE DocEntry = @Codigo AND ItemCode = @ItemCode;
UPDATE NORVALOR_SAP_OFERTA_VENTA_HDR SET EnviadoASAP = 1
WHERE DocEntry = @Codigo AND NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_OFERTA_VENTA_LINE
    WHERE DocEntry = @Codigo AND ISNULL(EnviadoASAP, 0) = 0)
GO
CREATE PROCEDURE NORVALOR_UPDATE_DesgloseLineEnviadoSAP @Codigo NVARCHAR(50), @ItemCode NVARCHAR(50) AS
UPDATE NORVALOR_DESGLOSE_LINE SET EnviadoASap = 1 WHERE NumOferta = @Codigo AND ItemCode = @ItemCode
GO
CREATE PROCEDURE NORVALOR_POSGetNextTipoEmbalajeNumber AS
SELECT MAX(Codigo) AS Codigo FROM NORVALOR_TIPOEMBALAJE
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateTipoEmbalaje @Codigo NVARCHAR(50), @NroId NVARCHAR(50), @TipoEmbalaje NVARCHAR(100),
    @Alto DECIMAL(18,4), @Ancho DECIMAL(18,4), @Largo DECIMAL(18,4), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50), @Disponible BIT AS
UPDATE NORVALOR_TIPOEMBALAJE SET NroId = @NroId, TipoEmbalaje = @TipoEmbalaje, Alto = @Alto, Ancho = @Ancho, Largo = @Largo,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario, Disponible = @Disponible
WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_TIPOEMBALAJE (Codigo, NroId, TipoEmbalaje, Alto, Ancho, Largo, FechaCreacion, FechaModificacion, Usuario, Disponible)
SELECT @Codigo, @NroId, @TipoEmbalaje, @Alto, @Ancho, @Largo, @FechaCreacion, @FechaModificacion, @Usuario, @Disponible
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TIPOEMBALAJE WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE sp_NORVALOR_TIPOEMBALAJE_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_TIPOEMBALAJE WHERE Codigo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_TIPOEMBALAJE_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_TIPOEMBALAJE WHERE Codigo = @Codigo
GO
