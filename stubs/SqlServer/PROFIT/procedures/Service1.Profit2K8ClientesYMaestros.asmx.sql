CREATE PROCEDURE NORVALOR_INTEGRAR_DOCUM_CC @tipo_doc NVARCHAR(100), @nro_doc INT, @anulado BIT, @movi INT, @aut BIT, @num_control INT,
    @co_cli NVARCHAR(100), @contrib BIT, @fec_emis DATETIME, @fec_venc DATETIME,
    @observa NVARCHAR(100), @doc_orig NVARCHAR(100), @nro_orig INT, @co_ban NVARCHAR(100),
    @nro_che NVARCHAR(100), @co_ven NVARCHAR(100), @tipo NVARCHAR(100), @tasa DECIMAL(18,4),
    @moneda NVARCHAR(100), @monto_imp DECIMAL(18,4), @monto_gen DECIMAL(18,4),
    @monto_a1 DECIMAL(18,4), @monto_a2 DECIMAL(18,4), @monto_bru DECIMAL(18,4),
    @descuentos NVARCHAR(100), @monto_des DECIMAL(18,4), @recargo NVARCHAR(100),
    @monto_rec DECIMAL(18,4), @monto_otr DECIMAL(18,4), @monto_net DECIMAL(18,4),
    @saldo DECIMAL(18,4), @feccom DATETIME, @numcom INT, @dis_cen NVARCHAR(250),
    @comis1 DECIMAL(18,4), @comis2 DECIMAL(18,4), @comis3 DECIMAL(18,4), @comis4 DECIMAL(18,4),
    @adicional DECIMAL(18,4), @co_us_in NVARCHAR(100), @fe_us_in DATETIME, @co_us_mo NVARCHAR(100),
    @fe_us_mo DATETIME, @co_us_el NVARCHAR(100), @fe_us_el DATETIME, @revisado NVARCHAR(100),
    @trasnfe NVARCHAR(100), @numcon NVARCHAR(100), @co_sucu NVARCHAR(100), @mon_ilc DECIMAL(18,4),
    @otros1 DECIMAL(18,4), @otros2 DECIMAL(18,4), @otros3 DECIMAL(18,4), @reng_si BIT,
    @comis5 DECIMAL(18,4), @comis6 DECIMAL(18,4), @aux01 DECIMAL(18,4), @aux02 NVARCHAR(100),
    @salestax NVARCHAR(100), @origen NVARCHAR(100), @origen_d NVARCHAR(100), @fec_reg DATETIME,
    @prov_ter NVARCHAR(100), @reng_ter INT, @impfis NVARCHAR(100), @impfisfac NVARCHAR(100),
    @imp_nro_z NVARCHAR(100), @ven_ter BIT, @fcomproban DATETIME, @PtoVta BIT,
    @campo1 NVARCHAR(100), @campo2 NVARCHAR(100), @campo3 NVARCHAR(100), @campo4 NVARCHAR(100),
    @campo5 NVARCHAR(100), @campo6 NVARCHAR(100), @campo7 NVARCHAR(100), @campo8 NVARCHAR(100) AS
INSERT INTO docum_cc (tipo_doc, nro_doc, anulado, movi, aut, num_control, co_cli, contrib, fec_emis, fec_venc, observa,
    doc_orig, nro_orig, co_ban, nro_che, co_ven, tipo, tasa, moneda, monto_imp, monto_gen, monto_a1,
    monto_a2, monto_bru, descuentos, monto_des, recargo, monto_rec, monto_otr, monto_net, saldo,
    feccom, numcom, dis_cen, comis1, comis2, comis3, comis4, adicional, co_us_in, fe_us_in, co_us_mo,
    fe_us_mo, co_us_el, fe_us_el, revisado, trasnfe, numcon, co_sucu, mon_ilc, otros1, otros2,
    otros3, reng_si, comis5, comis6, aux01, aux02, salestax, origen, origen_d, fec_reg, prov_ter,
    reng_ter, impfis, impfisfac, imp_nro_z, ven_ter, fcomproban, PtoVta,
    campo1, campo2, campo3, campo4, campo5, campo6, campo7, campo8)
VALUES (@tipo_doc, @nro_doc, @anulado, @movi, @aut, @num_control, @co_cli, @contrib, @fec_emis, @fec_venc,
    @observa, @doc_orig, @nro_orig, @co_ban, @nro_che, @co_ven, @tipo, @tasa, @moneda, @monto_imp,
    @monto_gen, @monto_a1, @monto_a2, @monto_bru, @descuentos, @monto_des, @recargo, @monto_rec,
    @monto_otr, @monto_net, @saldo, @feccom, @numcom, @dis_cen, @comis1, @comis2, @comis3, @comis4,
    @adicional, @co_us_in, @fe_us_in, @co_us_mo, @fe_us_mo, @co_us_el, @fe_us_el, @revisado,
    @trasnfe, @numcon, @co_sucu, @mon_ilc, @otros1, @otros2, @otros3, @reng_si, @comis5, @comis6,
    @aux01, @aux02, @salestax, @origen, @origen_d, @fec_reg, @prov_ter, @reng_ter, @impfis,
    @impfisfac, @imp_nro_z, @ven_ter, @fcomproban, @PtoVta,
    @campo1, @campo2, @campo3, @campo4, @campo5, @campo6, @campo7, @campo8)
GO
CREATE PROCEDURE NORVALOR_INTEGRAR_CLIENTE @co_cli NVARCHAR(100), @tipo NVARCHAR(100), @cli_des NVARCHAR(100), @direc1 NVARCHAR(250),
    @direc2 NVARCHAR(100), @telefonos NVARCHAR(100), @fax NVARCHAR(100), @inactivo BIT,
    @comentario NVARCHAR(250), @respons NVARCHAR(100), @fecha_reg DATETIME, @puntaje INT,
    @saldo DECIMAL(18,4), @saldo_ini DECIMAL(18,4), @fac_ult_ve INT, @fec_ult_ve DATETIME,
    @net_ult_ve DECIMAL(18,4), @mont_cre DECIMAL(18,4), @plaz_pag INT, @desc_ppago DECIMAL(18,4),
    @co_zon NVARCHAR(100), @co_seg NVARCHAR(100), @co_ven NVARCHAR(100), @desc_glob DECIMAL(18,4),
    @horar_caja NVARCHAR(100), @frecu_vist NVARCHAR(100), @lunes BIT, @martes BIT, @miercoles BIT,
    @jueves BIT, @viernes BIT, @sabado BIT, @domingo BIT, @dir_ent2 NVARCHAR(250),
    @tipo_iva NVARCHAR(100), @iva DECIMAL(18,4), @rif NVARCHAR(100), @contribu BIT,
    @dis_cen NVARCHAR(250), @nit NVARCHAR(100), @email NVARCHAR(100), @co_ingr NVARCHAR(100),
    @campo1 NVARCHAR(100), @campo2 NVARCHAR(100), @campo3 NVARCHAR(100), @campo4 NVARCHAR(100),
    @campo5 NVARCHAR(100), @campo6 NVARCHAR(100), @campo7 NVARCHAR(100), @campo8 NVARCHAR(100),
    @co_us_in NVARCHAR(100), @fe_us_in DATETIME, @co_us_mo NVARCHAR(100), @fe_us_mo DATETIME,
    @co_us_el NVARCHAR(100), @fe_us_el DATETIME, @revisado NVARCHAR(100), @trasnfe NVARCHAR(100),
    @co_sucu NVARCHAR(100), @juridico BIT, @tipo_adi DECIMAL(18,4), @matriz NVARCHAR(100),
    @co_tab INT, @tipo_per NVARCHAR(100), @serialp NVARCHAR(100), @valido BIT, @estado NVARCHAR(100),
    @Id INT, @co_pais NVARCHAR(100), @ciudad NVARCHAR(100), @zip NVARCHAR(100), @login NVARCHAR(100),
    @password NVARCHAR(100), @website NVARCHAR(100), @salestax NVARCHAR(100), @sincredito BIT,
    @porc_esp DECIMAL(18,4), @contribu_e BIT AS
INSERT INTO cliente (co_cli, tipo, cli_des, direc1, direc2, telefonos, fax, inactivo, comentario, respons, fecha_reg,
    puntaje, saldo, saldo_ini, fac_ult_ve, fec_ult_ve, net_ult_ve, mont_cre, plaz_pag, desc_ppago,
    co_zon, co_seg, co_ven, desc_glob, horar_caja, frecu_vist, lunes, martes, miercoles, jueves,
    viernes, sabado, domingo, dir_ent2, tipo_iva, iva, rif, contribu, dis_cen, nit, email, co_ingr,
    campo1, campo2, campo3, campo4, campo5, campo6, campo7, campo8, co_us_in, fe_us_in, co_us_mo,
    fe_us_mo, co_us_el, fe_us_el, revisado, trasnfe, co_sucu, juridico, tipo_adi, matriz, co_tab,
    tipo_per, serialp, valido, estado, Id, co_pais, ciudad, zip, login, password, website, salestax,
    sincredito, porc_esp, contribu_e)
VALUES (@co_cli, @tipo, @cli_des, @direc1, @direc2, @telefonos, @fax, @inactivo, @comentario, @respons,
    @fecha_reg, @puntaje, @saldo, @saldo_ini, @fac_ult_ve, @fec_ult_ve, @net_ult_ve, @mont_cre,
    @plaz_pag, @desc_ppago, @co_zon, @co_seg, @co_ven, @desc_glob, @horar_caja, @frecu_vist, @lunes,
    @martes, @miercoles, @jueves, @viernes, @sabado, @domingo, @dir_ent2, @tipo_iva, @iva, @rif,
    @contribu, @dis_cen, @nit, @email, @co_ingr, @campo1, @campo2, @campo3, @campo4, @campo5,
    @campo6, @campo7, @campo8, @co_us_in, @fe_us_in, @co_us_mo, @fe_us_mo, @co_us_el, @fe_us_el,
    @revisado, @trasnfe, @co_sucu, @juridico, @tipo_adi, @matriz, @co_tab, @tipo_per, @serialp,
    @valido, @estado, @Id, @co_pais, @ciudad, @zip, @login, @password, @website, @salestax,
    @sincredito, @porc_esp, @contribu_e)
GO
CREATE PROCEDURE NORVALOR_GET_BANCOS AS
SELECT co_ban, des_ban FROM banco ORDER BY co_ban
GO
CREATE PROCEDURE NORVALOR_GET_CAJAS AS
SELECT cod_caja, descrip, moneda FROM caja ORDER BY cod_caja
GO
CREATE PROCEDURE NORVALOR_GET_TARJETAS AS
SELECT co_tar, des_tar FROM tarjeta ORDER BY co_tar
GO
CREATE PROCEDURE NORVALOR_GET_ARTICULOS AS
SELECT a.*, ISNULL(i.porc_vent, 0) AS porc_vent FROM articulo a LEFT JOIN impuesto i ON i.tipo = a.tipo_imp ORDER BY a.co_art
GO
