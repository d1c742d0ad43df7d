CREATE PROCEDURE sp_NORVALOR_COTIZACIONLINE_SelectRowSeleccion_New @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COTIZACIONLINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_SAP_LISTAPRECIOS_BY_CODIGO @Cadena NVARCHAR(50) AS
SELECT p.CodigoListaPrecio, l.NombreListaPrecio, p.CodArticulo, a.NomArticulo, a.Impuesto, ISNULL(i.PorcImpuesto, 0) AS PorcImpuesto,
    p.PrecioBs, p.PrecioUSD, p.PrecioBs * (1 + ISNULL(i.PorcImpuesto, 0) / 100) AS PrecioBsConImpuesto,
    p.PrecioUSD * (1 + ISNULL(i.PorcImpuesto, 0) / 100) AS PrecioUSDConImpuesto
FROM NORVALOR_SAP_PRECIOS p
LEFT JOIN NORVALOR_SAP_LISTAPRECIO l ON l.CodigoListaPrecio = p.CodigoListaPrecio
LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = p.CodArticulo
LEFT JOIN NORVALOR_SAP_IMPUESTOS i ON i.CodigoImpuesto = a.Impuesto
WHERE p.CodArticulo = @Cadena
ORDER BY p.CodigoListaPrecio
GO
CREATE PROCEDURE NORVALOR_EXISTENCIA_ALMACEN_BY_CODIGO @Cadena NVARCHAR(50) AS
SELECT e.CodArticulo, e.CodigoAlmacen, a.NombreAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ALMACEN a ON a.CodigoAlmacen = e.CodigoAlmacen
WHERE e.CodArticulo = @Cadena
ORDER BY e.CodigoAlmacen
GO
CREATE PROCEDURE sp_norvalor_CambioAlmacenPedidoMovil @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50) AS
SELECT CodArticulo, CodigoAlmacen, Existencia FROM NORVALOR_EXISTENCIA
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen
GO
CREATE PROCEDURE sp_GetAlmacenesSAPB1Movil AS
SELECT CodigoAlmacen, NombreAlmacen FROM NORVALOR_SAP_ALMACEN ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCIONES_MOVIL @CodArticulo NVARCHAR(50) AS
SELECT h.Codigo, h.Descripcion, h.MensajePromo, h.FechaInicio, h.FechaFin, h.CodTipoPromo,
    l.NroLinea, l.CantidadVenta, l.CantidadPagar, l.PorcDescuento, l.PrecioPagar
FROM NORVALOR_PROMOCIONHDR h
JOIN NORVALOR_PROMOCIONLINE l ON l.Codigo = h.Codigo
JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = @CodArticulo
WHERE h.Estatus = 1 AND (a.GrpArticulo = h.CodGrupoArticulo OR a.IdSubgrupo = h.CodSubGrupo OR a.Marca = h.CodMarca
    OR a.Departamento = h.CodDepartamento OR a.Cod_Categoria = h.CodCategoria OR a.Composicion = h.CodComposicion)
ORDER BY h.Codigo, l.NroLinea
GO
CREATE PROCEDURE NORVALOR_FACTURAHDR_en_Espera_Movil @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1
GO
CREATE PROCEDURE sp_norvalorFacturasEnEsperaByCodclient @Cadena NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE CodCliente = @Cadena AND EnEspera = 1 ORDER BY NumFactura
GO
CREATE PROCEDURE NORVALOR_FACTURALINE_en_Espera_Movil @NumFactura NVARCHAR(50) AS
SELECT l.* FROM NORVALOR_FACTURALINE l
WHERE l.NumFactura = @NumFactura AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h
    WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND h.EnEspera = 1)
ORDER BY l.NumLineas
GO
CREATE PROCEDURE SPGetUsersSecurityFrontByID @UserID NVARCHAR(50), @WindowName NVARCHAR(100) AS
SELECT s.WindowName, s.Mark FROM NORVALOR_SEGURIDAD_FRONT s
WHERE s.WindowName = @WindowName AND s.UserID IN (SELECT Nivel FROM NORVALOR_USUARIOS WHERE Id_Usuario = @UserID)
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTES_SelectRowRifMovil @Rif NVARCHAR(50) AS
SELECT * FROM NORVALOR_CLIENTE WHERE CodCliente = @Rif OR RifCliente = @Rif
GO
