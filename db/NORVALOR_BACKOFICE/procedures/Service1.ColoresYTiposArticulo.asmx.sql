CREATE PROCEDURE NORVALOR_COMPOSICION_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_COMPOSICION WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_FORMAGEOMETRICA_Select_FormaGeometricaByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_FORMAGEOMETRICA WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_FormaGeometricaAsigned @Codigo NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO WHERE FormGeom = @Codigo
GO
CREATE PROCEDURE NORVALOR_FORMAGEOMETRICA_SelectRowAll AS
SELECT * FROM NORVALOR_FORMAGEOMETRICA ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_FORMAGEOMETRICA_INSERTorUPDATE @Codigo NVARCHAR(50), @Descripcion NVARCHAR(100), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_FORMAGEOMETRICA SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_FORMAGEOMETRICA (Codigo, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @Codigo, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FORMAGEOMETRICA WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_FORMAGEOMETRICA_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_FORMAGEOMETRICA WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_COLORES_Select_ColoresByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COLORES WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_ColorAsigned @Codigo NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO WHERE Color = @Codigo
GO
CREATE PROCEDURE NORVALOR_COLORES_SelectRowAll AS
SELECT * FROM NORVALOR_COLORES ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_COLORES_INSERTorUPDATE @Codigo NVARCHAR(50), @Descripcion NVARCHAR(100), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_COLORES SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_COLORES (Codigo, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @Codigo, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COLORES WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_COLORES_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_COLORES WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_TIPOARTICULO_Select_TipoByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_TIPOARTICULO WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_TipoAsigned @Codigo NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO WHERE Tipo = @Codigo
GO
CREATE PROCEDURE NORVALOR_TIPOARTICULO_SelectRowAll AS
SELECT * FROM NORVALOR_TIPOARTICULO ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_TIPOARTICULO_INSERTorUPDATE @Codigo NVARCHAR(50), @Descripcion NVARCHAR(100), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_TIPOARTICULO SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_TIPOARTICULO (Codigo, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @Codigo, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TIPOARTICULO WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_TIPOARTICULO_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_TIPOARTICULO WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_MaestroArticuloByCodigo @CodArticulo NVARCHAR(50), @CodListaPrecio NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.GrpArticulo, a.ListaPrecio, a.CodBarra, a.CodigoAlmacenDefault, a.Existencia,
    a.Estatus, a.Impuesto, a.Exento, a.UMVenta, a.FactorUM, a.Pesable, a.TIPO_DIST, a.CANTVENT_AUT, a.Precio,
    a.FechaCreacion, a.FechaModificacion, a.Usuario, a.Disponible, a.Serial, a.HasIMEI, a.NomGrpArticulo,
    a.PorcDescAuto, a.ArtInv, a.ArtVent, a.ArtCompra, a.Bloqueado, a.Cod_Categoria, a.Cod_Clase, a.Categoria, a.Tipo,
    a.Composicion, a.FormGeom, a.Textura, a.DescAdicional, a.Color, a.Medida, a.UndMedida, a.CBM, a.IdSubgrupo,
    a.Subgrupo, a.Departamento, a.Marca, a.Perecedero, a.Lote, a.FechaExpiracion, a.CostoUSD, a.CostoBs,
    a.AlicuotaTransporte, a.AlicuotaImpuesto, a.AlicuotaOtros, a.CostoUnitarioTotalBs, a.CostoUnitarioTotalOM,
    a.IDGrpUndMedida, a.UMCompra, a.FactorUMCompra, a.NomCategoria, a.NomTipo, a.NomComposicion, a.NomFormGeom,
    a.NomTextura, a.NomColor, a.NomMarca, a.CodMoneda, a.PrecioFijo, p.CodigoListaPrecio, p.PrecioBs, p.PrecioUSD
FROM NORVALOR_SAP_ARTICULO a
LEFT JOIN NORVALOR_SAP_PRECIOS p ON p.CodArticulo = a.CodArticulo AND p.CodigoListaPrecio = @CodListaPrecio
WHERE a.CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_Articulo_DeleteRow @CodArticulo NVARCHAR(50) AS
DELETE FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo;
DELETE FROM NORVALOR_SAP_PRECIOS WHERE CodArticulo = @CodArticulo;
DELETE FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo;
DELETE FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_VerificaExistenciaCero @CodArticulo NVARCHAR(50) AS
SELECT ISNULL(SUM(Existencia), 0) AS Existencia FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_Verifica_AnyTransaction @CodArticulo NVARCHAR(50) AS
SELECT (SELECT COUNT(*) FROM NORVALOR_AUDITORIA_STOCK WHERE ItemCode = @CodArticulo)
    + (SELECT COUNT(*) FROM NORVALOR_FACTURALINE WHERE CodArticulo = @CodArticulo) AS Movimientos
GO
