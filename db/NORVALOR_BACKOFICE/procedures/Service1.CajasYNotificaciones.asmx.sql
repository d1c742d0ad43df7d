CREATE PROCEDURE sp_NORVALOR_CAJA_SelectAll AS
SELECT * FROM NORVALOR_CAJA ORDER BY CodCaja
GO
CREATE PROCEDURE NORVALOR_CAJA_ALMACENSelectRow @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_CAJA_ALMACEN WHERE CodCaja = @CodCaja ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateCajas
    @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @Departamento NVARCHAR(100), @FechaCreacion DATETIME,
    @FechaModificacion DATETIME, @Usuario NVARCHAR(50), @SerieSap NVARCHAR(50), @NTicketFiscal NVARCHAR(50),
    @ModeloImpresora NVARCHAR(50), @NumInicialFact NVARCHAR(50), @NumActualFact NVARCHAR(50), @NumFinalFact NVARCHAR(50),
    @NumInicialNC NVARCHAR(50), @NumActualNC NVARCHAR(50), @NumFinalNC NVARCHAR(50), @PuertoImpresora NVARCHAR(50),
    @SerialImpresora NVARCHAR(50), @FacturaCredito NVARCHAR(50), @ValidarFechaN NVARCHAR(50), @SolicitarVendedor NVARCHAR(50),
    @CierreX NVARCHAR(50), @IGTF BIT, @CodCajaERP NVARCHAR(50), @ImpresoraVoucher NVARCHAR(100), @Merchant BIT,
    @CodSeriePOS NVARCHAR(50), @NumSerieFactPOS NVARCHAR(50), @NumFactPOS NVARCHAR(50), @NumActualFactPOS NVARCHAR(50),
    @NumSerieNCPOS NVARCHAR(50), @NumNCPOS NVARCHAR(50), @NumActualNCPOS NVARCHAR(50), @SubModeloImpresora NVARCHAR(50),
    @TipoProceso NVARCHAR(50), @RutaTickera NVARCHAR(250), @ImpresoraReportes NVARCHAR(100), @BalanzaConectada BIT,
    @PuertoBalanza NVARCHAR(50), @RFID BIT AS
UPDATE NORVALOR_CAJA SET
    NomCaja = @NomCaja, Departamento = @Departamento, FechaModificacion = @FechaModificacion, Usuario = @Usuario,
    SerieSAP = @SerieSap, NTicketFiscal = @NTicketFiscal, ModeloImpresora = @ModeloImpresora, NumInicialFact = @NumInicialFact,
    NumActualFact = @NumActualFact, NumFinalFact = @NumFinalFact, NumInicialNC = @NumInicialNC, NumActualNC = @NumActualNC,
    NumFinalNC = @NumFinalNC, PuertoImpresora = @PuertoImpresora, SerialImpresora = @SerialImpresora,
    FacturaCredito = @FacturaCredito, ValidarFecha = @ValidarFechaN, SolicitarVendedor = @SolicitarVendedor, CierreX = @CierreX,
    IGTF = @IGTF, CodCajaERP = @CodCajaERP, ImpresoraVoucher = @ImpresoraVoucher, Merchant = @Merchant,
    CodSeriePOS = @CodSeriePOS, NumSerieFactPOS = @NumSerieFactPOS, NumFactPOS = @NumFactPOS,
    NumActualFactPOS = @NumActualFactPOS, NumSerieNCPOS = @NumSerieNCPOS, NumNCPOS = @NumNCPOS,
    NumActualNCPOS = @NumActualNCPOS, SubModeloImpresora = @SubModeloImpresora, TipoProceso = @TipoProceso,
    RutaTickera = @RutaTickera, ImpresoraReportes = @ImpresoraReportes, BalanzaConectada = @BalanzaConectada,
    PuertoBalanza = @PuertoBalanza, RFID = @RFID
WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (
    CodCaja, NomCaja, Departamento, FechaCreacion, FechaModificacion, Usuario, SerieSAP, NTicketFiscal, ModeloImpresora,
    NumInicialFact, NumActualFact, NumFinalFact, NumInicialNC, NumActualNC, NumFinalNC, PuertoImpresora, SerialImpresora,
    FacturaCredito, ValidarFecha, SolicitarVendedor, CierreX, IGTF, CodCajaERP, ImpresoraVoucher, Merchant, CodSeriePOS,
    NumSerieFactPOS, NumFactPOS, NumActualFactPOS, NumSerieNCPOS, NumNCPOS, NumActualNCPOS, SubModeloImpresora, TipoProceso,
    RutaTickera, ImpresoraReportes, BalanzaConectada, PuertoBalanza, RFID)
SELECT
    @CodCaja, @NomCaja, @Departamento, @FechaCreacion, @FechaModificacion, @Usuario, @SerieSap, @NTicketFiscal, @ModeloImpresora,
    @NumInicialFact, @NumActualFact, @NumFinalFact, @NumInicialNC, @NumActualNC, @NumFinalNC, @PuertoImpresora, @SerialImpresora,
    @FacturaCredito, @ValidarFechaN, @SolicitarVendedor, @CierreX, @IGTF, @CodCajaERP, @ImpresoraVoucher, @Merchant, @CodSeriePOS,
    @NumSerieFactPOS, @NumFactPOS, @NumActualFactPOS, @NumSerieNCPOS, @NumNCPOS, @NumActualNCPOS, @SubModeloImpresora, @TipoProceso,
    @RutaTickera, @ImpresoraReportes, @BalanzaConectada, @PuertoBalanza, @RFID
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_DeleteCajasAlmacen @CodCaja NVARCHAR(50) AS
DELETE FROM NORVALOR_CAJA_ALMACEN WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_InsertOrUpdateCajasAlmacen @CodCaja NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @AlmacenPredeterminado BIT AS
UPDATE NORVALOR_CAJA_ALMACEN SET AlmacenPredeterminado = @AlmacenPredeterminado
WHERE CodCaja = @CodCaja AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_CAJA_ALMACEN (CodCaja, CodigoAlmacen, AlmacenPredeterminado)
SELECT @CodCaja, @CodigoAlmacen, @AlmacenPredeterminado
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA_ALMACEN WHERE CodCaja = @CodCaja AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_DeleteCajasFormaPago @CodCaja NVARCHAR(50) AS
DELETE FROM NORVALOR_CAJA_FORMAPAGO WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_InsertOrUpdateCajasFormaPago @CodCaja NVARCHAR(50), @CodFPago NVARCHAR(50) AS
INSERT INTO NORVALOR_CAJA_FORMAPAGO (CodCaja, CodFPago)
SELECT @CodCaja, @CodFPago
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA_FORMAPAGO WHERE CodCaja = @CodCaja AND CodFPago = @CodFPago)
GO
CREATE PROCEDURE NORVALOR_DeleteCajasFormaReintegro @CodCaja NVARCHAR(50) AS
DELETE FROM NORVALOR_CAJA_FORMAREINTEGRO WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_InsertOrUpdateCajasFormaReintegro @CodCaja NVARCHAR(50), @CodFPago NVARCHAR(50) AS
INSERT INTO NORVALOR_CAJA_FORMAREINTEGRO (CodCaja, CodFPago)
SELECT @CodCaja, @CodFPago
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA_FORMAREINTEGRO WHERE CodCaja = @CodCaja AND CodFPago = @CodFPago)
GO
CREATE PROCEDURE sp_NORVALOR_CAJA_DeleteRow @CodCaja NVARCHAR(50) AS
DELETE FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_CAJA_SelectRow @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_CAJA_FORMAPAGOSelectRow @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_CAJA_FORMAPAGO WHERE CodCaja = @CodCaja ORDER BY CodFPago
GO
CREATE PROCEDURE NORVALOR_CAJA_FORMAREINTEGRO_SelectRow @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_CAJA_FORMAREINTEGRO WHERE CodCaja = @CodCaja ORDER BY CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_FORMAPAGO_SelectAll_MultiSelector AS
SELECT CodFPago, Descripcion FROM NORVALOR_FORMAPAGO WHERE Activo = 1 ORDER BY CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_FORMAREINTEGRO_SelectAll_MultiSelector AS
SELECT CodFPago, Descripcion FROM NORVALOR_FORMAREINTEGRO WHERE Activo = 1 ORDER BY CodFPago
GO
CREATE PROCEDURE NORVALOR_POS_GetListaCorreosNotificacion @Caso NVARCHAR(50) AS
SELECT Nombre, Email FROM NORVALOR_NOTIFICACIONES_EMAIL
WHERE (@Caso = 'ClaveDescuentoMayorParametrizado' AND ClaveDescuentoMayorParametrizado = 1)
   OR (@Caso = 'SolicitudReposicionStock' AND SolicitudReposicionStock = 1)
   OR (@Caso = 'SolicitudTransferenciaStock' AND SolicitudTransferenciaStock = 1)
   OR (@Caso = 'ModificacionsdeTasaCambio' AND ModificacionsdeTasaCambio = 1)
ORDER BY Email
GO
CREATE PROCEDURE NORVALOR_POS_GetListaCorreosNotificacionAll AS
SELECT * FROM NORVALOR_NOTIFICACIONES_EMAIL ORDER BY Email
GO
CREATE PROCEDURE NORVALOR_NOTIFICACIONES_EMAIL_DeleteEmail @Email NVARCHAR(100) AS
DELETE FROM NORVALOR_NOTIFICACIONES_EMAIL WHERE Email = @Email
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateNOTIFICACIONES_EMAIL
    @Nombre NVARCHAR(100), @Email NVARCHAR(100), @ClaveDescuentoMayorParametrizado BIT, @SolicitudReposicionStock BIT,
    @SolicitudTransferenciaStock BIT, @ModificacionsdeTasaCambio BIT, @FechaCreacion DATE, @FechaModificacion DATETIME,
    @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_NOTIFICACIONES_EMAIL SET
    Nombre = @Nombre, ClaveDescuentoMayorParametrizado = @ClaveDescuentoMayorParametrizado,
    SolicitudReposicionStock = @SolicitudReposicionStock, SolicitudTransferenciaStock = @SolicitudTransferenciaStock,
    ModificacionsdeTasaCambio = @ModificacionsdeTasaCambio, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE Email = @Email;
INSERT INTO NORVALOR_NOTIFICACIONES_EMAIL (
    Nombre, Email, ClaveDescuentoMayorParametrizado, SolicitudReposicionStock, SolicitudTransferenciaStock,
    ModificacionsdeTasaCambio, FechaCreacion, FechaModificacion, Usuario)
SELECT @Nombre, @Email, @ClaveDescuentoMayorParametrizado, @SolicitudReposicionStock, @SolicitudTransferenciaStock,
    @ModificacionsdeTasaCambio, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_NOTIFICACIONES_EMAIL WHERE Email = @Email)
GO
CREATE PROCEDURE NORVALOR_POS_GetListaNumerosNotificacionSMS @Caso NVARCHAR(50) AS
SELECT Nombre, Telefono FROM NORVALOR_NOTIFICACIONES_SMS
WHERE (@Caso = 'ClaveDescuentoMayorParametrizado' AND ClaveDescuentoMayorParametrizado = 1)
   OR (@Caso = 'PagoEnOM' AND PagoEnOM = 1)
   OR (@Caso = 'FacturacionconDescuento' AND FacturacionconDescuento = 1)
   OR (@Caso = 'CambiodePrecio' AND CambiodePrecio = 1)
   OR (@Caso = 'FacturacionenNegativo' AND FacturacionenNegativo = 1)
   OR (@Caso = 'InicioSesionGerente' AND InicioSesionGerente = 1)
ORDER BY Telefono
GO
CREATE PROCEDURE NORVALOR_POS_GetListaNumerosNotificacionSMSAll AS
SELECT * FROM NORVALOR_NOTIFICACIONES_SMS ORDER BY Telefono
GO
