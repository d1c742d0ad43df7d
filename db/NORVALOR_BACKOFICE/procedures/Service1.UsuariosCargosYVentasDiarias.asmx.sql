CREATE PROCEDURE SPGetUsersSecurityByIDToChangePrice @UserID NVARCHAR(50) AS
SELECT s.WindowName, s.Mark FROM NORVALOR_SEGURIDAD_FRONT s
WHERE s.WindowName LIKE '%Precio%' AND s.Mark = 1
    AND s.UserID IN (SELECT Nivel FROM NORVALOR_USUARIOS WHERE Id_Usuario = @UserID AND Bloqueado = 0)
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_InsertOrUpdateUsuariosCargos
    @Id_Usuario NVARCHAR(50), @Nombre NVARCHAR(100), @Telefono NVARCHAR(50), @Correo_Electronico NVARCHAR(100),
    @Password1 NVARCHAR(100), @Bloqueado BIT, @Nivel NVARCHAR(50), @NomVenSap NVARCHAR(100), @CodVenSap NVARCHAR(50),
    @AutorizaTrans BIT, @ActivarComision BIT, @PorcComision DECIMAL(18,4), @Id_Cargo NVARCHAR(50), @Cargo NVARCHAR(100),
    @Encargado BIT AS
UPDATE NORVALOR_USUARIOS SET
    Nombre = @Nombre, Telefono = @Telefono, Correo_Electronico = @Correo_Electronico, Password1 = @Password1,
    Bloqueado = @Bloqueado, Nivel = @Nivel, NomVenSap = @NomVenSap, CodVenSap = @CodVenSap, AutorizaTrans = @AutorizaTrans,
    ActivarComision = @ActivarComision, PorcComision = @PorcComision, Id_Cargo = @Id_Cargo, Cargo = @Cargo, Encargado = @Encargado
WHERE Id_Usuario = @Id_Usuario;
INSERT INTO NORVALOR_USUARIOS (
    Id_Usuario, Nombre, Telefono, Correo_Electronico, Password1, Bloqueado, Nivel, NomVenSap, CodVenSap, AutorizaTrans,
    ModificaPermiso, ActivarComision, PorcComision, Id_Cargo, Cargo, Encargado)
SELECT @Id_Usuario, @Nombre, @Telefono, @Correo_Electronico, @Password1, @Bloqueado, @Nivel, @NomVenSap, @CodVenSap,
    @AutorizaTrans, 0, @ActivarComision, @PorcComision, @Id_Cargo, @Cargo, @Encargado
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_USUARIOS WHERE Id_Usuario = @Id_Usuario)
GO
CREATE PROCEDURE NORVALOR_GetCargosUsuariosArticulos_SelectAll @Id_Usuario NVARCHAR(50), @Id_Cargo NVARCHAR(50), @Id_Encargado NVARCHAR(50) AS
SELECT Numero, ManejaComision FROM NORVALOR_PARAMETRIZACIONES;
SELECT * FROM NORVALOR_GRUPOARTICULO_CARGOS WHERE Id_Cargo = @Id_Cargo ORDER BY CodigoGrupo;
SELECT g.* FROM NORVALOR_GRUPOARTICULO_CARGOS g JOIN NORVALOR_USUARIOS u ON u.Id_Cargo = g.Id_Cargo
WHERE u.Id_Usuario = @Id_Encargado AND u.Encargado = 1 ORDER BY g.CodigoGrupo;
SELECT g.* FROM NORVALOR_GRUPOARTICULO_CARGOS g JOIN NORVALOR_USUARIOS u ON u.Id_Cargo = g.Id_Cargo
WHERE u.Id_Usuario = @Id_Usuario ORDER BY g.CodigoGrupo
GO
CREATE PROCEDURE sp_NORVALOR_USUARIO_Encargado_SelectAll AS
SELECT Id_Usuario, Nombre, Encargado FROM NORVALOR_USUARIOS ORDER BY Id_Usuario
GO
CREATE PROCEDURE sp_NORVALOR_ENCARGADO_SelectAll AS
SELECT * FROM NORVALOR_USUARIOS WHERE Encargado = 1 ORDER BY Id_Usuario
GO
CREATE PROCEDURE SP_DataUserLogin @Pass NVARCHAR(100) AS
SELECT Id_Usuario, Nombre, Nivel, Id_Cargo, Cargo, Encargado, ActivarComision, PorcComision, CodVenSap, NomVenSap
FROM NORVALOR_USUARIOS WHERE Password1 = @Pass AND Bloqueado = 0
GO
CREATE PROCEDURE SP_DataUserSelected @Id_Usuario NVARCHAR(50) AS
SELECT Id_Usuario, Nombre, Id_Cargo, Cargo, Encargado, ActivarComision, PorcComision
FROM NORVALOR_USUARIOS WHERE Id_Usuario = @Id_Usuario
GO
CREATE PROCEDURE SP_NombreVendSAP @NomVendSap NVARCHAR(100) AS
SELECT DISTINCT CodVenSap, NomVenSap FROM NORVALOR_USUARIOS WHERE NomVenSap = @NomVendSap
GO
CREATE PROCEDURE sp_NORVALOR_COBROLINE_DetallePagoBancosXCaja @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT CodCaja, NombreBanco, FormadePago, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE
WHERE CodCaja = @CodCaja AND Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin)
GROUP BY CodCaja, NombreBanco, FormadePago ORDER BY NombreBanco, FormadePago
GO
CREATE PROCEDURE sp_NORVALOR_COBROLINE_DetallePagoBancos @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT NombreBanco, FormadePago, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin)
GROUP BY NombreBanco, FormadePago ORDER BY NombreBanco, FormadePago
GO
CREATE PROCEDURE sp_NORVALOR_VentasDiarias @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT CodCaja, COUNT(*) AS Facturas, SUM(Total) AS Total FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(EnEspera, 0) = 0
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_GetExistenciaPOS @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50) AS
SELECT CodArticulo, CodigoAlmacen, Existencia FROM NORVALOR_EXISTENCIA
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen
GO
CREATE PROCEDURE sp_NORVALOR_FUERAEXISTENCIA_InsertAuditoria
    @IdUsuario NVARCHAR(50), @Sucursal NVARCHAR(100), @NroDocumento NVARCHAR(50), @CodBarra NVARCHAR(50),
    @Descripcion NVARCHAR(250), @Cantidad DECIMAL(18,4), @Existencia DECIMAL(18,4), @Fecha DATETIME,
    @AprobadoPor NVARCHAR(50), @Modulo NVARCHAR(100), @CodArticulo NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA_FUERAEXISTENCIA (
    IdUsuario, Sucursal, NroDocumento, CodBarra, Descripcion, Cantidad, Existencia, Fecha, AprobadoPor, Modulo, CodArticulo)
VALUES (@IdUsuario, @Sucursal, @NroDocumento, @CodBarra, @Descripcion, @Cantidad, @Existencia, @Fecha, @AprobadoPor, @Modulo, @CodArticulo)
GO
CREATE PROCEDURE sp_NORVALOR_AUDITORIA_VENTA_DeleteRow @IdUsuario NVARCHAR(50), @NroDocumento NVARCHAR(50) AS
DELETE FROM NORVALOR_AUDITORIA_FUERAEXISTENCIA WHERE IdUsuario = @IdUsuario AND NroDocumento = @NroDocumento
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACIONES_SelectAll AS
SELECT * FROM NORVALOR_PARAMETRIZACIONES;
SELECT * FROM NORVALOR_PARAMETRIZACION_ALMACENES ORDER BY CodigoAlmacen;
SELECT Numero, DiasvigenciaNotaCredito, CantdiasvigenciaNC FROM NORVALOR_PARAMETRIZACIONES;
SELECT s.CodigoSucursal, s.NombreSucursal, ISNULL(s.Principal, 0) AS Principal
FROM NORVALOR_PARAMETRIZACIONES p LEFT JOIN NORVALOR_PARAMETRIZACION_SUCURSAL s ON 1 = 1
GO
