CREATE PROCEDURE NORVALOR_NOTIFICACIONES_SMS_DeleteSMS @Telefono NVARCHAR(50) AS
DELETE FROM NORVALOR_NOTIFICACIONES_SMS WHERE Telefono = @Telefono
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateNOTIFICACIONES_SMS
    @Nombre NVARCHAR(100), @Telefono NVARCHAR(50), @ClaveDescuentoMayorParametrizado BIT, @PagoEnOM BIT,
    @FacturacionconDescuento BIT, @CambiodePrecio BIT, @FacturacionenNegativo BIT, @InicioSesionGerente BIT,
    @FechaCreacion DATE, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_NOTIFICACIONES_SMS SET
    Nombre = @Nombre, ClaveDescuentoMayorParametrizado = @ClaveDescuentoMayorParametrizado, PagoEnOM = @PagoEnOM,
    FacturacionconDescuento = @FacturacionconDescuento, CambiodePrecio = @CambiodePrecio,
    FacturacionenNegativo = @FacturacionenNegativo, InicioSesionGerente = @InicioSesionGerente,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE Telefono = @Telefono;
INSERT INTO NORVALOR_NOTIFICACIONES_SMS (
    Nombre, Telefono, ClaveDescuentoMayorParametrizado, PagoEnOM, FacturacionconDescuento, CambiodePrecio,
    FacturacionenNegativo, InicioSesionGerente, FechaCreacion, FechaModificacion, Usuario)
SELECT @Nombre, @Telefono, @ClaveDescuentoMayorParametrizado, @PagoEnOM, @FacturacionconDescuento, @CambiodePrecio,
    @FacturacionenNegativo, @InicioSesionGerente, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_NOTIFICACIONES_SMS WHERE Telefono = @Telefono)
GO
CREATE PROCEDURE SPGetUsersByIDHasAccess @UserID NVARCHAR(50) AS
SELECT Id_Usuario, Nivel FROM NORVALOR_USUARIOS WHERE Id_Usuario = @UserID AND Bloqueado = 0
GO
CREATE PROCEDURE SPGetUsersSecurityByIDHasAccess @nivel NVARCHAR(50), @Window NVARCHAR(100) AS
SELECT WindowName, Mark FROM NORVALOR_SEGURIDAD_BACKOFFICE
WHERE WindowName = @Window AND UserID IN (SELECT Nivel FROM NORVALOR_USUARIOS WHERE Id_Usuario = @nivel)
GO
CREATE PROCEDURE SPGetUsersSecurityByIDHasAccessFRONT @nivel NVARCHAR(50), @Window NVARCHAR(100) AS
SELECT WindowName, Mark FROM NORVALOR_SEGURIDAD_FRONT
WHERE WindowName = @Window AND UserID IN (SELECT Nivel FROM NORVALOR_USUARIOS WHERE Id_Usuario = @nivel AND Bloqueado = 0)
GO
CREATE PROCEDURE SPGetClassSecurityDistinct AS
SELECT DISTINCT UserID FROM NORVALOR_SEGURIDAD_BACKOFFICE ORDER BY UserID
GO
CREATE PROCEDURE NORVALOR_USUARIOS_SelectRow @Id_Usuario NVARCHAR(50) AS
SELECT * FROM NORVALOR_USUARIOS WHERE Id_Usuario = @Id_Usuario
GO
CREATE PROCEDURE NORVALOR_SEGURIDAD_NIVEL_SelectRow @Id_Usuario NVARCHAR(50) AS
SELECT * FROM NORVALOR_SEGURIDAD_NIVEL WHERE Id_Usuario = @Id_Usuario
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_SelectRow @Password1 NVARCHAR(100) AS
SELECT * FROM NORVALOR_USUARIOS WHERE Password1 = @Password1
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_InsertOrUpdateUsuarios
    @Id_Usuario NVARCHAR(50), @Nombre NVARCHAR(100), @Telefono NVARCHAR(50), @Correo_Electronico NVARCHAR(100),
    @Password1 NVARCHAR(100), @Bloqueado BIT, @Nivel NVARCHAR(50), @NomVenSap NVARCHAR(100), @CodVenSap NVARCHAR(50),
    @AutorizaTrans BIT, @ModificaPermiso BIT AS
UPDATE NORVALOR_USUARIOS SET
    Nombre = @Nombre, Telefono = @Telefono, Correo_Electronico = @Correo_Electronico, Password1 = @Password1,
    Bloqueado = @Bloqueado, Nivel = @Nivel, NomVenSap = @NomVenSap, CodVenSap = @CodVenSap,
    AutorizaTrans = @AutorizaTrans, ModificaPermiso = @ModificaPermiso
WHERE Id_Usuario = @Id_Usuario;
INSERT INTO NORVALOR_USUARIOS (
    Id_Usuario, Nombre, Telefono, Correo_Electronico, Password1, Bloqueado, Nivel, NomVenSap, CodVenSap,
    AutorizaTrans, ModificaPermiso, ActivarComision, PorcComision, Encargado)
SELECT @Id_Usuario, @Nombre, @Telefono, @Correo_Electronico, @Password1, @Bloqueado, @Nivel, @NomVenSap, @CodVenSap,
    @AutorizaTrans, @ModificaPermiso, 0, 0, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_USUARIOS WHERE Id_Usuario = @Id_Usuario)
GO
CREATE PROCEDURE sp_NORVALOR_SEGURIDAD_NIVEL_InsertOrUpdateNivelUsuario @Id_Usuario NVARCHAR(50), @Jerarquia INT, @ModificaPermiso BIT AS
UPDATE NORVALOR_SEGURIDAD_NIVEL SET Jerarquia = @Jerarquia, ModificaPermiso = @ModificaPermiso WHERE Id_Usuario = @Id_Usuario;
INSERT INTO NORVALOR_SEGURIDAD_NIVEL (Id_Usuario, Jerarquia, ModificaPermiso)
SELECT @Id_Usuario, @Jerarquia, @ModificaPermiso
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SEGURIDAD_NIVEL WHERE Id_Usuario = @Id_Usuario)
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_DeleteRow @Id_Usuario NVARCHAR(50) AS
DELETE FROM NORVALOR_USUARIOS WHERE Id_Usuario = @Id_Usuario
GO
CREATE PROCEDURE sp_NORVALOR_SEGURIDAD_NIVEL_DeleteRow @Id_Usuario NVARCHAR(50) AS
DELETE FROM NORVALOR_SEGURIDAD_NIVEL WHERE Id_Usuario = @Id_Usuario
GO
CREATE PROCEDURE NORVALOR_USUARIOS_ExisteNivelUsuarioAsignado @Id_Usuario NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_USUARIOS WHERE Nivel = @Id_Usuario
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_SelectAll AS
SELECT Id_Usuario, Nombre FROM NORVALOR_USUARIOS ORDER BY Id_Usuario
GO
CREATE PROCEDURE sp_NORVALOR_SEGURIDAD_NIVEL_SelectAll AS
SELECT * FROM NORVALOR_SEGURIDAD_NIVEL ORDER BY Jerarquia, Id_Usuario
GO
CREATE PROCEDURE SPGetUserLevelBoolFRONT @userid NVARCHAR(50) AS
SELECT UserID FROM NORVALOR_SEGURIDAD_FRONT WHERE UserID = @userid
GO
CREATE PROCEDURE SPGetUserLevelBoolBACKOFFICE @userid NVARCHAR(50) AS
SELECT UserID FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE UserID = @userid
GO
CREATE PROCEDURE SPGetUsersSecurityFRONT @UserID NVARCHAR(50) AS
SELECT UserID, WindowName, Mark FROM NORVALOR_SEGURIDAD_FRONT WHERE UserID = @UserID ORDER BY WindowName
GO
CREATE PROCEDURE SPGetUsersSecurityBACKOFFICE @UserID NVARCHAR(50) AS
SELECT UserID, WindowName, Mark FROM NORVALOR_SEGURIDAD_BACKOFFICE WHERE UserID = @UserID ORDER BY WindowName
GO
