CREATE PROCEDURE NORVALOR_UPDATE_TRASLADO_ORIGEN_SINCRONIZADO @tras_num INT AS
UPDATE traslado SET origen_sincronizado = 1 WHERE tras_num = @tras_num
GO
CREATE PROCEDURE NORVALOR_UPDATE_TRASLADO_DESTINO_SINCRONIZADO @tras_num INT AS
UPDATE traslado SET destino_sincronizado = 1 WHERE tras_num = @tras_num
GO
CREATE PROCEDURE NORVALOR_UPDATE_RENGLON_DEVOLUCION_SINCRONIZADO @fact_num INT, @co_art NVARCHAR(100), @co_alma NVARCHAR(100) AS
UPDATE devolucion_proveedor_reng SET sincronizado = 1 WHERE fact_num = @fact_num AND co_art = @co_art AND co_alma = @co_alma
GO
CREATE PROCEDURE NORVALOR_UPDATE_FACTURAS_COMPRA_SINCRONIZADO @fact_num INT, @co_art NVARCHAR(100), @co_alma NVARCHAR(100) AS
UPDATE factura_compra_reng SET sincronizado = 1 WHERE fact_num = @fact_num AND co_art = @co_art AND co_alma = @co_alma
GO
