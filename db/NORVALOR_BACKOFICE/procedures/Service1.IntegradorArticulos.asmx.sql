CREATE PROCEDURE NORVALOR_BloquearArticuloEliminadoSAP @CodArticulo NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ARTICULO SET Bloqueado = 1, Disponible = 0 WHERE CodArticulo = @CodArticulo
GO
