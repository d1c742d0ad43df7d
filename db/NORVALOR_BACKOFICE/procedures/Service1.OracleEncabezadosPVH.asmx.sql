-- Procedures that the web methods of src/Service1.OracleEncabezadosPVH.asmx.vb call (the NAF integration consecutive, invoices to send).
CREATE PROCEDURE NORVALOR_UPDATE_DocEntryIntegracion @DocEntryIntegracion NVARCHAR(50), @DocEntryIntegracionAnterior NVARCHAR(50) AS
UPDATE NORVALOR_DOCENTRYINTEGRACION SET DocEntryIntegracion = @DocEntryIntegracion WHERE DocEntryIntegracion = @DocEntryIntegracionAnterior;
INSERT INTO NORVALOR_DOCENTRYINTEGRACION (DocEntryIntegracion)
SELECT @DocEntryIntegracion WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_DOCENTRYINTEGRACION)
GO
CREATE PROCEDURE NORVALOR_GET_DocEntryIntegracion AS
SELECT ISNULL(MAX(DocEntryIntegracion), '0') AS DocEntryIntegracion FROM NORVALOR_DOCENTRYINTEGRACION
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAS_PORENVIAR_ORACLE @Caja NVARCHAR(50) = NULL, @FechaInicio DATE = NULL, @FechaFin DATE = NULL AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE ISNULL(EnviadoASAP, 0) = 0 AND (ISNULL(@Caja, '') = '' OR CodCaja = @Caja)
    AND (@FechaInicio IS NULL OR FechaFactura >= @FechaInicio) AND (@FechaFin IS NULL OR FechaFactura < DATEADD(day, 1, @FechaFin))
ORDER BY FechaFactura
GO
