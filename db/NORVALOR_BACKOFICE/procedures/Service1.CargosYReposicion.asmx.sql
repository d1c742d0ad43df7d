CREATE PROCEDURE sp_NORVALOR_GRUPO_USUARIOS_InsertOrUpdateUsuarios @Id_Usuario NVARCHAR(50), @CodigoGrupo NVARCHAR(50),
    @NombreGrupo NVARCHAR(100), @ActivarComision BIT, @PorcComision DECIMAL(18,4) AS
UPDATE NORVALOR_GRUPOARTICULO_USUARIOS SET NombreGrupo = @NombreGrupo, ActivarComision = @ActivarComision, PorcComision = @PorcComision
WHERE Id_Usuario = @Id_Usuario AND CodigoGrupo = @CodigoGrupo;
INSERT INTO NORVALOR_GRUPOARTICULO_USUARIOS (Id_Usuario, CodigoGrupo, NombreGrupo, ActivarComision, PorcComision)
SELECT @Id_Usuario, @CodigoGrupo, @NombreGrupo, @ActivarComision, @PorcComision
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPOARTICULO_USUARIOS WHERE Id_Usuario = @Id_Usuario AND CodigoGrupo = @CodigoGrupo)
GO
CREATE PROCEDURE sp_NORVALOR_CARGOS_InsertOrUpdateCargos @Id_Cargo NVARCHAR(50), @Cargo NVARCHAR(100), @ActivarComision BIT,
    @PorcComision DECIMAL(18,4) AS
UPDATE NORVALOR_CARGOS SET Cargo = @Cargo, ActivarComision = @ActivarComision, PorcComision = @PorcComision WHERE Id_Cargo = @Id_Cargo;
INSERT INTO NORVALOR_CARGOS (Id_Cargo, Cargo, ActivarComision, PorcComision)
SELECT @Id_Cargo, @Cargo, @ActivarComision, @PorcComision
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CARGOS WHERE Id_Cargo = @Id_Cargo)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateReposicion @Codigo NVARCHAR(50), @CodigoBarra NVARCHAR(50), @Descripcion NVARCHAR(250),
    @Cantidad DECIMAL(18,4), @CantDias DECIMAL(18,4), @Enviado BIT, @FechaReposicion DATE, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_REPOSICION SET CodigoBarra = @CodigoBarra, Descripcion = @Descripcion, Cantidad = @Cantidad, CantDias = @CantDias,
    Enviado = @Enviado, FechaReposicion = @FechaReposicion, Usuario = @Usuario
WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_REPOSICION (Codigo, CodigoBarra, Descripcion, Cantidad, CantDias, Enviado, FechaReposicion, Usuario)
SELECT @Codigo, @CodigoBarra, @Descripcion, @Cantidad, @CantDias, @Enviado, @FechaReposicion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_REPOSICION WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_POS_UpdateReposicion @Codigo NVARCHAR(50), @Cantidad DECIMAL(18,4) AS
UPDATE NORVALOR_REPOSICION SET Cantidad = @Cantidad WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_POS_DeleteReposicion @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_REPOSICION WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_GRUPO_ARTICULOS_CARGOS_SelectRow @Id_Cargo NVARCHAR(50) AS
SELECT c.Id_Cargo, c.Cargo, c.ActivarComision, c.PorcComision, g.CodigoGrupo, g.NombreGrupo
FROM NORVALOR_CARGOS c INNER JOIN NORVALOR_GRUPOARTICULO_CARGOS g ON g.Id_Cargo = c.Id_Cargo
WHERE c.Id_Cargo = @Id_Cargo ORDER BY g.CodigoGrupo
GO
CREATE PROCEDURE sp_NORVALOR_CARGOS_DeleteRow @Id_Cargo NVARCHAR(50) AS
DELETE FROM NORVALOR_CARGOS WHERE Id_Cargo = @Id_Cargo
GO
CREATE PROCEDURE sp_NORVALOR_GRUPO_CARGOS_DeleteRow @Id_Cargo NVARCHAR(50) AS
DELETE FROM NORVALOR_GRUPOARTICULO_CARGOS WHERE Id_Cargo = @Id_Cargo
GO
CREATE PROCEDURE NORVALOR_CARGOS_SelectRow @Id_Cargo NVARCHAR(50) AS
SELECT * FROM NORVALOR_CARGOS WHERE Id_Cargo = @Id_Cargo
GO
CREATE PROCEDURE NORVALOR_CARGOS_USUARIOS_SelectRow @Id_Usuario NVARCHAR(50) AS
SELECT * FROM NORVALOR_GRUPOARTICULO_USUARIOS WHERE Id_Usuario = @Id_Usuario ORDER BY CodigoGrupo
GO
CREATE PROCEDURE NORVALOR_GRUPO_CARGOS_SelectRow @Id_Cargo NVARCHAR(50) AS
SELECT * FROM NORVALOR_GRUPOARTICULO_CARGOS WHERE Id_Cargo = @Id_Cargo ORDER BY CodigoGrupo
GO
CREATE PROCEDURE sp_NORVALOR_TOTALVENTA_CORTEZ @NCorteZ NVARCHAR(50) AS
SELECT ISNULL(SUM(Total), 0) AS Total FROM NORVALOR_FACTURAHDR WHERE NCorteZ = @NCorteZ AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_EXISTENCIA_NC @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodArticulo NVARCHAR(50), @NumLineas INT AS
SELECT *, Cantidad - ISNULL(CantidadDevuelta, 0) AS CantidadDisponible FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodArticulo = @CodArticulo
    AND NumLineas = @NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_NCREDITO_EXISTENCIA_NC @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodArticulo NVARCHAR(50) AS
SELECT ISNULL(SUM(l.Cantidad), 0) AS Cantidad FROM NORVALOR_NCREDITOLINE l
INNER JOIN NORVALOR_NCREDITOHDR h ON h.NumNota = l.NumNota AND h.CodCaja = l.CodCaja
WHERE h.FacturaAfectada = @NumFactura AND h.CodAperturaFactAfectada = @CodApertura AND h.CodCajaFactAfectada = @CodCaja
    AND l.CodArticulo = @CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_UPDATE_DEVUELTO @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodArticulo NVARCHAR(50), @NumLineas INT AS
UPDATE NORVALOR_FACTURALINE SET Devolucion = 1
WHERE NumFactura = @NumFactura AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodArticulo = @CodArticulo
    AND NumLineas = @NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_UPDATE_CANTIDAD_DEVUELTA @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50),
    @CodCaja NVARCHAR(50), @CodArticulo NVARCHAR(50), @Cantidad DECIMAL(18,4), @NumLineas INT AS
UPDATE NORVALOR_FACTURALINE SET CantidadDevuelta = ISNULL(CantidadDevuelta, 0) + @Cantidad
WHERE NumFactura = @NumFactura AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodArticulo = @CodArticulo
    AND NumLineas = @NumLineas
GO
