CREATE PROCEDURE sp_NORVALOR_MONEDA_SelectAll_tipoMoneda AS
SELECT CodigoMoneda, TipoMoneda FROM NORVALOR_MONEDA ORDER BY CodigoMoneda
GO
CREATE PROCEDURE sp_NORVALOR_SALDODISPONIBLE_BuscarSaldo @Codigo NVARCHAR(250) AS
SELECT * FROM NORVALOR_SALDODISPONIBLE WHERE CodigoTipoCaja = @Codigo ORDER BY CodigoMoneda
GO
CREATE PROCEDURE sp_NORVALOR_SALDODISPONIBLE_Resta_InsertOrUpdate @CodigoTipoCaja NVARCHAR(250), @TipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250), @TipoMoneda NVARCHAR(250), @MontoApertura DECIMAL(18,4), @SaldoDisponible DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(250), @EnviadoASAP BIT AS
UPDATE NORVALOR_SALDODISPONIBLE SET SaldoDisponible = SaldoDisponible - @SaldoDisponible,
FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda;
INSERT INTO NORVALOR_SALDODISPONIBLE (CodigoTipoCaja, TipoCaja, CodigoMoneda, TipoMoneda, MontoApertura, SaldoDisponible, FechaCreacion, FechaModificacion, Usuario, EnviadoASAP)
SELECT @CodigoTipoCaja, @TipoCaja, @CodigoMoneda, @TipoMoneda, @MontoApertura, 0 - @SaldoDisponible, @FechaCreacion, @FechaModificacion, @Usuario, @EnviadoASAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SALDODISPONIBLE WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda)
GO
CREATE PROCEDURE sp_NORVALOR_SALDODISPONIBLE_Suma_InsertOrUpdate @CodigoTipoCaja NVARCHAR(250), @TipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250), @TipoMoneda NVARCHAR(250), @MontoApertura DECIMAL(18,4), @SaldoDisponible DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(250), @EnviadoASAP BIT AS
UPDATE NORVALOR_SALDODISPONIBLE SET SaldoDisponible = SaldoDisponible + @SaldoDisponible,
FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda;
INSERT INTO NORVALOR_SALDODISPONIBLE (CodigoTipoCaja, TipoCaja, CodigoMoneda, TipoMoneda, MontoApertura, SaldoDisponible, FechaCreacion, FechaModificacion, Usuario, EnviadoASAP)
SELECT @CodigoTipoCaja, @TipoCaja, @CodigoMoneda, @TipoMoneda, @MontoApertura, 0 + @SaldoDisponible, @FechaCreacion, @FechaModificacion, @Usuario, @EnviadoASAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SALDODISPONIBLE WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda)
GO
CREATE PROCEDURE sp_NORVALOR_SALDODISPONIBLE_InsertOrUpdate @CodigoTipoCaja NVARCHAR(250), @TipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250), @TipoMoneda NVARCHAR(250), @MontoApertura DECIMAL(18,4), @SaldoDisponible DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(250), @EnviadoASAP BIT AS
UPDATE NORVALOR_SALDODISPONIBLE SET TipoCaja = @TipoCaja, TipoMoneda = @TipoMoneda, MontoApertura = @MontoApertura, SaldoDisponible = @SaldoDisponible, FechaCreacion = @FechaCreacion, FechaModificacion = @FechaModificacion, Usuario = @Usuario, EnviadoASAP = @EnviadoASAP
WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda;
INSERT INTO NORVALOR_SALDODISPONIBLE (CodigoTipoCaja, TipoCaja, CodigoMoneda, TipoMoneda, MontoApertura, SaldoDisponible, FechaCreacion, FechaModificacion, Usuario, EnviadoASAP)
SELECT @CodigoTipoCaja, @TipoCaja, @CodigoMoneda, @TipoMoneda, @MontoApertura, @SaldoDisponible, @FechaCreacion, @FechaModificacion, @Usuario, @EnviadoASAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SALDODISPONIBLE WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda)
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_BOVEDA_INSERT_REGISTRO @CodUsuario NVARCHAR(250), @NomUsuario NVARCHAR(250), @Fecha DATE, @Hora TIME, @NumDoc NVARCHAR(250), @TipoDoc NVARCHAR(250), @CodigoTipoCaja NVARCHAR(250), @TipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250), @TipoMoneda NVARCHAR(250), @Monto DECIMAL(18,4), @SaldoAnterior DECIMAL(18,4), @Saldo DECIMAL(18,4), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Accion NVARCHAR(250) AS
INSERT INTO NORVALOR_AUDITORIA_BOVEDA (CodUsuario, NomUsuario, Fecha, Hora, NumDoc, TipoDoc, CodigoTipoCaja, TipoCaja, CodigoMoneda, TipoMoneda, Monto, SaldoAnterior, Saldo, TasaUSD, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Accion)
SELECT @CodUsuario, @NomUsuario, @Fecha, @Hora, @NumDoc, @TipoDoc, @CodigoTipoCaja, @TipoCaja, @CodigoMoneda, @TipoMoneda, @Monto, @SaldoAnterior, @Saldo, @TasaUSD, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Accion
GO
CREATE PROCEDURE sp_NORVALOR_Sucursal AS
SELECT * FROM NORVALOR_PARAMETRIZACION_SUCURSAL
GO
CREATE PROCEDURE sp_NORVALOR_CAJAOPERATIVA_SelectAll AS
SELECT * FROM NORVALOR_CAJAOPERATIVA ORDER BY Id_CajaOperativa
GO
CREATE PROCEDURE sp_APERTURACAJA_Egreso_SelectAll AS
SELECT * FROM NORVALOR_APERTURACAJA_EGRESO ORDER BY Codigo
GO
CREATE PROCEDURE sp_NORVALOR_CAJAOPERATIVA_SelectRow @Id_CajaOperativa NVARCHAR(250) AS
SELECT * FROM NORVALOR_CAJAOPERATIVA WHERE Id_CajaOperativa = @Id_CajaOperativa
GO
CREATE PROCEDURE sp_CAJAOPERATIVA_SelectPRINCIPALYABIERTAS AS
SELECT * FROM NORVALOR_CAJAOPERATIVA
WHERE TipoCaja = 1 OR Id_CajaOperativa IN (SELECT CodigoTipoCaja FROM NORVALOR_APERTURACAJA_EGRESO WHERE Estatus = 1)
ORDER BY Id_CajaOperativa
GO
CREATE PROCEDURE sp_APERTURACAJALINE_EGRESO_SelectRow_Compacta_Hija @NApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_APERTURACAJA_EGRESO WHERE Codigo = @NApertura
GO
CREATE PROCEDURE sp_NORVALOR_APERTURACAJA_Egreso_SelectRow @Codigo NVARCHAR(250) AS
SELECT * FROM NORVALOR_APERTURACAJA_EGRESO WHERE Codigo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_CAJAOPERATIVA_SelectAll1 AS
SELECT Id_CajaOperativa, Descripcion, TipoCaja FROM NORVALOR_CAJAOPERATIVA ORDER BY Id_CajaOperativa
GO
CREATE PROCEDURE sp_NORVALOR_CAJAOPERATIVA_InsertOrUpdateCajaOperativa @Id_CajaOperativa NVARCHAR(250), @Descripcion NVARCHAR(250), @Fecha_Creacion DATETIME, @Fecha_Modificacion DATETIME, @Usuario NVARCHAR(250), @CuentaContable NVARCHAR(250), @ContraPartida NVARCHAR(250), @NCuenta NVARCHAR(250), @NCuenta1 NVARCHAR(250), @TipoCaja BIT AS
UPDATE NORVALOR_CAJAOPERATIVA SET Descripcion = @Descripcion, Fecha_Creacion = @Fecha_Creacion, Fecha_Modificacion = @Fecha_Modificacion, Usuario = @Usuario, CuentaContable = @CuentaContable, ContraPartida = @ContraPartida, NCuenta = @NCuenta, NCuenta1 = @NCuenta1, TipoCaja = @TipoCaja
WHERE Id_CajaOperativa = @Id_CajaOperativa;
INSERT INTO NORVALOR_CAJAOPERATIVA (Id_CajaOperativa, Descripcion, Fecha_Creacion, Fecha_Modificacion, Usuario, CuentaContable, ContraPartida, NCuenta, NCuenta1, TipoCaja)
SELECT @Id_CajaOperativa, @Descripcion, @Fecha_Creacion, @Fecha_Modificacion, @Usuario, @CuentaContable, @ContraPartida, @NCuenta, @NCuenta1, @TipoCaja
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJAOPERATIVA WHERE Id_CajaOperativa = @Id_CajaOperativa)
GO
CREATE PROCEDURE SPGetNextAperturaCajaNumberEgresos AS
SELECT MAX(Codigo) AS Codigo FROM NORVALOR_APERTURACAJA_EGRESO
GO
CREATE PROCEDURE sp_APERTURACAJA_Egreso_SelectRow @Codigo NVARCHAR(250) AS
SELECT * FROM NORVALOR_APERTURACAJA_EGRESO WHERE Codigo = @Codigo
GO
CREATE PROCEDURE sp_APERTURACAJA_UpdateSALDOANTERIOR @codigo NVARCHAR(250), @Monto DECIMAL(18,4) AS
UPDATE NORVALOR_APERTURACAJA_EGRESO SET SaldoAnterior = @Monto WHERE Codigo = @codigo
GO
