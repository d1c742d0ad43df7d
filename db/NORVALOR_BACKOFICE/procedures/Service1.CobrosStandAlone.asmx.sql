CREATE PROCEDURE sp_NORVALOR_COBRO_HDR_StandAlone AS
SELECT * FROM NORVALOR_COBROSHDR WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY Fecha, CodCaja, NroCobro
GO
CREATE PROCEDURE sp_NORVALOR_COBRO_SelectRow_StandAlone @NroCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea;
SELECT * FROM NORVALOR_DENOMINACIONUS WHERE NCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLinea;
SELECT * FROM NORVALOR_VUELTOSOM WHERE NCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLinea
GO
CREATE PROCEDURE sp_NORVALOR_COBROHDR_Existe_StandAlone @NumCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT NroCobro FROM NORVALOR_COBROSHDR WHERE NroCobro = @NumCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdateCobroEnviadoConsolidado @NumCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_COBROSHDR SET EnviadoStandAlone = 1 WHERE NroCobro = @NumCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
