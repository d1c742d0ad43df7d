CREATE PROCEDURE PORTAL_SALDODISPONIBLE_TOTAL @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(100) AS
SELECT @DescripMoneda AS DescripMoneda, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND FormadePago LIKE '%' + @DescripMoneda + '%'
GO
CREATE PROCEDURE PORTAL_SALDODISPONIBLE_SUCURSALES @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(100), @IDSucursal NVARCHAR(50) AS
SELECT @IDSucursal AS IDSucursal, CodCaja, @DescripMoneda AS DescripMoneda, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND FormadePago LIKE '%' + @DescripMoneda + '%'
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE PORTAL_INSERT_UPDATE_PERFIL
    @IdPerfil INT, @PerfilUsuario NVARCHAR(100), @Accesos NVARCHAR(4000), @FechaCreacion DATE, @FechaModificacion DATE,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_PORTAL_PERFIL SET
    PerfilUsuario = @PerfilUsuario, Accesos = @Accesos, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE IdPerfil = @IdPerfil OR (@IdPerfil = 0 AND PerfilUsuario = @PerfilUsuario);
INSERT INTO NORVALOR_PORTAL_PERFIL (IdPerfil, PerfilUsuario, Accesos, FechaCreacion, FechaModificacion, Usuario)
SELECT (SELECT ISNULL(MAX(IdPerfil), 0) + 1 FROM NORVALOR_PORTAL_PERFIL), @PerfilUsuario, @Accesos, @FechaCreacion,
    @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PORTAL_PERFIL WHERE IdPerfil = @IdPerfil OR PerfilUsuario = @PerfilUsuario);
SELECT * FROM NORVALOR_PORTAL_PERFIL WHERE IdPerfil = @IdPerfil OR (@IdPerfil = 0 AND PerfilUsuario = @PerfilUsuario)
GO
CREATE PROCEDURE PORTAL_ELIMINAR_PERFIL @IdPerfil INT AS
DELETE FROM NORVALOR_PORTAL_PERFIL WHERE IdPerfil = @IdPerfil
GO
CREATE PROCEDURE PORTAL_PERFILES_ALL AS
SELECT * FROM NORVALOR_PORTAL_PERFIL ORDER BY IdPerfil
GO
CREATE PROCEDURE PORTAL_PERFIL_BY_ID @IdPerfil INT AS
SELECT * FROM NORVALOR_PORTAL_PERFIL WHERE IdPerfil = @IdPerfil
GO
CREATE PROCEDURE PORTAL_INSERT_UPDATE_USUARIO
    @Id_Usuario INT, @Usuario NVARCHAR(50), @Password NVARCHAR(100), @Perfil NVARCHAR(100), @FechaCreacion DATE,
    @FechaModificacion DATE, @UsuarioSistema NVARCHAR(50) AS
UPDATE NORVALOR_PORTAL_USUARIO SET
    Usuario = @Usuario, Password = @Password, Perfil = @Perfil, FechaModificacion = @FechaModificacion, UsuarioSistema = @UsuarioSistema
WHERE Id_Usuario = @Id_Usuario OR (@Id_Usuario = 0 AND Usuario = @Usuario);
INSERT INTO NORVALOR_PORTAL_USUARIO (Id_Usuario, Usuario, Password, Perfil, FechaCreacion, FechaModificacion, UsuarioSistema)
SELECT (SELECT ISNULL(MAX(Id_Usuario), 0) + 1 FROM NORVALOR_PORTAL_USUARIO), @Usuario, @Password, @Perfil, @FechaCreacion,
    @FechaModificacion, @UsuarioSistema
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PORTAL_USUARIO WHERE Id_Usuario = @Id_Usuario OR Usuario = @Usuario);
SELECT * FROM NORVALOR_PORTAL_USUARIO WHERE Id_Usuario = @Id_Usuario OR (@Id_Usuario = 0 AND Usuario = @Usuario)
GO
CREATE PROCEDURE PORTAL_USUARIOS_ALL AS
SELECT u.*, p.Accesos FROM NORVALOR_PORTAL_USUARIO u LEFT JOIN NORVALOR_PORTAL_PERFIL p ON p.PerfilUsuario = u.Perfil
ORDER BY u.Id_Usuario
GO
CREATE PROCEDURE PORTAL_ELIMINAR_USUARIO @IdUsuario INT AS
DELETE FROM NORVALOR_PORTAL_USUARIO WHERE Id_Usuario = @IdUsuario
GO
CREATE PROCEDURE PORTAL_USUARIO_BY_ID @IdUsuario INT AS
SELECT * FROM NORVALOR_PORTAL_USUARIO WHERE Id_Usuario = @IdUsuario
GO
CREATE PROCEDURE PORTAL_LOGIN @NombreUsuario NVARCHAR(50), @Password NVARCHAR(100) AS
SELECT u.Id_Usuario, u.Usuario, u.Perfil, p.IdPerfil, p.Accesos
FROM NORVALOR_PORTAL_USUARIO u LEFT JOIN NORVALOR_PORTAL_PERFIL p ON p.PerfilUsuario = u.Perfil
WHERE u.Usuario = @NombreUsuario AND u.Password = @Password
GO
CREATE PROCEDURE PORTAL_DOLARES_BY_GLOBAL @FechaInicio DATE, @FechaFinal DATE, @IDSucursal NVARCHAR(50) AS
SELECT @IDSucursal AS IDSucursal, CodCaja, FormadePago, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND MontoUSD <> 0 AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
GROUP BY CodCaja, FormadePago ORDER BY CodCaja, FormadePago
GO
CREATE PROCEDURE PORTAL_TOTALDOLARES_GLOBAL @FechaInicio DATE, @FechaFinal DATE, @IDSucursal NVARCHAR(50) AS
SELECT @IDSucursal AS IDSucursal, ISNULL(SUM(MontoUSD), 0) AS TotalDolares FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE PORTAL_EXISTENCIA_ARTICULO_TODOS_ALMACENES2 @Rango NVARCHAR(50), @CodAlmacen NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodigoAlmacen = @CodAlmacen AND e.CodArticulo LIKE ISNULL(@Rango, '') + '%'
ORDER BY e.CodArticulo
GO
CREATE PROCEDURE PORTAL_EXISTENCIA_ARTICULO_TODOS_ALMACENES @Rango NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodArticulo LIKE ISNULL(@Rango, '') + '%'
ORDER BY e.CodArticulo, e.CodigoAlmacen
GO
CREATE PROCEDURE PORTAL_TOTALDOLARES_POR_SUCURSAL @FechaInicio DATE, @FechaFinal DATE, @IDSucursal NVARCHAR(50), @ComentarioUSD NVARCHAR(250) AS
SELECT @IDSucursal AS IDSucursal, ISNULL(SUM(MontoUSD), 0) AS TotalDolares FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND ComentarioUSD = @ComentarioUSD AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDA_SelectRowConsolidado @NroTransaccion NVARCHAR(50), @EnviadoASAP BIT AS
SELECT * FROM NORVALOR_BOVEDAHDR WHERE NroPase = @NroTransaccion AND ISNULL(Contabilizado, 0) = @EnviadoASAP;
SELECT * FROM NORVALOR_BOVEDALINE WHERE NroPase = @NroTransaccion ORDER BY NroLinea
GO
CREATE PROCEDURE PORTAL_INTERFAZ_INICIO @FechaInicio DATETIME, @FechaFinal DATETIME, @ComentarioUSD NVARCHAR(250) AS
SELECT COUNT(*) AS CantidadFacturas, ISNULL(SUM(Total), 0) AS TotalVentas FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0;
SELECT CodFPago, FormadePago, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal)
GROUP BY CodFPago, FormadePago ORDER BY CodFPago;
SELECT ISNULL(SUM(MontoUSD), 0) AS TotalDolares FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND ComentarioUSD = @ComentarioUSD
GO
CREATE PROCEDURE PORTAL_INTERFAZ_INICIO_POR_SUCURSAL @FechaInicio DATETIME, @FechaFinal DATETIME, @ComentarioUSD NVARCHAR(250),
    @IDSucursal NVARCHAR(50), @HoraInicio NVARCHAR(20), @HoraFinal NVARCHAR(20) AS
SELECT @IDSucursal AS IDSucursal, COUNT(*) AS CantidadFacturas, ISNULL(SUM(Total), 0) AS TotalVentas FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
    AND Hora BETWEEN @HoraInicio AND @HoraFinal AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0;
SELECT CodFPago, FormadePago, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE l
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
    AND EXISTS (SELECT 1 FROM NORVALOR_COBROSHDR h WHERE h.NroCobro = l.NroCobro AND h.CodCaja = l.CodCaja AND h.Hora BETWEEN @HoraInicio AND @HoraFinal)
GROUP BY CodFPago, FormadePago ORDER BY CodFPago;
SELECT ISNULL(SUM(MontoUSD), 0) AS TotalDolares FROM NORVALOR_COBROSLINE l
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND ComentarioUSD = @ComentarioUSD AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
    AND EXISTS (SELECT 1 FROM NORVALOR_COBROSHDR h WHERE h.NroCobro = l.NroCobro AND h.CodCaja = l.CodCaja AND h.Hora BETWEEN @HoraInicio AND @HoraFinal)
GO
CREATE PROCEDURE PORTAL_INTERFAZ_INVENTARIO @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT CodArticulo, Descripcion, SUM(Cantidad) AS Cantidad FROM NORVALOR_FACTURALINE l
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY CodArticulo, Descripcion ORDER BY SUM(Cantidad) DESC, CodArticulo
GO
CREATE PROCEDURE PORTAL_INTERFAZ_INVENTARIO_POR_GRUPO @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50),
    @IdGrupo NVARCHAR(50), @Rango INT AS
SELECT TOP (@Rango) l.CodArticulo, l.Descripcion, SUM(l.Cantidad) AS Cantidad
FROM NORVALOR_FACTURALINE l JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFinal) AND a.GrpArticulo = @IdGrupo
    AND l.CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IdSucursal) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY l.CodArticulo, l.Descripcion ORDER BY SUM(l.Cantidad) DESC, l.CodArticulo
GO
CREATE PROCEDURE PORTAL_INTERFAZ_INICIO_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @CodigoCaja NVARCHAR(50),
    @IDSucursal NVARCHAR(50), @HoraInicio NVARCHAR(20), @HoraFinal NVARCHAR(20) AS
SELECT CodCaja, COUNT(*) AS CantidadFacturas, ISNULL(SUM(Total), 0) AS TotalVentas FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodigoCaja AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
    AND Hora BETWEEN @HoraInicio AND @HoraFinal AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GROUP BY CodCaja;
SELECT CodFPago, FormadePago, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE l
WHERE CodCaja = @CodigoCaja AND Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IDSucursal)
    AND EXISTS (SELECT 1 FROM NORVALOR_COBROSHDR h WHERE h.NroCobro = l.NroCobro AND h.CodCaja = l.CodCaja AND h.Hora BETWEEN @HoraInicio AND @HoraFinal)
GROUP BY CodFPago, FormadePago ORDER BY CodFPago
GO
