-- Procedures that the web methods of src/Service1.OracleFacturasYCobros.asmx.vb call (NAF integration log on payments and invoices).
CREATE PROCEDURE NORVALOR_COBRO_LogIntegrador @NCobro NVARCHAR(50), @LogErrorIntegrador NVARCHAR(250) AS
UPDATE NORVALOR_COBROSHDR SET LogErrorIntegrador = @LogErrorIntegrador WHERE NroCobro = @NCobro
GO
CREATE PROCEDURE NORVALOR_FACTURA_LogIntegrador @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @LogErrorIntegrador NVARCHAR(250) AS
UPDATE NORVALOR_FACTURAHDR SET LogErrorIntegrador = @LogErrorIntegrador
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
