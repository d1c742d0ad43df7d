-- Procedures that the web methods of src/Service1.asmx.vb call (SAP delivery audit, article search by
-- warehouse, the register's default warehouse, stock audit, inventory adjustments).
CREATE PROCEDURE sp_NORVALOR_Transaccional_Entrega_AUDITORIA AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR WHERE ISNULL(Recibido, 0) = 1 ORDER BY Documento
GO
CREATE PROCEDURE sp_NORVALOR_ENTREGASAUDITORIA_SelectRow @Documento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRANSACCIONAL_ENTREGALINE WHERE Documento = @Documento ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllBusquedaAlmacen @CodAlmacen NVARCHAR(50), @AlmacenParametrizado NVARCHAR(50), @CodListaPrecio NVARCHAR(50) AS
SELECT A.CodArticulo, A.NomArticulo, A.CodBarra, ISNULL(P.PrecioBs, A.Precio) AS Precio, ISNULL(P.PrecioUSD, A.PrecioUsd) AS PrecioUsd,
    ISNULL(E.Existencia, 0) AS Existencia, ISNULL(E.CodigoAlmacen, ISNULL(@CodAlmacen, @AlmacenParametrizado)) AS CodigoAlmacen
FROM NORVALOR_SAP_ARTICULO A
LEFT JOIN NORVALOR_EXISTENCIA E ON E.CodArticulo = A.CodArticulo
    AND E.CodigoAlmacen = CASE WHEN ISNULL(@CodAlmacen, '') = '' THEN @AlmacenParametrizado ELSE @CodAlmacen END
LEFT JOIN NORVALOR_SAP_PRECIOS P ON P.CodArticulo = A.CodArticulo AND P.CodigoListaPrecio = @CodListaPrecio
WHERE ISNULL(A.Bloqueado, 0) = 0 ORDER BY A.NomArticulo
GO
CREATE PROCEDURE NORVALOR_CAJA_ALMACEN_PREDETERMINADOSelect @CodCaja NVARCHAR(50) AS
SELECT C.CodCaja, C.CodigoAlmacen, A.NombreAlmacen FROM NORVALOR_CAJA_ALMACEN C
LEFT JOIN NORVALOR_SAP_ALMACEN A ON A.CodigoAlmacen = C.CodigoAlmacen
WHERE C.CodCaja = @CodCaja AND C.AlmacenPredeterminado = 1
GO
CREATE PROCEDURE NORVALOR_POS_AuditoriaEntradaMercanciaSAP @ObjType INT, @DocNum INT, @DocDate DATETIME, @ItemCode NVARCHAR(50),
    @Dscription NVARCHAR(250), @Inqty DECIMAL(18,4), @Ouqty DECIMAL(18,4), @Balance DECIMAL(18,4), @WhsCode NVARCHAR(50),
    @Bplid NVARCHAR(50), @Bplname NVARCHAR(100), @ItmsGrpNam NVARCHAR(100), @Hora INT, @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @TipoDoc NVARCHAR(50), @LineNum INT, @Comments NVARCHAR(250), @WhsCodeOrigen NVARCHAR(50), @WhsCodeDestino NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA_STOCK (ObjType, DocNum, DocDate, ItemCode, Dscription, Inqty, Ouqty, Balance, WhsCode, BplId, BplName,
    ItmsGrpNam, Hora, CodCaja, CodApertura, TipoDoc, NumLine, WhsCodeHome, WhsCodeDest, Comments)
SELECT @ObjType, @DocNum, @DocDate, @ItemCode, @Dscription, @Inqty, @Ouqty, @Balance, @WhsCode, @Bplid, @Bplname,
    @ItmsGrpNam, @Hora, @CodCaja, @CodApertura, @TipoDoc, @LineNum, @WhsCodeOrigen, @WhsCodeDestino, @Comments
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_AUDITORIA_STOCK WHERE ObjType = @ObjType AND DocNum = @DocNum AND NumLine = @LineNum AND ItemCode = @ItemCode)
GO
CREATE PROCEDURE NORVALOR_INSERT_AUDITORIA_STOCK_2 @ObjType NVARCHAR(50), @DocNum NVARCHAR(50), @DocDate DATETIME, @ItemCode NVARCHAR(50),
    @Dscription NVARCHAR(250), @Inqty DECIMAL(18,4), @Ouqty DECIMAL(18,4), @Balance DECIMAL(18,4), @WhsCode NVARCHAR(50), @BplId NVARCHAR(50),
    @BplName NVARCHAR(100), @ItmsGrpNam NVARCHAR(100), @Hora INT, @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @TipoDoc NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA_STOCK (ObjType, DocNum, DocDate, ItemCode, Dscription, Inqty, Ouqty, Balance, WhsCode,
    BplId, BplName, ItmsGrpNam, Hora, CodCaja, CodApertura, TipoDoc)
SELECT @ObjType, @DocNum, @DocDate, @ItemCode, @Dscription, @Inqty, @Ouqty,
    ISNULL((SELECT SUM(Inqty - Ouqty) FROM NORVALOR_AUDITORIA_STOCK WHERE ItemCode = @ItemCode AND WhsCode = @WhsCode), 0) + @Inqty - @Ouqty,
    @WhsCode, @BplId, @BplName, @ItmsGrpNam, @Hora, @CodCaja, @CodApertura, @TipoDoc
GO
CREATE PROCEDURE NORVALOR_INSERTAR_AJUSTE_INVENTARIO @NroDocumento NVARCHAR(50), @CodSucursal NVARCHAR(50), @Fecha DATE, @CodArticulo NVARCHAR(50),
    @Serial NVARCHAR(50), @Cantidad DECIMAL(18,4), @Almacen NVARCHAR(50), @Tipo NVARCHAR(50), @Comentario NVARCHAR(250) AS
INSERT INTO NORVALOR_AJUSTEINVENTARIOHDR (Codigo, Fecha, Comentario, Tipo, CodigoAlmacen)
SELECT @NroDocumento, @Fecha, @Comentario, @Tipo, @Almacen
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_AJUSTEINVENTARIOHDR WHERE Codigo = @NroDocumento);
INSERT INTO NORVALOR_AJUSTEINVENTARIOLINE (Codigo, Tipo, CodArticulo, NomArticulo, CodigoAlmacen, Diferencia, Serial, CodSucursal)
SELECT @NroDocumento, @Tipo, @CodArticulo, (SELECT MAX(NomArticulo) FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo), @Almacen, @Cantidad, @Serial, @CodSucursal
GO
CREATE PROCEDURE NORVALOR_GET_AJUSTES_INVENTARIO @NroDocumento NVARCHAR(50), @CodArticulo NVARCHAR(50), @FechaDesde DATE, @FechaHasta DATE AS
SELECT L.Codigo AS NroDocumento, L.CodSucursal, H.Fecha, L.CodArticulo, L.NomArticulo, L.Serial, L.Diferencia AS Cantidad,
    L.CodigoAlmacen AS Almacen, L.Tipo, H.Comentario
FROM NORVALOR_AJUSTEINVENTARIOLINE L JOIN NORVALOR_AJUSTEINVENTARIOHDR H ON H.Codigo = L.Codigo
WHERE (ISNULL(@NroDocumento, '') = '' OR L.Codigo = @NroDocumento) AND (ISNULL(@CodArticulo, '') = '' OR L.CodArticulo = @CodArticulo)
    AND H.Fecha >= @FechaDesde AND H.Fecha <= @FechaHasta
ORDER BY L.Codigo, L.CodArticulo
GO
