-- NAF ERP (Oracle) package pv_pkg_inventario_norvalor, its functions as plain procedures of the NAF
-- catalog of the SQL Server stand-in (WSPOS tests and local runs). The first value selected is the
-- function's answer: '0' when done, else the reason.

-- Transfer header from a store to the office (ARINTE), pending ('PEN') until f_traslado_tienda_oficina.
CREATE PROCEDURE f_traslado_tienda_ofc_e @no_cia NVARCHAR(100), @centro NVARCHAR(100), @bod_orig NVARCHAR(100), @bod_dest NVARCHAR(100),
    @periodo NVARCHAR(100), @no_doc_vista NVARCHAR(100), @fecha DATETIME, @no_docu NVARCHAR(100) = NULL, @observ1 NVARCHAR(100),
    @ind_borrado NVARCHAR(100), @tipo_traslado NVARCHAR(100), @estado NVARCHAR(100), @tstamp DATETIME, @codchefer NVARCHAR(100)
AS
SELECT CASE WHEN EXISTS (SELECT 1 FROM ARINTE WHERE NO_CIA = @no_cia AND NO_DOC_VISTA = @no_doc_vista) THEN 'El traslado ' + @no_doc_vista + ' ya existe' ELSE '0' END;
INSERT INTO ARINTE (NO_CIA, CENTRO, NO_DOCU, NO_DOC_VISTA, PERIODO, FECHA, BOD_ORIG, BOD_DEST, OBSERV1, IND_BORRADO, TIPO_TRASLADO, ESTADO, TSTAMP, CODCHEFER)
SELECT @no_cia, @centro, ISNULL(@no_docu, @no_doc_vista), @no_doc_vista, @periodo, @fecha, @bod_orig, @bod_dest, @observ1, @ind_borrado, @tipo_traslado, 'PEN', @tstamp, @codchefer
WHERE NOT EXISTS (SELECT 1 FROM ARINTE WHERE NO_CIA = @no_cia AND NO_DOC_VISTA = @no_doc_vista)
GO

-- One line of that transfer (ARINTL); refused when its header was not sent first.
CREATE PROCEDURE f_traslado_tienda_ofc_d @no_cia NVARCHAR(100), @centro NVARCHAR(100), @bod_orig NVARCHAR(100), @bod_dest NVARCHAR(100),
    @periodo NVARCHAR(100), @no_doc_vista NVARCHAR(100), @clase NVARCHAR(100), @categoria NVARCHAR(100), @no_arti NVARCHAR(100),
    @cantidad DECIMAL(18,4), @unidad_empaque NVARCHAR(100), @razon NVARCHAR(100), @cantidad_empaque DECIMAL(18,4), @p14 NVARCHAR(100) = NULL,
    @p15 NVARCHAR(100) = NULL, @codigo_alterno NVARCHAR(100), @cantidad_pedido DECIMAL(18,4), @unidad_pedido NVARCHAR(100), @estado NVARCHAR(100),
    @tstamp DATETIME, @costo_uni DECIMAL(18,4)
AS
SELECT CASE WHEN EXISTS (SELECT 1 FROM ARINTE WHERE NO_CIA = @no_cia AND NO_DOC_VISTA = @no_doc_vista) THEN '0' ELSE 'No existe el encabezado del traslado ' + @no_doc_vista END;
INSERT INTO ARINTL (NO_CIA, NO_DOCU, BOD_ORIG, BOD_DEST, CLASE, CATEGORIA, NO_ARTI, CANTIDAD, UNIDAD_EMPAQUE, RAZON, CANTIDAD_EMPAQUE, CODIGO_ALTERNO, CANTIDAD_PEDIDO, UNIDAD_PEDIDO, ESTADO, TSTAMP, COSTO_UNI)
SELECT @no_cia, NO_DOCU, @bod_orig, @bod_dest, @clase, @categoria, @no_arti, @cantidad, @unidad_empaque, @razon, @cantidad_empaque, @codigo_alterno, @cantidad_pedido, @unidad_pedido, @estado, @tstamp, @costo_uni
FROM ARINTE WHERE NO_CIA = @no_cia AND NO_DOC_VISTA = @no_doc_vista
GO

-- Closes the company's pending store transfers: they go to the office ('EVD').
CREATE PROCEDURE f_traslado_tienda_oficina @no_cia NVARCHAR(100)
AS
SELECT CASE WHEN EXISTS (SELECT 1 FROM ARINTE WHERE NO_CIA = @no_cia AND ESTADO = 'PEN') THEN '0' ELSE 'No hay traslados pendientes' END;
UPDATE ARINTE SET ESTADO = 'EVD' WHERE NO_CIA = @no_cia AND ESTADO = 'PEN'
GO

-- Marks a transfer sent to a store as received ('APR').
CREATE PROCEDURE f_act_traslado_naf @no_cia NVARCHAR(100), @no_docu NVARCHAR(100), @centro NVARCHAR(100)
AS
SELECT CASE WHEN EXISTS (SELECT 1 FROM ARINTE WHERE NO_CIA = @no_cia AND NO_DOCU = @no_docu) THEN '0' ELSE 'No existe el traslado ' + @no_docu END;
UPDATE ARINTE SET ESTADO = 'APR' WHERE NO_CIA = @no_cia AND NO_DOCU = @no_docu
GO
