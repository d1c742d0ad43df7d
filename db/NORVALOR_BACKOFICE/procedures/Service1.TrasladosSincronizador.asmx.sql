CREATE PROCEDURE NORVALOR_POSGetNextTrasladoCorrelativo @Codsucursal NVARCHAR(50) AS
SELECT MAX(NDocumento) AS NDocumento FROM NORVALOR_TRASLADOHDR WHERE CodSucursalOrigen = @Codsucursal
GO
CREATE PROCEDURE NORVALOR_GetCodSucursalOrigen AS
SELECT CodigoSucursal AS CodSucursal, NombreSucursal FROM NORVALOR_PARAMETRIZACION_SUCURSAL
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ALMACEN_SelectOrigen @CodSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @CodSucursal ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_INSERT_TRASLADO_HDR_SINCRONIZADOR
    @NDocumento NVARCHAR(50), @CodSucursalOrigen NVARCHAR(50), @CodAlmOrigen NVARCHAR(50), @NomAlmOrigen NVARCHAR(100),
    @CodSucursalDestino NVARCHAR(50), @CodAlmDestino NVARCHAR(50), @NomAlmDestino NVARCHAR(100), @Fecha DATE,
    @TotalCostoBs DECIMAL(18,4), @TotalCostoOM DECIMAL(18,4) AS
DELETE FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @NDocumento;
DELETE FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento;
INSERT INTO NORVALOR_TRASLADOHDR (NDocumento, CodAlmOrigen, NomAlmOrigen, CodAlDestino, NomAlmDestino, Fecha,
    CodSucursalOrigen, CodSucursalDestino, TotalCostoBs, TotalCostoOM, Enviado, Recibido)
VALUES (@NDocumento, @CodAlmOrigen, @NomAlmOrigen, @CodAlmDestino, @NomAlmDestino, @Fecha,
    @CodSucursalOrigen, @CodSucursalDestino, @TotalCostoBs, @TotalCostoOM, 1, 0)
GO
CREATE PROCEDURE NORVALOR_POS_UpdateExistenciaDestinoTraslado @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4) AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = Existencia + @Existencia, FechaModificacion = GETDATE()
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, GETDATE(), GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_INSERT_AUDITORIA_STOCK
    @ObjType NVARCHAR(50), @DocNum NVARCHAR(50), @DocDate DATETIME, @ItemCode NVARCHAR(50), @Dscription NVARCHAR(250),
    @Inqty DECIMAL(18,4), @Ouqty DECIMAL(18,4), @Balance DECIMAL(18,4), @WhsCode NVARCHAR(50), @BplId NVARCHAR(50),
    @BplName NVARCHAR(100), @ItmsGrpNam NVARCHAR(100), @Hora INT, @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @TipoDoc NVARCHAR(50), @NumLine INT, @WhsCodeHome NVARCHAR(50), @WhsCodeDest NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA_STOCK (ObjType, DocNum, DocDate, ItemCode, Dscription, Inqty, Ouqty, Balance, WhsCode,
    BplId, BplName, ItmsGrpNam, Hora, CodCaja, CodApertura, TipoDoc, NumLine, WhsCodeHome, WhsCodeDest)
SELECT @ObjType, @DocNum, @DocDate, @ItemCode, @Dscription, @Inqty, @Ouqty,
    ISNULL((SELECT SUM(Inqty - Ouqty) FROM NORVALOR_AUDITORIA_STOCK WHERE ItemCode = @ItemCode AND WhsCode = @WhsCode), 0) + @Inqty - @Ouqty,
    @WhsCode, @BplId, @BplName, @ItmsGrpNam, @Hora, @CodCaja, @CodApertura, @TipoDoc, @NumLine, @WhsCodeHome, @WhsCodeDest
GO
CREATE PROCEDURE NORVALOR_SUCURSAL_Get_all AS
SELECT * FROM NORVALOR_SUCURSAL ORDER BY CodSucursal
GO
CREATE PROCEDURE NORVALOR_POSGetNextTrasladoNumber1 @CodAlmOrigen NVARCHAR(50) = NULL, @Codsucursal NVARCHAR(50) = NULL AS
SELECT MAX(NDocumento) AS NDocumento FROM NORVALOR_TRASLADOHDR WHERE CodAlmOrigen = @CodAlmOrigen OR CodSucursalOrigen = @Codsucursal
GO
CREATE PROCEDURE NORVALOR_EMPRESA_Select_Sucursal AS
SELECT CodigoSucursal AS CodSucursal FROM NORVALOR_PARAMETRIZACION_SUCURSAL
GO
CREATE PROCEDURE NORVALOR_SUCURSAL_By_CodSucursal @CodSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_SUCURSAL WHERE CodSucursal = @CodSucursal
GO
CREATE PROCEDURE sp_NORVALOR_TRASLADOHDR_SelectRow @NDocumento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE sp_NORVALOR_TRASLADOLINE_SelectRow @NDocumento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @NDocumento ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_SAP_ALMACEN_By_CodSucursal @CodSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @CodSucursal ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_SUCURSAL_All @CodSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_SUCURSAL WHERE CodSucursal <> @CodSucursal ORDER BY CodSucursal
GO
CREATE PROCEDURE NORVALOR_TRASLADO_HDR_SelectAll @CodSucursalOrigen NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOHDR WHERE CodSucursalOrigen = @CodSucursalOrigen ORDER BY NDocumento
GO
