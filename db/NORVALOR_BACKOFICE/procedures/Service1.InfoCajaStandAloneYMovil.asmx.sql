CREATE PROCEDURE sp_NORVALOR_RESUMENCIERRECAJA_StandAlone AS
SELECT * FROM NORVALOR_RESUMENCIERRECAJA WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY NroCierre
GO
CREATE PROCEDURE NORVALOR_UpdateResumenCierreCajaEnviadoStandAlone @NroCierre NVARCHAR(100) AS
UPDATE NORVALOR_RESUMENCIERRECAJA SET EnviadoStandAlone = 1 WHERE NroCierre = @NroCierre
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RESUMENCIERRECAJA_STANDALONE @NroCierre NVARCHAR(100), @FechaCierre DATE,
    @TotalFacturaHDR INT, @TotalFacturaLINE INT, @TotalCobroHDR INT, @TotalCobroLINE INT, @TotalNCreditoHDR INT,
    @TotalNCreditoLINE INT, @CodCaja NVARCHAR(100), @CodApertura NVARCHAR(100), @IDSucursal NVARCHAR(100),
    @Sucursal NVARCHAR(100), @EnviadoASAP BIT AS
UPDATE NORVALOR_RESUMENCIERRECAJA SET FechaCierre = @FechaCierre, TotalFacturaHDR = @TotalFacturaHDR,
    TotalFacturaLINE = @TotalFacturaLINE, TotalCobroHDR = @TotalCobroHDR, TotalCobroLINE = @TotalCobroLINE,
    TotalNCreditoHDR = @TotalNCreditoHDR, TotalNCreditoLINE = @TotalNCreditoLINE, CodCaja = @CodCaja,
    CodApertura = @CodApertura, Sucursal = @Sucursal, EnviadoASAP = @EnviadoASAP
WHERE NroCierre = @NroCierre AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_RESUMENCIERRECAJA (NroCierre, FechaCierre, TotalFacturaHDR, TotalFacturaLINE, TotalCobroHDR,
    TotalCobroLINE, TotalNCreditoHDR, TotalNCreditoLINE, CodCaja, CodApertura, IDSucursal, Sucursal, EnviadoASAP)
SELECT @NroCierre, @FechaCierre, @TotalFacturaHDR, @TotalFacturaLINE, @TotalCobroHDR, @TotalCobroLINE,
    @TotalNCreditoHDR, @TotalNCreditoLINE, @CodCaja, @CodApertura, @IDSucursal, @Sucursal, @EnviadoASAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_RESUMENCIERRECAJA WHERE NroCierre = @NroCierre AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_LICENCIA_Get_Vencimiento @Rif NVARCHAR(50), @Llave NVARCHAR(250), @Sucursal NVARCHAR(100) AS
SELECT Estatus, Llave, FechaVencimiento FROM NORVALOR_LICENCIA
WHERE Rif = @Rif AND Llave = @Llave AND Sucursal = @Sucursal
GO
CREATE PROCEDURE KLKPOS_infoLisenciaSucursal AS
SELECT Rif, Sucursal, Llave FROM NORVALOR_LICENCIA
GO
