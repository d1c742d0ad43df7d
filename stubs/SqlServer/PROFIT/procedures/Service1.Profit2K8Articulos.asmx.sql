CREATE PROCEDURE NORVALOR_GET_ARTICULOS_TRANS @FechaMinima DATE AS
SELECT a.*, ISNULL(i.porc_vent, 0) AS porc_vent FROM articulo a LEFT JOIN impuesto i ON i.tipo = a.tipo_imp WHERE a.fe_us_mo >= @FechaMinima ORDER BY a.co_art
GO
