CREATE PROCEDURE NORVALOR_GET_CUENTAS_BANCOS AS
SELECT c.cod_cta, c.num_cta, c.co_banco, b.des_ban, c.moneda FROM cuenta_bancaria c LEFT JOIN banco b ON b.co_ban = c.co_banco ORDER BY c.cod_cta
GO
CREATE PROCEDURE NORVALOR_GET_PRECIOS AS
SELECT a.co_art, ISNULL(i.porc_vent, 0) AS porc_vent, a.prec_vta1 AS PrecioUSD1, a.prec_vta2 AS PrecioUSD2,
    a.prec_vta3 AS PrecioUSD3, a.prec_vta4 AS PrecioUSD4, a.prec_vta5 AS PrecioUSD5
FROM articulo a LEFT JOIN impuesto i ON i.tipo = a.tipo_imp ORDER BY a.co_art
GO
CREATE PROCEDURE NORVALOR_GET_PRECIOS_TRANS @FechaMinima DATE AS
SELECT a.co_art, ISNULL(i.porc_vent, 0) AS porc_vent, a.prec_vta1 AS PrecioUSD1, a.prec_vta2 AS PrecioUSD2,
    a.prec_vta3 AS PrecioUSD3, a.prec_vta4 AS PrecioUSD4, a.prec_vta5 AS PrecioUSD5
FROM articulo a LEFT JOIN impuesto i ON i.tipo = a.tipo_imp WHERE a.fe_us_mo >= @FechaMinima ORDER BY a.co_art
GO
CREATE PROCEDURE NORVALOR_GET_EXISTENCIA @co_alma NVARCHAR(100) AS
SELECT co_art, co_alma, stock_act FROM existencia WHERE co_alma = @co_alma ORDER BY co_art
GO
CREATE PROCEDURE NORVALOR_GET_ALMACENES AS
SELECT co_sub, des_sub FROM almacen ORDER BY co_sub
GO
CREATE PROCEDURE NORVALOR_GET_IMPUESTOS AS
SELECT tipo, descripcio, porc_vent FROM impuesto ORDER BY tipo
GO
CREATE PROCEDURE NORVALOR_GET_MONEDAS AS
SELECT co_mone, mone_des FROM moneda ORDER BY co_mone
GO
CREATE PROCEDURE NORVALOR_GET_VENDEDORES AS
SELECT co_ven, ven_des, condic, comisionv FROM vendedor ORDER BY co_ven
GO
