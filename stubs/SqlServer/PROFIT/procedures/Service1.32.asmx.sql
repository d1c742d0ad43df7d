CREATE PROCEDURE NORVALOR_INTEGRAR_NOTA_CREDITO @fact_num INT, @contrib BIT, @nombre NVARCHAR(100), @rif NVARCHAR(100), @nit NVARCHAR(100),
    @num_control INT, @status NVARCHAR(100), @comentario NVARCHAR(250), @descrip NVARCHAR(100),
    @co_cli NVARCHAR(100), @co_ven NVARCHAR(100), @co_tran NVARCHAR(100), @dir_ent NVARCHAR(250),
    @forma_pag NVARCHAR(100), @porc_gdesc NVARCHAR(100), @porc_reca NVARCHAR(100), @anulada BIT,
    @impresa BIT, @numcom INT, @moneda NVARCHAR(100), @dis_cen NVARCHAR(250), @nc_num INT,
    @seriales INT, @campo1 NVARCHAR(100), @campo2 NVARCHAR(100), @campo3 NVARCHAR(100),
    @campo4 NVARCHAR(100), @campo5 NVARCHAR(100), @campo6 NVARCHAR(100), @campo7 NVARCHAR(100),
    @campo8 NVARCHAR(100), @co_us_in NVARCHAR(100), @co_us_mo NVARCHAR(100), @co_us_el NVARCHAR(100),
    @revisado NVARCHAR(100), @trasnfe NVARCHAR(100), @numcon NVARCHAR(100), @co_sucu NVARCHAR(100),
    @num_cob INT, @mov_caj INT, @mov_ban INT, @num_turno INT, @aux02 NVARCHAR(100),
    @salestax NVARCHAR(100), @origen NVARCHAR(100), @origen_d NVARCHAR(100), @sta_prod NVARCHAR(100),
    @telefono NVARCHAR(100) AS
INSERT INTO nota_credito (fact_num, contrib, nombre, rif, nit, num_control, status, comentario, descrip, co_cli, co_ven,
    co_tran, dir_ent, forma_pag, porc_gdesc, porc_reca, anulada, impresa, numcom, moneda, dis_cen,
    nc_num, seriales, campo1, campo2, campo3, campo4, campo5, campo6, campo7, campo8, co_us_in,
    co_us_mo, co_us_el, revisado, trasnfe, numcon, co_sucu, num_cob, mov_caj, mov_ban, num_turno,
    aux02, salestax, origen, origen_d, sta_prod, telefono)
VALUES (@fact_num, @contrib, @nombre, @rif, @nit, @num_control, @status, @comentario, @descrip, @co_cli,
    @co_ven, @co_tran, @dir_ent, @forma_pag, @porc_gdesc, @porc_reca, @anulada, @impresa, @numcom,
    @moneda, @dis_cen, @nc_num, @seriales, @campo1, @campo2, @campo3, @campo4, @campo5, @campo6,
    @campo7, @campo8, @co_us_in, @co_us_mo, @co_us_el, @revisado, @trasnfe, @numcon, @co_sucu,
    @num_cob, @mov_caj, @mov_ban, @num_turno, @aux02, @salestax, @origen, @origen_d, @sta_prod,
    @telefono)
GO
CREATE PROCEDURE NORVALOR_INTEGRAR_NOTA_CREDITO_RENG @fact_num INT, @reng_num INT, @dis_cen NVARCHAR(250), @tipo_doc NVARCHAR(100), @reng_doc INT,
    @num_doc INT, @co_art NVARCHAR(100), @co_alma NVARCHAR(100), @total_art DECIMAL(18,4),
    @stotal_art DECIMAL(18,4), @pendiente DECIMAL(18,4), @uni_venta NVARCHAR(100),
    @prec_vta DECIMAL(18,4), @porc_desc NVARCHAR(100), @tipo_imp NVARCHAR(100),
    @reng_neto DECIMAL(18,4), @cos_pro_un DECIMAL(18,4), @ult_cos_un DECIMAL(18,4),
    @ult_cos_om DECIMAL(18,4), @cos_pro_om DECIMAL(18,4), @total_dev DECIMAL(18,4),
    @monto_dev DECIMAL(18,4), @prec_vta2 DECIMAL(18,4), @anulado BIT, @des_art NVARCHAR(250),
    @seleccion BIT, @cant_imp DECIMAL(18,4), @comentario NVARCHAR(250), @total_uni DECIMAL(18,4),
    @mon_ilc DECIMAL(18,4), @otros DECIMAL(18,4), @nro_lote NVARCHAR(100), @fec_lote DATETIME,
    @pendiente2 DECIMAL(18,4), @tipo_doc2 NVARCHAR(100), @reng_doc2 INT, @num_doc2 INT,
    @tipo_prec NVARCHAR(100), @co_alma2 NVARCHAR(100), @aux01 DECIMAL(18,4), @aux02 NVARCHAR(100),
    @cant_prod DECIMAL(18,4), @imp_prod DECIMAL(18,4) AS
INSERT INTO nota_credito_reng (fact_num, reng_num, dis_cen, tipo_doc, reng_doc, num_doc, co_art, co_alma, total_art, stotal_art,
    pendiente, uni_venta, prec_vta, porc_desc, tipo_imp, reng_neto, cos_pro_un, ult_cos_un,
    ult_cos_om, cos_pro_om, total_dev, monto_dev, prec_vta2, anulado, des_art, seleccion, cant_imp,
    comentario, total_uni, mon_ilc, otros, nro_lote, fec_lote, pendiente2, tipo_doc2, reng_doc2,
    num_doc2, tipo_prec, co_alma2, aux01, aux02, cant_prod, imp_prod)
VALUES (@fact_num, @reng_num, @dis_cen, @tipo_doc, @reng_doc, @num_doc, @co_art, @co_alma, @total_art,
    @stotal_art, @pendiente, @uni_venta, @prec_vta, @porc_desc, @tipo_imp, @reng_neto, @cos_pro_un,
    @ult_cos_un, @ult_cos_om, @cos_pro_om, @total_dev, @monto_dev, @prec_vta2, @anulado, @des_art,
    @seleccion, @cant_imp, @comentario, @total_uni, @mon_ilc, @otros, @nro_lote, @fec_lote,
    @pendiente2, @tipo_doc2, @reng_doc2, @num_doc2, @tipo_prec, @co_alma2, @aux01, @aux02,
    @cant_prod, @imp_prod)
GO
CREATE PROCEDURE NORVALOR_INTEGRAR_COBRO @cob_num INT, @recibo NVARCHAR(100), @co_cli NVARCHAR(100), @co_ven NVARCHAR(100), @fec_cob DATETIME,
    @anulado BIT, @monto DECIMAL(18,4), @dppago DECIMAL(18,4), @mont_ncr DECIMAL(18,4), @ncr INT,
    @tcomi_porc DECIMAL(18,4), @tcomi_line DECIMAL(18,4), @tcomi_art DECIMAL(18,4),
    @tcomi_conc DECIMAL(18,4), @feccom DATETIME, @tasa DECIMAL(18,4), @moneda NVARCHAR(100),
    @numcom INT, @dis_cen NVARCHAR(250), @campo1 NVARCHAR(100), @campo2 NVARCHAR(100),
    @campo3 NVARCHAR(100), @campo4 NVARCHAR(100), @campo5 NVARCHAR(100), @campo6 NVARCHAR(100),
    @campo7 NVARCHAR(100), @campo8 NVARCHAR(100), @co_us_in NVARCHAR(100), @fe_us_in DATETIME,
    @co_us_mo NVARCHAR(100), @fe_us_mo DATETIME, @co_us_el NVARCHAR(100), @fe_us_el DATETIME,
    @recargo BIT, @adel_num INT, @revisado NVARCHAR(100), @trasnfe NVARCHAR(100),
    @co_sucu NVARCHAR(100), @descrip NVARCHAR(100), @num_dev INT, @devdinero BIT, @num_turno INT,
    @aux01 DECIMAL(18,4), @aux02 NVARCHAR(100), @origen NVARCHAR(100), @origen_d NVARCHAR(100) AS
INSERT INTO cobro (cob_num, recibo, co_cli, co_ven, fec_cob, anulado, monto, dppago, mont_ncr, ncr, tcomi_porc,
    tcomi_line, tcomi_art, tcomi_conc, feccom, tasa, moneda, numcom, dis_cen, campo1, campo2, campo3,
    campo4, campo5, campo6, campo7, campo8, co_us_in, fe_us_in, co_us_mo, fe_us_mo, co_us_el,
    fe_us_el, recargo, adel_num, revisado, trasnfe, co_sucu, descrip, num_dev, devdinero, num_turno,
    aux01, aux02, origen, origen_d)
VALUES (@cob_num, @recibo, @co_cli, @co_ven, @fec_cob, @anulado, @monto, @dppago, @mont_ncr, @ncr,
    @tcomi_porc, @tcomi_line, @tcomi_art, @tcomi_conc, @feccom, @tasa, @moneda, @numcom, @dis_cen,
    @campo1, @campo2, @campo3, @campo4, @campo5, @campo6, @campo7, @campo8, @co_us_in, @fe_us_in,
    @co_us_mo, @fe_us_mo, @co_us_el, @fe_us_el, @recargo, @adel_num, @revisado, @trasnfe, @co_sucu,
    @descrip, @num_dev, @devdinero, @num_turno, @aux01, @aux02, @origen, @origen_d)
GO
CREATE PROCEDURE NORVALOR_INTEGRAR_COBRO_RENG @cob_num INT, @reng_num INT, @tp_doc_cob NVARCHAR(100), @doc_num INT, @neto DECIMAL(18,4),
    @neto_tmp DECIMAL(18,4), @dppago DECIMAL(18,4), @dppago_tmp INT, @reng_ncr INT,
    @co_ven NVARCHAR(100), @comis1 DECIMAL(18,4), @comis2 DECIMAL(18,4), @comis3 DECIMAL(18,4),
    @comis4 DECIMAL(18,4), @sign_aju_c NVARCHAR(100), @porc_aju_c DECIMAL(18,4),
    @por_cob DECIMAL(18,4), @comi_cob DECIMAL(18,4), @mont_cob DECIMAL(18,4), @sino_pago BIT,
    @sino_reten BIT, @monto_dppago DECIMAL(18,4), @monto_reten DECIMAL(18,4),
    @imp_pago DECIMAL(18,4), @monto_obj DECIMAL(18,4), @isv DECIMAL(18,4), @nro_fact NVARCHAR(100),
    @moneda NVARCHAR(100), @tasa DECIMAL(18,4), @numcon NVARCHAR(100), @sustraen DECIMAL(18,4),
    @co_islr NVARCHAR(100), @fec_emis DATETIME, @fec_venc DATETIME, @comis5 DECIMAL(18,4),
    @comis6 DECIMAL(18,4), @fact_iva INT, @ret_iva DECIMAL(18,4), @porc_retn DECIMAL(18,4),
    @porc_desc DECIMAL(18,4), @aux01 DECIMAL(18,4), @aux02 NVARCHAR(100), @prov_ter NVARCHAR(100),
    @reng_ter INT, @fec_com DATETIME AS
INSERT INTO cobro_reng (cob_num, reng_num, tp_doc_cob, doc_num, neto, neto_tmp, dppago, dppago_tmp, reng_ncr, co_ven, comis1,
    comis2, comis3, comis4, sign_aju_c, porc_aju_c, por_cob, comi_cob, mont_cob, sino_pago,
    sino_reten, monto_dppago, monto_reten, imp_pago, monto_obj, isv, nro_fact, moneda, tasa, numcon,
    sustraen, co_islr, fec_emis, fec_venc, comis5, comis6, fact_iva, ret_iva, porc_retn, porc_desc,
    aux01, aux02, prov_ter, reng_ter, fec_com)
VALUES (@cob_num, @reng_num, @tp_doc_cob, @doc_num, @neto, @neto_tmp, @dppago, @dppago_tmp, @reng_ncr,
    @co_ven, @comis1, @comis2, @comis3, @comis4, @sign_aju_c, @porc_aju_c, @por_cob, @comi_cob,
    @mont_cob, @sino_pago, @sino_reten, @monto_dppago, @monto_reten, @imp_pago, @monto_obj, @isv,
    @nro_fact, @moneda, @tasa, @numcon, @sustraen, @co_islr, @fec_emis, @fec_venc, @comis5, @comis6,
    @fact_iva, @ret_iva, @porc_retn, @porc_desc, @aux01, @aux02, @prov_ter, @reng_ter, @fec_com)
GO
CREATE PROCEDURE NORVALOR_INTEGRAR_COBRO_TIPO @cob_num INT, @reng_num INT, @tip_cob NVARCHAR(100), @movi INT, @num_doc NVARCHAR(100),
    @mont_doc DECIMAL(18,4), @mont_tmp DECIMAL(18,4), @moneda NVARCHAR(100), @banco NVARCHAR(100),
    @cod_caja NVARCHAR(100), @des_caja NVARCHAR(100), @fec_cheq DATETIME, @nombre_ban NVARCHAR(100),
    @numero NVARCHAR(100), @devuelto BIT, @operador NVARCHAR(100), @clave NVARCHAR(100) AS
INSERT INTO cobro_tipo (cob_num, reng_num, tip_cob, movi, num_doc, mont_doc, mont_tmp, moneda, banco, cod_caja, des_caja,
    fec_cheq, nombre_ban, numero, devuelto, operador, clave)
VALUES (@cob_num, @reng_num, @tip_cob, @movi, @num_doc, @mont_doc, @mont_tmp, @moneda, @banco, @cod_caja,
    @des_caja, @fec_cheq, @nombre_ban, @numero, @devuelto, @operador, @clave)
GO
