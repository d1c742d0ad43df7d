CREATE PROCEDURE NORVALOR_InsertOrUpdate_SecurityFront @UserID NVARCHAR(50), @WindowName NVARCHAR(100), @Mark BIT AS
UPDATE NORVALOR_SEGURIDAD_FRONT SET Mark = @Mark WHERE UserID = @UserID AND WindowName = @WindowName;
INSERT INTO NORVALOR_SEGURIDAD_FRONT (UserID, WindowName, Mark)
SELECT @UserID, @WindowName, @Mark
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SEGURIDAD_FRONT WHERE UserID = @UserID AND WindowName = @WindowName)
GO
CREATE PROCEDURE NORVALOR_InsertOrUpdate_SecurityBackofice @UserID NVARCHAR(50), @WindowName NVARCHAR(100), @Mark BIT AS
UPDATE NORVALOR_SEGURIDAD_BACKOFFICE SET Mark = @Mark WHERE UserID = @UserID AND WindowName = @WindowName;
INSERT INTO NORVALOR_SEGURIDAD_BACKOFFICE (UserID, WindowName, Mark, Assigned)
SELECT @UserID, @WindowName, @Mark, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE UserID = @UserID AND WindowName = @WindowName)
GO
CREATE PROCEDURE SPGetUserLevels AS
SELECT Id_Usuario, Jerarquia, ModificaPermiso FROM NORVALOR_SEGURIDAD_NIVEL ORDER BY Jerarquia, Id_Usuario
GO
CREATE PROCEDURE SPGetSystem_UserLevels AS
SELECT DISTINCT UserID FROM NORVALOR_SEGURIDAD ORDER BY UserID
GO
CREATE PROCEDURE SPLogin @Pass NVARCHAR(100) AS
SELECT u.Id_Usuario, u.Nombre, u.Telefono, u.Correo_Electronico, u.Password1, u.Bloqueado, u.Nivel, u.NomVenSap,
    u.CodVenSap, u.AutorizaTrans, u.ModificaPermiso, u.ActivarComision, u.PorcComision, u.Id_Cargo, u.Cargo, u.Encargado,
    n.Jerarquia
FROM NORVALOR_USUARIOS u LEFT JOIN NORVALOR_SEGURIDAD_NIVEL n ON n.Id_Usuario = u.Nivel
WHERE u.Password1 = @Pass AND u.Bloqueado = 0
GO
CREATE PROCEDURE SPValidaClave @pass NVARCHAR(100), @IdUsuario NVARCHAR(50) AS
SELECT Id_Usuario, Nombre, Nivel FROM NORVALOR_USUARIOS
WHERE Password1 = @pass AND Id_Usuario = @IdUsuario AND Bloqueado = 0
GO
CREATE PROCEDURE SPGetUsersSecurity @UserID NVARCHAR(50) AS
SELECT UserID, WindowName, Mark, Assigned FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE UserID = @UserID ORDER BY WindowName
GO
CREATE PROCEDURE SPGetUserLevelBool @userid NVARCHAR(50) AS
SELECT UserID FROM NORVALOR_SEGURIDAD WHERE UserID = @userid
GO
CREATE PROCEDURE NORVALOR_InsertOrUpdate_SecurityBackoficeAssigned @UserID NVARCHAR(50), @WindowName NVARCHAR(100), @Mark BIT = NULL, @assigned BIT = NULL AS
UPDATE NORVALOR_SEGURIDAD_BACKOFFICE SET Assigned = ISNULL(@assigned, @Mark) WHERE UserID = @UserID AND WindowName = @WindowName;
INSERT INTO NORVALOR_SEGURIDAD_BACKOFFICE (UserID, WindowName, Mark, Assigned)
SELECT @UserID, @WindowName, 0, ISNULL(@assigned, @Mark)
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE UserID = @UserID AND WindowName = @WindowName)
GO
CREATE PROCEDURE NORVALOR_InsertOrUpdate_Security @UserID NVARCHAR(50), @WindowName NVARCHAR(100), @Mark BIT AS
UPDATE NORVALOR_SEGURIDAD SET Mark = @Mark WHERE UserID = @UserID AND WindowName = @WindowName;
INSERT INTO NORVALOR_SEGURIDAD (UserID, WindowName, Mark)
SELECT @UserID, @WindowName, @Mark
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SEGURIDAD WHERE UserID = @UserID AND WindowName = @WindowName)
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_SelectRowSeguridad @Id_Usuario NVARCHAR(50) AS
SELECT Id_Usuario FROM NORVALOR_USUARIOS WHERE Nivel = @Id_Usuario
GO
CREATE PROCEDURE sp_NORVALOR_SEGURIDAD_DeleteRow @UserId NVARCHAR(50) AS
DELETE FROM NORVALOR_SEGURIDAD WHERE UserID = @UserId;
DELETE FROM NORVALOR_SEGURIDAD_FRONT WHERE UserID = @UserId;
DELETE FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE UserID = @UserId
GO
CREATE PROCEDURE SPGetModulosSecurity @Id_App NVARCHAR(50) AS
SELECT DISTINCT WindowName FROM NORVALOR_SEGURIDAD_FRONT WHERE @Id_App = 'FRONT'
UNION
SELECT DISTINCT WindowName FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE @Id_App <> 'FRONT'
ORDER BY WindowName
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_InsertAuditoria
    @IdUsuario NVARCHAR(50), @Fecha DATE, @Modulo NVARCHAR(100), @Accion NVARCHAR(250), @TipoAccion NVARCHAR(50),
    @AprobadoPor NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA (IdUsuario, Fecha, Modulo, Accion, TipoAccion, AprobadoPor)
VALUES (@IdUsuario, @Fecha, @Modulo, @Accion, @TipoAccion, @AprobadoPor)
GO
CREATE PROCEDURE sp_NORVALOR_SAP_INSUFICIENCIA_Insert
    @IdSucursal NVARCHAR(50), @Sucursal NVARCHAR(100), @Almacen NVARCHAR(50), @Articulo NVARCHAR(50),
    @Descripcion NVARCHAR(250), @Cantidad DECIMAL(18,4), @Existencia DECIMAL(18,4), @Diferencia DECIMAL(18,4), @Fecha DATE AS
INSERT INTO NORVALOR_SAP_INSUFICIENCIA (IdSucursal, Sucursal, Almacen, Articulo, Descripcion, Cantidad, Existencia, Diferencia, Fecha)
VALUES (@IdSucursal, @Sucursal, @Almacen, @Articulo, @Descripcion, @Cantidad, @Existencia, @Diferencia, @Fecha)
GO
CREATE PROCEDURE sp_NORVALOR_AUDITORIA_SelectRow @FechaInicio DATE, @FechaFin DATE, @TipoAccion NVARCHAR(50) AS
SELECT * FROM NORVALOR_AUDITORIA
WHERE Fecha >= @FechaInicio AND Fecha <= @FechaFin AND (TipoAccion = @TipoAccion OR ISNULL(@TipoAccion, '') = '')
ORDER BY Fecha
GO
CREATE PROCEDURE sp_NORVALOR_AUDITORIA_SelectTipoAccion AS
SELECT DISTINCT TipoAccion FROM NORVALOR_AUDITORIA ORDER BY TipoAccion
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRow @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY NumLineas;
SELECT * FROM NORVALOR_FACTURAIMPUESTOS WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY CodImpuesto
GO
