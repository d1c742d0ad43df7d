CREATE PROCEDURE NORVALOR_UpdateCierreDeCajaEnviadoStandAlone @NroCierre NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_CIERRE SET EnviadoStandAlone = 1 WHERE NroCierre = @NroCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_CIERRE_X_SelectRow_StandAlone AS
SELECT * FROM NORVALOR_CIERRE_X WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY FechaCierre, CodCaja, NcorteX
GO
CREATE PROCEDURE sp_NORVALOR_CIERRE_X_Existe_StandAlone @NcorteX NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT NcorteX FROM NORVALOR_CIERRE_X WHERE NcorteX = @NcorteX AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
