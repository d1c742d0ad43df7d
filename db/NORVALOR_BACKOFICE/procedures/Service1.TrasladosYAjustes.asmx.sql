CREATE PROCEDURE NORVALOR_POS_UpdataExistenciaOrigenTraslado @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4) AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = Existencia - @Existencia, FechaModificacion = GETDATE()
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacen, 0 - @Existencia, GETDATE(), GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE sp_NORVALOR_TRASLADO_HDR_SelectRow @NDocumento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE sp_NORVALOR_TRASLADOLINE_SelectRow1 @NDocumento NVARCHAR(50) AS
SELECT l.*, ISNULL(e.Existencia, 0) AS Existencia
FROM NORVALOR_TRASLADOLINE l JOIN NORVALOR_TRASLADOHDR h ON h.NDocumento = l.NDocumento
LEFT JOIN NORVALOR_EXISTENCIA e ON e.CodArticulo = l.CodArticulo AND e.CodigoAlmacen = h.CodAlmOrigen
WHERE l.NDocumento = @NDocumento ORDER BY l.NroLinea
GO
CREATE PROCEDURE sp_TRASLADOSHDR_Select_all @CodAlmOrigen NVARCHAR(50), @CodAlmDestino NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOHDR
WHERE (ISNULL(@CodAlmOrigen, '') = '' OR CodAlmOrigen = @CodAlmOrigen)
AND (ISNULL(@CodAlmDestino, '') = '' OR CodAlDestino = @CodAlmDestino)
ORDER BY NDocumento
GO
CREATE PROCEDURE sp_TRASLADOSHDR_Select @NDocumento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE sp_UPDATE_NORVALOR_TRASLADOHDR_Recibido @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRASLADOHDR SET Recibido = 1 WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE NORVALOR_POSGetNextAjusteInventarioNumber AS
SELECT MAX(Codigo) AS Codigo FROM NORVALOR_AJUSTEINVENTARIOHDR
GO
CREATE PROCEDURE NORVALOR_AJUSTEINVENTARIO_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_AJUSTEINVENTARIOLINE WHERE Codigo = @Codigo ORDER BY CodArticulo
GO
