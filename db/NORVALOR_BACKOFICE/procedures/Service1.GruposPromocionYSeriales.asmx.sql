CREATE PROCEDURE sp_NORVALOR_PROMOCIONGRUPOLINE_SelectRowByTipoAccion @CodGrupoPromo NVARCHAR(50), @TipoAccion NVARCHAR(50) AS
SELECT L.CodGrupoPromo, L.CodArticulo, A.NomArticulo, L.TipoAccion FROM NORVALOR_GRUPOPROMOCIONLINE L
LEFT JOIN NORVALOR_SAP_ARTICULO A ON A.CodArticulo = L.CodArticulo
WHERE L.CodGrupoPromo = @CodGrupoPromo AND L.TipoAccion = @TipoAccion ORDER BY L.CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_SelectAll_BuscadorPromociones AS
SELECT CodigoListaPrecio, NombreListaPrecio FROM NORVALOR_SAP_LISTAPRECIO ORDER BY CodigoListaPrecio
GO
CREATE PROCEDURE NORVALOR_POSGetNextGrupoPromocionNumber AS
SELECT MAX(CodGrupoPromo) FROM NORVALOR_GRUPOPROMOCIONHDR
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCIONGRUPOHDR_SelectRowBuscador AS
SELECT CodGrupoPromo, Descripcion FROM NORVALOR_GRUPOPROMOCIONHDR ORDER BY CodGrupoPromo
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCIONGRUPOHDR_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_GRUPOPROMOCIONHDR WHERE CodGrupoPromo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCIONGRUPO_SelectAll_ByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_GRUPOPROMOCIONHDR WHERE CodGrupoPromo = @Codigo;
SELECT L.CodGrupoPromo, L.CodArticulo, A.NomArticulo, L.TipoAccion FROM NORVALOR_GRUPOPROMOCIONLINE L
LEFT JOIN NORVALOR_SAP_ARTICULO A ON A.CodArticulo = L.CodArticulo
WHERE L.CodGrupoPromo = @Codigo ORDER BY L.CodArticulo
GO
CREATE PROCEDURE NORVALOR_GRUPOPROMOCIONHDR_InsertOrUpdate @CodGrupoPromo NVARCHAR(50), @Descripcion NVARCHAR(250),
    @CodGrupoArticulo NVARCHAR(50), @CodSubGrupo NVARCHAR(50), @CodMarca NVARCHAR(50), @CodDepartamento NVARCHAR(50),
    @CodCategoria NVARCHAR(50), @CodComposicion NVARCHAR(50), @SoloArticuloSelecionados BIT AS
UPDATE NORVALOR_GRUPOPROMOCIONHDR SET Descripcion = @Descripcion, CodGrupoArticulo = @CodGrupoArticulo,
    CodSubGrupo = @CodSubGrupo, CodMarca = @CodMarca, CodDepartamento = @CodDepartamento, CodCategoria = @CodCategoria,
    CodComposicion = @CodComposicion, SoloArticuloSelecionados = @SoloArticuloSelecionados
WHERE CodGrupoPromo = @CodGrupoPromo;
INSERT INTO NORVALOR_GRUPOPROMOCIONHDR (CodGrupoPromo, Descripcion, CodGrupoArticulo, CodSubGrupo, CodMarca,
    CodDepartamento, CodCategoria, CodComposicion, SoloArticuloSelecionados)
SELECT @CodGrupoPromo, @Descripcion, @CodGrupoArticulo, @CodSubGrupo, @CodMarca, @CodDepartamento, @CodCategoria,
    @CodComposicion, @SoloArticuloSelecionados
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPOPROMOCIONHDR WHERE CodGrupoPromo = @CodGrupoPromo)
GO
CREATE PROCEDURE NORVALOR_GRUPOPROMOCIONLINE_DELETE_BY_CODIGO @CodGrupoPromo NVARCHAR(50) AS
DELETE FROM NORVALOR_GRUPOPROMOCIONLINE WHERE CodGrupoPromo = @CodGrupoPromo
GO
CREATE PROCEDURE NORVALOR_GRUPOPROMOCIONLINE_INSERT @CodGrupoPromo NVARCHAR(50), @CodArticulo NVARCHAR(50), @TipoAccion NVARCHAR(50) AS
INSERT INTO NORVALOR_GRUPOPROMOCIONLINE (CodGrupoPromo, CodArticulo, TipoAccion) VALUES (@CodGrupoPromo, @CodArticulo, @TipoAccion)
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllArticulo AS
SELECT CodArticulo, NomArticulo, CodBarra, UMVenta FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_EXISTENCIA_ByCodArticulo @CodArticulo NVARCHAR(50) AS
SELECT CodArticulo, CodigoAlmacen, Existencia FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_SOLICITUD_TRANSFERENCIA_selectAll AS
SELECT * FROM NORVALOR_SOLICITUD_TRASLADO ORDER BY IdSolicitud, CodArticulo
GO
CREATE PROCEDURE NORVALOR_SOLICITUD_TRANSFERENCIA_By_ID @IdSolicitud NVARCHAR(50) AS
SELECT * FROM NORVALOR_SOLICITUD_TRASLADO WHERE IdSolicitud = @IdSolicitud ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_INSERTAR_SOLICITUD_TRASLADO_ALL @IdSolicitud NVARCHAR(50), @CodBarra NVARCHAR(50),
    @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(100), @Cantidad INT, @SucOrigen NVARCHAR(50), @SucDestino NVARCHAR(50),
    @Fecha DATETIME, @Enviado BIT AS
UPDATE NORVALOR_SOLICITUD_TRASLADO SET CodBarra = @CodBarra, NomArticulo = @NomArticulo, Cantidad = @Cantidad,
    SucOrigen = @SucOrigen, SucDestino = @SucDestino, Fecha = @Fecha, Enviado = @Enviado
WHERE IdSolicitud = @IdSolicitud AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SOLICITUD_TRASLADO (IdSolicitud, CodBarra, CodArticulo, NomArticulo, Cantidad, SucOrigen, SucDestino, Fecha, Enviado)
SELECT @IdSolicitud, @CodBarra, @CodArticulo, @NomArticulo, @Cantidad, @SucOrigen, @SucDestino, @Fecha, @Enviado
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SOLICITUD_TRASLADO WHERE IdSolicitud = @IdSolicitud AND CodArticulo = @CodArticulo)
GO
CREATE PROCEDURE NORVALOR_SOLICITUD_TRASLADO_GetNextId AS
SELECT ISNULL(MAX(CAST(IdSolicitud AS INT)), 0) + 1 FROM NORVALOR_SOLICITUD_TRASLADO
GO
CREATE PROCEDURE NorvalorHdrSerialSelectAll @Codigo NVARCHAR(50) = NULL AS
SELECT Codigo, CodArticulo, NombreArticulo, COUNT(*) AS Cantidad FROM NORVALOR_SAP_SERIALES
WHERE @Codigo IS NULL OR Codigo = @Codigo GROUP BY Codigo, CodArticulo, NombreArticulo ORDER BY Codigo, CodArticulo
GO
CREATE PROCEDURE NorvalorArticuloSeleccionadoSerializacion @Codigo NVARCHAR(50) AS
SELECT DISTINCT S.CodArticulo, S.NombreArticulo, S.Serializado, S.HasImei FROM NORVALOR_SAP_SERIALES S
WHERE S.Codigo = @Codigo ORDER BY S.CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_Serial_SelectRow @Codigo NVARCHAR(50) AS
SELECT CodArticulo, NomArticulo, CodBarra, Serial, HasIMEI FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_Serial_LINE_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_SERIALES WHERE CodArticulo = @Codigo ORDER BY Serial
GO
CREATE PROCEDURE NorvalorSerialHdrSelectRow @Codigo NVARCHAR(50) AS
SELECT DISTINCT Codigo, CodArticulo, NombreArticulo FROM NORVALOR_SAP_SERIALES WHERE Codigo = @Codigo ORDER BY CodArticulo
GO
CREATE PROCEDURE NorvalorSerialLineSelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_SERIALES WHERE Codigo = @Codigo ORDER BY CodArticulo, Serial
GO
CREATE PROCEDURE sp_NORVALOR_Articulo_BusquedaWithSerial AS
SELECT CodArticulo, NomArticulo, CodBarra, Serial, HasIMEI FROM NORVALOR_SAP_ARTICULO
WHERE Serial = 'SI' OR HasIMEI = 1 ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_SearchSerialByCodArticle @CodArticle NVARCHAR(50), @Almacen NVARCHAR(50) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticle AND Almacen = @Almacen AND Disponible = 1 AND ISNULL(Serial, '') <> '' ORDER BY Serial
GO
CREATE PROCEDURE NORVALOR_UpdateSerialAvailability @CodArticulo NVARCHAR(50), @CodAlmacen NVARCHAR(50), @CodSerial NVARCHAR(100), @Available BIT AS
UPDATE NORVALOR_SAP_SERIALES SET Disponible = @Available
WHERE CodArticulo = @CodArticulo AND Almacen = @CodAlmacen AND Serial = @CodSerial
GO
CREATE PROCEDURE NORVALOR_UpdateIMEIDisponible @CodArticulo NVARCHAR(50), @CodAlmacen NVARCHAR(50), @IMEI NVARCHAR(100), @Available BIT AS
UPDATE NORVALOR_SAP_SERIALES SET Disponible = @Available
WHERE CodArticulo = @CodArticulo AND Almacen = @CodAlmacen AND Imei = @IMEI
GO
