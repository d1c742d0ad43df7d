CREATE PROCEDURE NORVALOR_MARCA_SelectAll AS
SELECT * FROM NORVALOR_MARCA ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_MARCA_Update @Codigo NVARCHAR(50), @Nombre NVARCHAR(100), @FechaModificacion DATE, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_MARCA SET Nombre = @Nombre, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_POSGetNextDepartamentoNumber AS
SELECT MAX(CodDepartamento) AS CodDepartamento FROM NORVALOR_DEPARTAMENTO
GO
CREATE PROCEDURE sp_NORVALOR_DEPARTAMENTO_SelectRow @CodDepartamento NVARCHAR(50) AS
SELECT * FROM NORVALOR_DEPARTAMENTO WHERE CodDepartamento = @CodDepartamento
GO
CREATE PROCEDURE sp_NORVALOR_DEPARTAMENTO_SelectAll AS
SELECT * FROM NORVALOR_DEPARTAMENTO ORDER BY CodDepartamento
GO
CREATE PROCEDURE sp_NORVALOR_DEPARTAMENTO_DeleteRow @CodDepartamento NVARCHAR(50) AS
DELETE FROM NORVALOR_DEPARTAMENTO WHERE CodDepartamento = @CodDepartamento
GO
CREATE PROCEDURE NORVALOR_DEPARTAMENTO_InsertOrUpdateDepartamento @CodDepartamento NVARCHAR(50), @Descripcion NVARCHAR(100),
    @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_DEPARTAMENTO SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodDepartamento = @CodDepartamento;
INSERT INTO NORVALOR_DEPARTAMENTO (CodDepartamento, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodDepartamento, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_DEPARTAMENTO WHERE CodDepartamento = @CodDepartamento)
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_ByDepartamento @Departamento NVARCHAR(50) AS
SELECT CodArticulo, NomArticulo, Departamento FROM NORVALOR_SAP_ARTICULO WHERE Departamento = @Departamento ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_UPDATE_Departamento @Departamento NVARCHAR(50), @DepartamentoNew NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ARTICULO SET Departamento = @DepartamentoNew WHERE Departamento = @Departamento
GO
CREATE PROCEDURE NORVALOR_CATEGORIAS_Select_CategoriaByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_CATEGORIAS WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_CategoriaAsigned @Codigo NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO WHERE Categoria = @Codigo
GO
CREATE PROCEDURE NORVALOR_CATEGORIAS_SelectRowAll AS
SELECT * FROM NORVALOR_CATEGORIAS ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_CATEGORIAS_INSERTorUPDATE @Codigo NVARCHAR(50), @Descripcion NVARCHAR(100), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_CATEGORIAS SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_CATEGORIAS (Codigo, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @Codigo, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CATEGORIAS WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_CATEGORIAS_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_CATEGORIAS WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_TEXTURAS_Select_TexturaByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_TEXTURAS WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_TexturaAsigned @Codigo NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO WHERE Textura = @Codigo
GO
CREATE PROCEDURE NORVALOR_TEXTURAS_SelectRowAll AS
SELECT * FROM NORVALOR_TEXTURAS ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_TEXTURAS_INSERTorUPDATE @Codigo NVARCHAR(50), @Descripcion NVARCHAR(100), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_TEXTURAS SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_TEXTURAS (Codigo, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @Codigo, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TEXTURAS WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_TEXTURA_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_TEXTURAS WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_COMPOSICION_Select_ComposicionByCodigo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COMPOSICION WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_ComposicionAsigned @Codigo NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO WHERE Composicion = @Codigo
GO
CREATE PROCEDURE NORVALOR_COMPOSICION_SelectRowAll AS
SELECT * FROM NORVALOR_COMPOSICION ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_COMPOSICION_INSERTorUPDATE @Codigo NVARCHAR(50), @Descripcion NVARCHAR(100), @FechaCreacion DATETIME, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_COMPOSICION SET Descripcion = @Descripcion, FechaModificacion = @FechaModificacion, Usuario = @Usuario WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_COMPOSICION (Codigo, Descripcion, FechaCreacion, FechaModificacion, Usuario)
SELECT @Codigo, @Descripcion, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COMPOSICION WHERE Codigo = @Codigo)
GO
