CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_Sel_ArticuloAll @pDocEntry INT, @pCrtUserId NVARCHAR(50) AS
SELECT l.* FROM NORVALOR_ENTRADAPDA_LINE l
WHERE l.DocEntry = @pDocEntry AND l.CrtUserId = @pCrtUserId
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAPDA_HDR h WHERE h.DocEntry = l.DocEntry AND h.EnviadaSAP = 1)
ORDER BY l.LineNum
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_Select @pDocEntry INT, @pCodeBars NVARCHAR(254), @pCrtUserId NVARCHAR(50) AS
SELECT * FROM NORVALOR_ENTRADAPDA_LINE
WHERE DocEntry = @pDocEntry AND CodeBars = @pCodeBars AND CrtUserId = @pCrtUserId
ORDER BY LineNum
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_SelectArticulosAEnviar @pDocEntry INT, @pCrtUserId NVARCHAR(50) AS
SELECT * FROM NORVALOR_ENTRADAPDA_LINE
WHERE DocEntry = @pDocEntry AND CrtUserId = @pCrtUserId AND CountQuantity > 0
ORDER BY LineNum
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_HDR_UpdEnviado @DocEntry NVARCHAR(50) AS
UPDATE NORVALOR_ENTRADAPDA_HDR SET Enviada = 1 WHERE DocEntry = @DocEntry
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_SelectGrpArticuloByCodArticulo @CodArticulo NVARCHAR(50) AS
SELECT ISNULL(NomGrpArticulo, '') AS NomGrpArticulo, GrpArticulo FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaPDA @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_PDA_Insert @DocEntry NVARCHAR(50), @ItemCode NVARCHAR(50), @OpenQty DECIMAL(18,4), @LeftOverQty DECIMAL(18,4),
    @ArtNoEnviado BIT, @CreateDate DATETIME, @CorreoEnviado BIT, @CreateUser NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA_PDA (DocEntry, ItemCode, OpenQty, LeftOverQty, ArtNoEnviado, CreateDate, CorreoEnviado, CreateUser)
VALUES (@DocEntry, @ItemCode, @OpenQty, @LeftOverQty, @ArtNoEnviado, @CreateDate, @CorreoEnviado, @CreateUser)
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_PDA_SelectAll AS
SELECT * FROM NORVALOR_AUDITORIA_PDA WHERE ISNULL(CorreoEnviado, 0) = 0 ORDER BY DocEntry, ItemCode
GO
CREATE PROCEDURE NORVALOR_ENTRADAPDA_LINE_Sel_ArticulosAuditoriaPDA @pDocEntry INT, @pCrtUserId NVARCHAR(50) AS
SELECT DocEntry, ItemCode, Dscription, OpenQty, CountQuantity, OpenQty - CountQuantity AS LeftOverQty, ArtNoPedido
FROM NORVALOR_ENTRADAPDA_LINE
WHERE DocEntry = @pDocEntry AND CrtUserId = @pCrtUserId AND ISNULL(CountQuantity, 0) <> ISNULL(OpenQty, 0)
ORDER BY LineNum
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_SelectPrecioExistenciaPDA @Busqueda NVARCHAR(100) AS
SELECT a.CodArticulo, a.NomArticulo, a.CodBarra, a.Precio, a.PrecioUsd,
    ISNULL((SELECT SUM(e.Existencia) FROM NORVALOR_EXISTENCIA e WHERE e.CodArticulo = a.CodArticulo), 0) AS Existencia
FROM NORVALOR_SAP_ARTICULO a
WHERE a.CodArticulo = @Busqueda OR a.CodBarra = @Busqueda
    OR a.CodArticulo IN (SELECT b.CodArticulo FROM NORVALOR_SAP_BARRAS b WHERE b.CodBarra = @Busqueda)
    OR a.NomArticulo LIKE '%' + @Busqueda + '%'
ORDER BY a.CodArticulo
GO
CREATE PROCEDURE NORVALOR_Get_EntregaPDA_HdrYLine AS
SELECT * FROM NORVALOR_ENTRADAPDA_HDR WHERE Enviada = 1 AND ISNULL(EnviadaSAP, 0) = 0 ORDER BY DocEntry;
SELECT l.* FROM NORVALOR_ENTRADAPDA_LINE l
WHERE l.DocEntry IN (SELECT h.DocEntry FROM NORVALOR_ENTRADAPDA_HDR h WHERE h.Enviada = 1 AND ISNULL(h.EnviadaSAP, 0) = 0)
ORDER BY l.DocEntry, l.LineNum
GO
CREATE PROCEDURE NORVALOR_Get_EntregaPDA_HdrYLine_Estructura @Documento NVARCHAR(50) AS
SELECT * FROM NORVALOR_ENTRADAPDA_HDR WHERE DocEntry = @Documento;
SELECT * FROM NORVALOR_ENTRADAPDA_LINE WHERE DocEntry = @Documento ORDER BY LineNum
GO
CREATE PROCEDURE NORVALOR_UpdateEntradaPDAEnviadoASAPConsolidado @Documento NVARCHAR(50) AS
UPDATE NORVALOR_ENTRADAPDA_HDR SET EnviadaSAP = 1 WHERE DocEntry = @Documento
GO
CREATE PROCEDURE NORVALOR_CLASE_SelectAll AS
SELECT * FROM NORVALOR_CLASE ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_CLASE_ByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_CLASE WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_CATEGORIA_ARTICULO_SelectAll AS
SELECT * FROM NORVALOR_CATEGORIAS ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_CATEGORIA_ARTICULO_ByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_CATEGORIAS WHERE Codigo = @Codigo
GO
