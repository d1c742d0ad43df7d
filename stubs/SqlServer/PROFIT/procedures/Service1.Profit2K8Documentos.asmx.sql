CREATE PROCEDURE NORVALOR_GET_TRASLADO_RENGLONES @tras_num INT AS
SELECT r.tras_num, r.reng_num, r.co_art, a.art_des, a.lin_des, r.total_art
FROM traslado_reng r LEFT JOIN articulo a ON a.co_art = r.co_art WHERE r.tras_num = @tras_num ORDER BY r.reng_num
GO
CREATE PROCEDURE NORVALOR_GET_TRASLADOS @ListaAlmacenesOrigen NVARCHAR(100), @ListaAlmacenesDestino NVARCHAR(100) AS
SELECT tras_num, fecha, alm_orig, alm_dest FROM traslado
WHERE (',' + REPLACE(@ListaAlmacenesOrigen, ' ', '') + ',' LIKE '%,' + alm_orig + ',%' AND ISNULL(origen_sincronizado, 0) = 0)
    OR (',' + REPLACE(@ListaAlmacenesDestino, ' ', '') + ',' LIKE '%,' + alm_dest + ',%' AND ISNULL(destino_sincronizado, 0) = 0)
ORDER BY tras_num
GO
CREATE PROCEDURE NORVALOR_GET_DEVOLUCIONES_PROVEEDOR @ListaAlmacenes NVARCHAR(100) AS
SELECT d.fact_num, d.fec_emis, r.reng_num, r.co_art, a.art_des, a.lin_des, r.co_alma, r.total_art
FROM devolucion_proveedor d INNER JOIN devolucion_proveedor_reng r ON r.fact_num = d.fact_num LEFT JOIN articulo a ON a.co_art = r.co_art
WHERE ',' + REPLACE(@ListaAlmacenes, ' ', '') + ',' LIKE '%,' + r.co_alma + ',%' AND ISNULL(r.sincronizado, 0) = 0
ORDER BY d.fact_num, r.reng_num
GO
CREATE PROCEDURE NORVALOR_GET_FACTURAS_COMPRA @ListaAlmacenes NVARCHAR(100) AS
SELECT d.fact_num, d.fec_emis, r.reng_num, r.co_art, a.art_des, a.lin_des, r.co_alma, r.total_art
FROM factura_compra d INNER JOIN factura_compra_reng r ON r.fact_num = d.fact_num LEFT JOIN articulo a ON a.co_art = r.co_art
WHERE ',' + REPLACE(@ListaAlmacenes, ' ', '') + ',' LIKE '%,' + r.co_alma + ',%' AND ISNULL(r.sincronizado, 0) = 0
ORDER BY d.fact_num, r.reng_num
GO
CREATE PROCEDURE NORVALOR_UPDATE_SALDO_FACT @fact_num INT, @saldo DECIMAL(18,4) AS
UPDATE factura SET saldo = @saldo WHERE fact_num = @fact_num
GO
CREATE PROCEDURE NORVALOR_GET_CONS_MOV_BANCO AS
SELECT ISNULL(MAX(mov_num), 0) FROM mov_ban
GO
CREATE PROCEDURE NORVALOR_GET_CONS_MOV_CAJA AS
SELECT ISNULL(MAX(mov_num), 0) FROM mov_caja
GO
CREATE PROCEDURE NORVALOR_GET_CONS_FACTURA AS
SELECT ISNULL(MAX(fact_num), 0) FROM factura
GO
CREATE PROCEDURE NORVALOR_GET_CONS_COBRO AS
SELECT ISNULL(MAX(cob_num), 0) FROM cobro
GO
CREATE PROCEDURE NORVALOR_GET_CONS_NOTA_CREDITO AS
SELECT ISNULL(MAX(fact_num), 0) FROM nota_credito
GO
CREATE PROCEDURE NORVALOR_GET_CONS_NOTA_DEBITO AS
SELECT ISNULL(MAX(nro_doc), 0) FROM docum_cc WHERE tipo_doc = 'N/DB'
GO
CREATE PROCEDURE NORVALOR_GET_CONS_NOTA_CREDITO_DOCUMCC AS
SELECT ISNULL(MAX(nro_doc), 0) FROM docum_cc WHERE tipo_doc = 'N/CR'
GO
CREATE PROCEDURE NORVALOR_GET_DATOS_CAJA @cod_caja NVARCHAR(100) AS
SELECT * FROM caja WHERE cod_caja = @cod_caja
GO
CREATE PROCEDURE NORVALOR_GET_DATOS_TARJETA @co_tar NVARCHAR(100) AS
SELECT * FROM tarjeta WHERE co_tar = @co_tar
GO
CREATE PROCEDURE NORVALOR_GET_DATOS_BANCO @co_ban NVARCHAR(100) AS
SELECT * FROM banco WHERE co_ban = @co_ban
GO
CREATE PROCEDURE NORVALOR_GET_DATOS_CUENTA_BANCARIA @cod_cta NVARCHAR(100) AS
SELECT * FROM cuenta_bancaria WHERE cod_cta = @cod_cta
GO
CREATE PROCEDURE NORVALOR_UPDATE_EXISTENCIA @co_art NVARCHAR(100), @co_alma NVARCHAR(100), @cantidad DECIMAL(18,4) AS
UPDATE existencia SET stock_act = stock_act + @cantidad WHERE co_art = @co_art AND co_alma = @co_alma;
INSERT INTO existencia (co_art, co_alma, stock_act) SELECT @co_art, @co_alma, @cantidad
WHERE NOT EXISTS (SELECT 1 FROM existencia WHERE co_art = @co_art AND co_alma = @co_alma)
GO
