CREATE PROCEDURE [NORVALOR_@NORVALOR_LISTAS_PRECIO_SelectAll_PorEnviarSucursal] @Sucursal NVARCHAR(50) AS
SELECT L.Codigo AS CodListaPrecio, P.NombreListaPrecio, L.Fecha FROM [@NORVALOR_LISTAS_PRECIO] L
LEFT JOIN NORVALOR_SAP_LISTAPRECIO P ON P.CodigoListaPrecio = L.Codigo
WHERE L.Sucursal = '' AND NOT EXISTS (SELECT 1 FROM [@NORVALOR_LISTAS_PRECIO] E
    WHERE E.Codigo = L.Codigo AND E.Sucursal = @Sucursal AND E.Fecha >= L.Fecha)
ORDER BY L.Codigo
GO
CREATE PROCEDURE [NORVALOR_@NORVALOR_LISTAS_PRECIO_UpdateEnviadoSucursal] @Sucursal NVARCHAR(50), @Codigo NVARCHAR(50) AS
UPDATE [@NORVALOR_LISTAS_PRECIO] SET Enviado = 1, Fecha = GETDATE() WHERE Sucursal = @Sucursal AND Codigo = @Codigo;
INSERT INTO [@NORVALOR_LISTAS_PRECIO] (Codigo, Sucursal, Enviado, Fecha)
SELECT @Codigo, @Sucursal, 1, GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM [@NORVALOR_LISTAS_PRECIO] WHERE Sucursal = @Sucursal AND Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_ExisteListaPrecio @CodListaPrecio NVARCHAR(50), @CodSucursal NVARCHAR(50) AS
SELECT CodigoListaPrecio FROM NORVALOR_SAP_LISTAPRECIO WHERE CodigoListaPrecio = @CodListaPrecio
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_GetListasPreciosPPALSucursalIntegrador @CodListaPrecio NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_LISTAPRECIO WHERE CodigoListaPrecio = @CodListaPrecio
GO
CREATE PROCEDURE [NORVALOR_@NORVALOR_PRECIOS_SelectAll_PorEnviarSucursal] @Sucursal NVARCHAR(50) AS
SELECT P.Codigo AS CodArticulo, P.ListaPrecio AS CodigoListaPrecio, P.Fecha FROM [@NORVALOR_PRECIOS] P
WHERE P.Sucursal = '' AND NOT EXISTS (SELECT 1 FROM [@NORVALOR_PRECIOS] E
    WHERE E.Codigo = P.Codigo AND E.ListaPrecio = P.ListaPrecio AND E.Sucursal = @Sucursal AND E.Fecha >= P.Fecha)
ORDER BY P.Codigo, P.ListaPrecio
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIO_SelectAllByCodigoIntegrador @CodArticulo NVARCHAR(50), @CodListaPrecio NVARCHAR(50) AS
SELECT CodigoListaPrecio, CodArticulo, PrecioBs AS Precio, PrecioUSD, ISNULL(Costo, 0) AS Costo,
    ISNULL(MargenGanancia, 0) AS MargenGanacia, ISNULL(CodMoneda, '') AS CodMoneda, ISNULL(CodigoAlmacen, '') AS CodigoAlmacen,
    ISNULL(FechaCreacion, FechaModificacion) AS FechaCreacion, FechaModificacion, Usuario AS usuario
FROM NORVALOR_SAP_PRECIOS WHERE CodArticulo = @CodArticulo AND CodigoListaPrecio = @CodListaPrecio
GO
CREATE PROCEDURE [NORVALOR_@NORVALOR_PRECIOS_UpdateEnviadoSucursal] @Sucursal NVARCHAR(50), @Codigo NVARCHAR(50), @ListaPrecio NVARCHAR(50) AS
UPDATE [@NORVALOR_PRECIOS] SET Enviado = 1, Fecha = GETDATE() WHERE Sucursal = @Sucursal AND Codigo = @Codigo AND ListaPrecio = @ListaPrecio;
INSERT INTO [@NORVALOR_PRECIOS] (Codigo, ListaPrecio, Sucursal, Enviado, Fecha)
SELECT @Codigo, @ListaPrecio, @Sucursal, 1, GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM [@NORVALOR_PRECIOS] WHERE Sucursal = @Sucursal AND Codigo = @Codigo AND ListaPrecio = @ListaPrecio)
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIOS_CreatePreciosArticulosBySincronizacion @CodListaPrecio NVARCHAR(50), @CodArticulo NVARCHAR(50),
    @Precio DECIMAL(18,4), @PrecioUSD DECIMAL(18,4), @Costo DECIMAL(18,4), @MargenGanancia DECIMAL(18,4), @CodMoneda NVARCHAR(50),
    @CodAlmacen NVARCHAR(50), @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio, PrecioUSD = @PrecioUSD, Costo = @Costo, MargenGanancia = @MargenGanancia,
    CodMoneda = @CodMoneda, CodigoAlmacen = @CodAlmacen, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoListaPrecio = @CodListaPrecio AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, MargenGanancia, CodMoneda,
    CodigoAlmacen, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodListaPrecio, @CodArticulo, @Precio, @PrecioUSD, @Costo, @MargenGanancia, @CodMoneda, @CodAlmacen,
    @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = @CodListaPrecio AND CodArticulo = @CodArticulo)
GO
CREATE PROCEDURE NORVALOR_SAP_ORDEN_VENTA_LINE_Create @DocEntry INT, @DocBase INT, @Usuario NVARCHAR(50) AS
DELETE FROM NORVALOR_SAP_ORDEN_VENTA_LINE WHERE DocEntry = @DocEntry AND DocBase = @DocBase;
INSERT INTO NORVALOR_SAP_ORDEN_VENTA_LINE (DocEntry, DocBase, CodeBars, Quantity, Usuario)
SELECT DocEntry, DocBase, CodeBars, SUM(Quantity), @Usuario FROM NORVALOR_SAP_ENTREGA_VENTA_LINE
WHERE DocEntry = @DocEntry AND DocBase = @DocBase GROUP BY DocEntry, DocBase, CodeBars
GO
CREATE PROCEDURE NORVALOR_SAP_ORDEN_VENTA_BIN_Create @DocEntry INT, @DocBase INT, @Usuario NVARCHAR(50) AS
DELETE FROM NORVALOR_SAP_ORDEN_VENTA_BIN WHERE DocEntry = @DocEntry AND DocBase = @DocBase;
INSERT INTO NORVALOR_SAP_ORDEN_VENTA_BIN (DocEntry, DocBase, CodeBars, AbsEntry, Quantity, Usuario)
SELECT DocEntry, DocBase, CodeBars, AbsEntry, SUM(Quantity), @Usuario FROM NORVALOR_SAP_ENTREGA_VENTA_BIN
WHERE DocEntry = @DocEntry AND DocBase = @DocBase GROUP BY DocEntry, DocBase, CodeBars, AbsEntry
GO
CREATE PROCEDURE NORVALOR_SAP_ORDEN_VENTA_HDR_Create @DocEntry INT, @DocBase INT, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ORDEN_VENTA_HDR SET Usuario = @Usuario, Fecha = GETDATE() WHERE DocEntry = @DocEntry AND DocBase = @DocBase;
INSERT INTO NORVALOR_SAP_ORDEN_VENTA_HDR (DocEntry, DocBase, Usuario, Fecha, Enviar)
SELECT @DocEntry, @DocBase, @Usuario, GETDATE(), 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ORDEN_VENTA_HDR WHERE DocEntry = @DocEntry AND DocBase = @DocBase)
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateQuantity @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50), @BoxNumber INT,
    @OpenQty DECIMAL(18,4), @CountQty DECIMAL(18,4), @Quantity DECIMAL(18,4), @UserName NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ENTREGA_VENTA_LINE SET OpenQty = @OpenQty, CountQty = @CountQty, Quantity = @Quantity, UserName = @UserName
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber;
INSERT INTO NORVALOR_SAP_ENTREGA_VENTA_LINE (DocEntry, DocBase, CodeBars, BoxNumber, OpenQty, CountQty, Quantity, UserName, Etiqueta)
SELECT @DocEntry, @DocBase, @CodeBars, @BoxNumber, @OpenQty, @CountQty, @Quantity, @UserName, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ENTREGA_VENTA_LINE
    WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber)
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateQuantity @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50), @BoxNumber INT,
    @OpenQty DECIMAL(18,4), @CountQty DECIMAL(18,4), @Quantity DECIMAL(18,4), @AbsEntry INT AS
UPDATE NORVALOR_SAP_ENTREGA_VENTA_BIN SET OpenQty = @OpenQty, CountQty = @CountQty, Quantity = @Quantity
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber AND AbsEntry = @AbsEntry;
INSERT INTO NORVALOR_SAP_ENTREGA_VENTA_BIN (DocEntry, DocBase, CodeBars, BoxNumber, AbsEntry, OpenQty, CountQty, Quantity)
SELECT @DocEntry, @DocBase, @CodeBars, @BoxNumber, @AbsEntry, @OpenQty, @CountQty, @Quantity
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ENTREGA_VENTA_BIN WHERE DocEntry = @DocEntry AND DocBase = @DocBase
    AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber AND AbsEntry = @AbsEntry)
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateEtiqueta @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50), @BoxNumber INT, @Etiqueta BIT AS
UPDATE NORVALOR_SAP_ENTREGA_VENTA_LINE SET Etiqueta = @Etiqueta
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateNSaco @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50),
    @BoxNumberAntes INT, @BoxNumberDespues INT AS
UPDATE NORVALOR_SAP_ENTREGA_VENTA_LINE SET BoxNumber = @BoxNumberDespues
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumberAntes
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateNSaco @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50),
    @BoxNumberAntes INT, @BoxNumberDespues INT AS
UPDATE NORVALOR_SAP_ENTREGA_VENTA_BIN SET BoxNumber = @BoxNumberDespues
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumberAntes
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_UpdateEnviar @DocBase INT AS
UPDATE NORVALOR_SAP_ORDEN_VENTA_HDR SET Enviar = 1 WHERE DocBase = @DocBase
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateDelete @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50), @BoxNumber INT,
    @UserName NVARCHAR(50) AS
DELETE FROM NORVALOR_SAP_ENTREGA_VENTA_LINE
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber
GO
CREATE PROCEDURE NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateDelete @DocEntry INT, @DocBase INT, @CodeBars NVARCHAR(50), @BoxNumber INT AS
DELETE FROM NORVALOR_SAP_ENTREGA_VENTA_BIN
WHERE DocEntry = @DocEntry AND DocBase = @DocBase AND CodeBars = @CodeBars AND BoxNumber = @BoxNumber
GO
