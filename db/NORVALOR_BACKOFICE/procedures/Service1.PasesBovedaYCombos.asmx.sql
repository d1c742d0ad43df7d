CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_InsertUpdate @NroPase NVARCHAR(250), @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Fecha DATETIME, @Monto DECIMAL(18,4), @Usuario NVARCHAR(250), @Autorizado NVARCHAR(250), @Recibido NVARCHAR(250), @Contabilizado BIT, @Rechazado BIT, @FechaContabilizado DATETIME, @Comentario NVARCHAR(250), @Comentario1 NVARCHAR(250), @CodBovedaPrincipal NVARCHAR(250), @NombreBoveda NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250) AS
UPDATE NORVALOR_BOVEDAHDR SET CodApertura = @CodApertura, NomCaja = @NomCaja, Fecha = @Fecha, Monto = @Monto, Usuario = @Usuario, Autorizado = @Autorizado, Recibido = @Recibido, Contabilizado = @Contabilizado, Rechazado = @Rechazado, FechaContabilizado = @FechaContabilizado, Comentario = @Comentario, Comentario1 = @Comentario1, CodBovedaPrincipal = @CodBovedaPrincipal, NombreBoveda = @NombreBoveda, TasaUSD = @TasaUSD, TasaEUR = @TasaEUR, TasaCOP = @TasaCOP, CodigoVendedorPOS = @CodigoVendedorPOS, NombreVendedorPOS = @NombreVendedorPOS
WHERE NroPase = @NroPase AND CodCaja = @CodCaja;
INSERT INTO NORVALOR_BOVEDAHDR (NroPase, CodApertura, CodCaja, NomCaja, Fecha, Monto, Usuario, Autorizado, Recibido, Contabilizado, Rechazado, FechaContabilizado, Comentario, Comentario1, CodBovedaPrincipal, NombreBoveda, TasaUSD, TasaEUR, TasaCOP, CodigoVendedorPOS, NombreVendedorPOS)
SELECT @NroPase, @CodApertura, @CodCaja, @NomCaja, @Fecha, @Monto, @Usuario, @Autorizado, @Recibido, @Contabilizado, @Rechazado, @FechaContabilizado, @Comentario, @Comentario1, @CodBovedaPrincipal, @NombreBoveda, @TasaUSD, @TasaEUR, @TasaCOP, @CodigoVendedorPOS, @NombreVendedorPOS
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_BOVEDAHDR WHERE NroPase = @NroPase AND CodCaja = @CodCaja)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDALINE_InsertUpdate @NroPase NVARCHAR(250), @NroLinea INT, @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Fecha DATETIME, @Tipo_Pase NVARCHAR(250), @TipoMoneda NVARCHAR(250), @Monto DECIMAL(18,4), @Comentario NVARCHAR(250), @CodBovedaPrincipal NVARCHAR(250), @NombreBoveda NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250) AS
UPDATE NORVALOR_BOVEDALINE SET CodApertura = @CodApertura, NomCaja = @NomCaja, Fecha = @Fecha, Tipo_Pase = @Tipo_Pase, TipoMoneda = @TipoMoneda, Monto = @Monto, Comentario = @Comentario, CodBovedaPrincipal = @CodBovedaPrincipal, NombreBoveda = @NombreBoveda, TasaUSD = @TasaUSD, TasaEUR = @TasaEUR, TasaCOP = @TasaCOP, CodigoVendedorPOS = @CodigoVendedorPOS, NombreVendedorPOS = @NombreVendedorPOS
WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND NroLinea = @NroLinea;
INSERT INTO NORVALOR_BOVEDALINE (NroPase, NroLinea, CodApertura, CodCaja, NomCaja, Fecha, Tipo_Pase, TipoMoneda, Monto, Comentario, CodBovedaPrincipal, NombreBoveda, TasaUSD, TasaEUR, TasaCOP, CodigoVendedorPOS, NombreVendedorPOS)
SELECT @NroPase, @NroLinea, @CodApertura, @CodCaja, @NomCaja, @Fecha, @Tipo_Pase, @TipoMoneda, @Monto, @Comentario, @CodBovedaPrincipal, @NombreBoveda, @TasaUSD, @TasaEUR, @TasaCOP, @CodigoVendedorPOS, @NombreVendedorPOS
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_BOVEDALINE WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND NroLinea = @NroLinea)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDALINE_selectRow @NroPase NVARCHAR(250) AS
SELECT * FROM NORVALOR_BOVEDALINE WHERE NroPase = @NroPase ORDER BY CodCaja, NroLinea
GO
CREATE PROCEDURE NORVALOR_BOVEDAHDR_CORRELATIVO @CodCaja NVARCHAR(250) AS
SELECT MAX(CorrelativoPaseBoveda) AS CorrelativoPaseBoveda FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaPaseBoveda @CodCaja NVARCHAR(250), @NumPaseBoveda NVARCHAR(250) AS
UPDATE NORVALOR_CAJA SET CorrelativoPaseBoveda = @NumPaseBoveda WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, CorrelativoPaseBoveda)
SELECT @CodCaja, @NumPaseBoveda
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_SelectAll @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_BOVEDAHDR WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroPase
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_BOVEDAHDR_Aprobado @NroPase NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @Usuario NVARCHAR(250) AS
UPDATE NORVALOR_BOVEDAHDR SET Recibido = @Usuario, Contabilizado = 1, FechaContabilizado = GETDATE()
WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(Rechazado, 0) = 0
GO
CREATE PROCEDURE NORVALOR_BOVEDALINE_SelectRow @NroPase NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_BOVEDALINE WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_BOVEDAHDR_Rechazado @NroPase NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @Motivo NVARCHAR(250), @Usuario NVARCHAR(250) AS
UPDATE NORVALOR_BOVEDAHDR SET Rechazado = 1, Comentario1 = @Motivo, Recibido = @Usuario
WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(Contabilizado, 0) = 0
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_LiberadosRechazadosXEstatus @Fecha DATETIME, @Fecha1 DATETIME, @Estatus NVARCHAR(250), @CodCaja NVARCHAR(250) AS
SELECT * FROM NORVALOR_BOVEDAHDR
WHERE Fecha >= @Fecha AND Fecha <= @Fecha1 AND CodCaja = @CodCaja
AND ((@Estatus = 'RECHAZADO' AND Rechazado = 1) OR (@Estatus <> 'RECHAZADO' AND Contabilizado = 1 AND ISNULL(Rechazado, 0) = 0))
ORDER BY NroPase
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_TodosLiberadosRechazados @Fecha DATETIME, @Fecha1 DATETIME, @Caja NVARCHAR(250) AS
SELECT * FROM NORVALOR_BOVEDAHDR
WHERE Fecha >= @Fecha AND Fecha <= @Fecha1 AND CodCaja = @Caja AND (Contabilizado = 1 OR Rechazado = 1)
ORDER BY NroPase
GO
CREATE PROCEDURE NORVALOR_PROMOCIONHDR_COMBOHDR_SelectCantidadPromoyCombosActivos AS
SELECT (SELECT COUNT(*) FROM NORVALOR_PROMOCIONHDR WHERE Estatus = 1) + (SELECT COUNT(*) FROM NORVALOR_COMBOHDR WHERE ISNULL(Inactivo, 0) = 0) AS Cantidad
GO
CREATE PROCEDURE NORVALOR_PROMOCIONHDR_COMBOHDR_SelectListaPromoyCombosActivos AS
SELECT Codigo, Descripcion, 'PROMOCION' AS Tipo FROM NORVALOR_PROMOCIONHDR WHERE Estatus = 1
UNION ALL
SELECT CodCombo, NombreCombo, 'COMBO' FROM NORVALOR_COMBOHDR WHERE ISNULL(Inactivo, 0) = 0
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllBusquedaArticulo @Cadena NVARCHAR(250), @Cadena1 NVARCHAR(250), @Cadena2 NVARCHAR(250), @Cadena3 NVARCHAR(250) AS
SELECT * FROM NORVALOR_SAP_ARTICULO
WHERE NomArticulo LIKE '%' + @Cadena + '%' AND NomArticulo LIKE '%' + @Cadena1 + '%'
AND NomArticulo LIKE '%' + @Cadena2 + '%' AND NomArticulo LIKE '%' + @Cadena3 + '%'
ORDER BY CodArticulo
GO
CREATE PROCEDURE sp_norvalor_ConsultarCombos AS
SELECT * FROM NORVALOR_COMBOHDR ORDER BY CodCombo
GO
