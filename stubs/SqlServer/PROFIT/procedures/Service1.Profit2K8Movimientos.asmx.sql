CREATE PROCEDURE NORVALOR_INTEGRAR_MOV_CAJA @mov_num INT, @codigo NVARCHAR(100), @dep_num INT, @reng_num INT, @mov_afec INT,
    @mon_dep DECIMAL(18,4), @origen NVARCHAR(100), @tipo_op NVARCHAR(100), @forma_pag NVARCHAR(100),
    @fecha DATETIME, @doc_num NVARCHAR(100), @descrip NVARCHAR(100), @monto_d DECIMAL(18,4),
    @monto_h DECIMAL(18,4), @cta_egre NVARCHAR(100), @cob_pag INT, @ori_dep BIT, @dep_con INT,
    @banc_tarj NVARCHAR(100), @cod_ingben NVARCHAR(100), @fecha_che DATETIME, @feccom DATETIME,
    @numcom INT, @dis_cen NVARCHAR(250), @moneda NVARCHAR(100), @tasa DECIMAL(18,4),
    @co_us_in NVARCHAR(100), @fe_us_in DATETIME, @co_us_mo NVARCHAR(100), @fe_us_mo DATETIME,
    @co_us_el NVARCHAR(100), @fe_us_el DATETIME, @revisado NVARCHAR(100), @trasnfe NVARCHAR(100),
    @co_sucu NVARCHAR(100), @anulado BIT, @num_turno INT, @movt_ori INT, @movt_gen INT, @tracaja BIT,
    @operador NVARCHAR(100), @clave NVARCHAR(100), @moneda2 NVARCHAR(100), @tasa2 DECIMAL(18,4),
    @aux01 DECIMAL(18,4), @aux02 NVARCHAR(100), @campo1 NVARCHAR(100), @campo2 NVARCHAR(100),
    @campo3 NVARCHAR(100), @campo4 NVARCHAR(100), @doc_sel BIT AS
INSERT INTO mov_caja (mov_num, codigo, dep_num, reng_num, mov_afec, mon_dep, origen, tipo_op, forma_pag, fecha, doc_num,
    descrip, monto_d, monto_h, cta_egre, cob_pag, ori_dep, dep_con, banc_tarj, cod_ingben, fecha_che,
    feccom, numcom, dis_cen, moneda, tasa, co_us_in, fe_us_in, co_us_mo, fe_us_mo, co_us_el,
    fe_us_el, revisado, trasnfe, co_sucu, anulado, num_turno, movt_ori, movt_gen, tracaja, operador,
    clave, moneda2, tasa2, aux01, aux02, campo1, campo2, campo3, campo4, doc_sel)
VALUES (@mov_num, @codigo, @dep_num, @reng_num, @mov_afec, @mon_dep, @origen, @tipo_op, @forma_pag, @fecha,
    @doc_num, @descrip, @monto_d, @monto_h, @cta_egre, @cob_pag, @ori_dep, @dep_con, @banc_tarj,
    @cod_ingben, @fecha_che, @feccom, @numcom, @dis_cen, @moneda, @tasa, @co_us_in, @fe_us_in,
    @co_us_mo, @fe_us_mo, @co_us_el, @fe_us_el, @revisado, @trasnfe, @co_sucu, @anulado, @num_turno,
    @movt_ori, @movt_gen, @tracaja, @operador, @clave, @moneda2, @tasa2, @aux01, @aux02, @campo1,
    @campo2, @campo3, @campo4, @doc_sel)
GO
CREATE PROCEDURE NORVALOR_UPDATE_SALDO_CAJA @cod_caja NVARCHAR(100), @monto DECIMAL(18,4) AS
UPDATE caja SET saldo = ISNULL(saldo, 0) + @monto WHERE cod_caja = @cod_caja
GO
CREATE PROCEDURE NORVALOR_INTEGRAR_MOV_BAN @mov_num INT, @codigo NVARCHAR(100), @dep_num INT, @reng_num INT, @origen NVARCHAR(100),
    @tipo_op NVARCHAR(100), @forma_pag NVARCHAR(100), @fecha DATETIME, @doc_num NVARCHAR(100),
    @descrip NVARCHAR(100), @monto_d DECIMAL(18,4), @monto_h DECIMAL(18,4), @idb DECIMAL(18,4),
    @cta_egre NVARCHAR(100), @cob_pag INT, @ori_dep BIT, @dep_con INT, @fec_con DATETIME,
    @banc_tarj NVARCHAR(100), @cod_ingben NVARCHAR(100), @fecha_che DATETIME, @feccom DATETIME,
    @numcom INT, @dis_cen NVARCHAR(250), @moneda NVARCHAR(100), @tasa DECIMAL(18,4),
    @co_us_in NVARCHAR(100), @fe_us_in DATETIME, @co_us_mo NVARCHAR(100), @fe_us_mo DATETIME,
    @co_us_el NVARCHAR(100), @fe_us_el DATETIME, @revisado NVARCHAR(100), @trasnfe NVARCHAR(100),
    @co_sucu NVARCHAR(100), @anulado BIT, @COMISIONTV DECIMAL(18,4), @IMPUESTOTV DECIMAL(18,4),
    @moneda2 NVARCHAR(100), @tasa2 DECIMAL(18,4), @aux01 DECIMAL(18,4), @aux02 NVARCHAR(100),
    @campo1 NVARCHAR(100), @campo2 NVARCHAR(100), @campo3 NVARCHAR(100), @campo4 NVARCHAR(100) AS
INSERT INTO mov_ban (mov_num, codigo, dep_num, reng_num, origen, tipo_op, forma_pag, fecha, doc_num, descrip, monto_d,
    monto_h, idb, cta_egre, cob_pag, ori_dep, dep_con, fec_con, banc_tarj, cod_ingben, fecha_che,
    feccom, numcom, dis_cen, moneda, tasa, co_us_in, fe_us_in, co_us_mo, fe_us_mo, co_us_el,
    fe_us_el, revisado, trasnfe, co_sucu, anulado, COMISIONTV, IMPUESTOTV, moneda2, tasa2, aux01,
    aux02, campo1, campo2, campo3, campo4)
VALUES (@mov_num, @codigo, @dep_num, @reng_num, @origen, @tipo_op, @forma_pag, @fecha, @doc_num, @descrip,
    @monto_d, @monto_h, @idb, @cta_egre, @cob_pag, @ori_dep, @dep_con, @fec_con, @banc_tarj,
    @cod_ingben, @fecha_che, @feccom, @numcom, @dis_cen, @moneda, @tasa, @co_us_in, @fe_us_in,
    @co_us_mo, @fe_us_mo, @co_us_el, @fe_us_el, @revisado, @trasnfe, @co_sucu, @anulado, @COMISIONTV,
    @IMPUESTOTV, @moneda2, @tasa2, @aux01, @aux02, @campo1, @campo2, @campo3, @campo4)
GO
CREATE PROCEDURE NORVALOR_UPDATE_SALDO_CUENTA_BANCO @cod_cta NVARCHAR(100), @monto DECIMAL(18,4) AS
UPDATE cuenta_bancaria SET saldo = ISNULL(saldo, 0) + @monto WHERE cod_cta = @cod_cta
GO
