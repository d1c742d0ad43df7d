CREATE PROCEDURE sp_NORVALOR_PARAMETRIZACIONESLINE_SelectSucursal @Codigo NVARCHAR(50) AS
SELECT p.*, a.CodigoAlmacen, a.NombreAlmacen
FROM NORVALOR_PARAMETRIZACION_ALMACENES a JOIN NORVALOR_PARAMETRIZACIONES p ON p.Numero = a.IdParametrizacion
WHERE a.CodigoAlmacen = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_PARAMETRIZACION_SelectSucursal AS
SELECT p.Numero, p.ActivarSms, p.ActivarSmsOtrasMonedas, p.ActivarSmsDescuento, p.ActivarSmsCambioPrecio,
    p.ActivarSmsFacturarNegativo, p.ActivarSMSInicioSesionGerente, p.ActivarSmsMaxPorcDesc, s.CodigoSucursal, s.NombreSucursal
FROM NORVALOR_PARAMETRIZACIONES p LEFT JOIN NORVALOR_PARAMETRIZACION_SUCURSAL s ON 1 = 1
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_PORC_DESCUENTO_SelectAll AS
SELECT PorcDescuento FROM NORVALOR_PARAMETRIZACION_PORC_DESCUENTO ORDER BY PorcDescuento
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_SUCURSAL_all AS
SELECT * FROM NORVALOR_PARAMETRIZACION_SUCURSAL ORDER BY CodigoSucursal
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_SERIALES_OM_SolicitaSerial @CodMoneda NVARCHAR(50), @ValorMoneda DECIMAL(18,4) AS
SELECT SerialSolicitado FROM NORVALOR_PARAMETRIZACION_SERIALES_OM WHERE CodMoneda = @CodMoneda AND ValorMoneda = @ValorMoneda
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_SERIALES_OM_ALL AS
SELECT * FROM NORVALOR_PARAMETRIZACION_SERIALES_OM ORDER BY CodMoneda, ValorMoneda
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdatePARAMETRIZACION_SERIALES_OM
    @CodMoneda NVARCHAR(50), @TipoMoneda NVARCHAR(50), @ValorMoneda DECIMAL(18,4), @SerialSolicitado BIT,
    @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_PARAMETRIZACION_SERIALES_OM SET
    TipoMoneda = @TipoMoneda, SerialSolicitado = @SerialSolicitado, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodMoneda = @CodMoneda AND ValorMoneda = @ValorMoneda;
INSERT INTO NORVALOR_PARAMETRIZACION_SERIALES_OM (CodMoneda, TipoMoneda, ValorMoneda, SerialSolicitado, FechaModificacion, Usuario)
SELECT @CodMoneda, @TipoMoneda, @ValorMoneda, @SerialSolicitado, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PARAMETRIZACION_SERIALES_OM WHERE CodMoneda = @CodMoneda AND ValorMoneda = @ValorMoneda)
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_TICKERA_SelectAll AS
SELECT * FROM NORVALOR_PARAMETRIZACION_TICKERA ORDER BY Id_Printer
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateParametrizacionTickera
    @Id_Printer INT,
    @PrinterName NVARCHAR(100),
    @HeaderSizeFont INT,
    @BodySizeFont INT,
    @PaperWidth INT,
    @InterlineHeader INT,
    @InterlineBody INT,
    @DescriptionLong INT,
    @DirectionLong1 INT,
    @DirectionLong2 INT,
    @CodeBarVisible BIT,
    @IvaVisible BIT,
    @Rif NVARCHAR(100),
    @company NVARCHAR(100),
    @AddressLine1 NVARCHAR(100),
    @AddressLine2 NVARCHAR(100),
    @AddressLine3 NVARCHAR(100),
    @AddressLine4 NVARCHAR(100),
    @AddressLine5 NVARCHAR(100),
    @zipcode NVARCHAR(100),
    @SerialImpresora NVARCHAR(100),
    @PositionX_rif INT,
    @PositionX_company INT,
    @PositionX_AddressLine1 INT,
    @PositionX_AddressLine2 INT,
    @PositionX_AddressLine3 INT,
    @PositionX_AddressLine4 INT,
    @PositionX_AddressLine5 INT,
    @PositionX_zipcode INT,
    @CommentLine1 NVARCHAR(100),
    @CommentLine2 NVARCHAR(100),
    @CommentLine3 NVARCHAR(100),
    @CommentLine4 NVARCHAR(100),
    @CommentLine5 NVARCHAR(100),
    @CommentLine6 NVARCHAR(100),
    @CommentLine7 NVARCHAR(100),
    @CommentLine8 NVARCHAR(100),
    @HeaderCommentLine1 NVARCHAR(100),
    @HeaderCommentLine2 NVARCHAR(100),
    @HeaderCommentLine3 NVARCHAR(100),
    @HeaderCommentLine4 NVARCHAR(100),
    @HeaderCommentLine5 NVARCHAR(100),
    @HeaderCommentLine6 NVARCHAR(100),
    @HeaderCommentLine7 NVARCHAR(100),
    @HeaderCommentLine8 NVARCHAR(100),
    @TipoDocumento NVARCHAR(100) AS
UPDATE NORVALOR_PARAMETRIZACION_TICKERA SET
    PrinterName = @PrinterName,
    HeaderSizeFont = @HeaderSizeFont,
    BodySizeFont = @BodySizeFont,
    PaperWidth = @PaperWidth,
    InterlineHeader = @InterlineHeader,
    InterlineBody = @InterlineBody,
    DescriptionLong = @DescriptionLong,
    DirectionLong1 = @DirectionLong1,
    DirectionLong2 = @DirectionLong2,
    CodeBarVisible = @CodeBarVisible,
    IvaVisible = @IvaVisible,
    Rif = @Rif,
    Company = @company,
    AddressLine1 = @AddressLine1,
    AddressLine2 = @AddressLine2,
    AddressLine3 = @AddressLine3,
    AddressLine4 = @AddressLine4,
    AddressLine5 = @AddressLine5,
    zipcode = @zipcode,
    SerialImpresora = @SerialImpresora,
    PositionX_rif = @PositionX_rif,
    PositionX_company = @PositionX_company,
    PositionX_AddressLine1 = @PositionX_AddressLine1,
    PositionX_AddressLine2 = @PositionX_AddressLine2,
    PositionX_AddressLine3 = @PositionX_AddressLine3,
    PositionX_AddressLine4 = @PositionX_AddressLine4,
    PositionX_AddressLine5 = @PositionX_AddressLine5,
    PositionX_zipcode = @PositionX_zipcode,
    CommentLine1 = @CommentLine1,
    CommentLine2 = @CommentLine2,
    CommentLine3 = @CommentLine3,
    CommentLine4 = @CommentLine4,
    CommentLine5 = @CommentLine5,
    CommentLine6 = @CommentLine6,
    CommentLine7 = @CommentLine7,
    CommentLine8 = @CommentLine8,
    HeaderCommentLine1 = @HeaderCommentLine1,
    HeaderCommentLine2 = @HeaderCommentLine2,
    HeaderCommentLine3 = @HeaderCommentLine3,
    HeaderCommentLine4 = @HeaderCommentLine4,
    HeaderCommentLine5 = @HeaderCommentLine5,
    HeaderCommentLine6 = @HeaderCommentLine6,
    HeaderCommentLine7 = @HeaderCommentLine7,
    HeaderCommentLine8 = @HeaderCommentLine8,
    TipoDocumento = @TipoDocumento
WHERE Id_Printer = @Id_Printer;
INSERT INTO NORVALOR_PARAMETRIZACION_TICKERA (
    Id_Printer, PrinterName, HeaderSizeFont, BodySizeFont, PaperWidth, InterlineHeader, InterlineBody, DescriptionLong, DirectionLong1, DirectionLong2, CodeBarVisible, IvaVisible, Rif, Company, AddressLine1, AddressLine2, AddressLine3, AddressLine4, AddressLine5, zipcode, SerialImpresora, PositionX_rif, PositionX_company, PositionX_AddressLine1, PositionX_AddressLine2, PositionX_AddressLine3, PositionX_AddressLine4, PositionX_AddressLine5, PositionX_zipcode, CommentLine1, CommentLine2, CommentLine3, CommentLine4, CommentLine5, CommentLine6, CommentLine7, CommentLine8, HeaderCommentLine1, HeaderCommentLine2, HeaderCommentLine3, HeaderCommentLine4, HeaderCommentLine5, HeaderCommentLine6, HeaderCommentLine7, HeaderCommentLine8, TipoDocumento)
SELECT
    @Id_Printer, @PrinterName, @HeaderSizeFont, @BodySizeFont, @PaperWidth, @InterlineHeader, @InterlineBody, @DescriptionLong, @DirectionLong1, @DirectionLong2, @CodeBarVisible, @IvaVisible, @Rif, @company, @AddressLine1, @AddressLine2, @AddressLine3, @AddressLine4, @AddressLine5, @zipcode, @SerialImpresora, @PositionX_rif, @PositionX_company, @PositionX_AddressLine1, @PositionX_AddressLine2, @PositionX_AddressLine3, @PositionX_AddressLine4, @PositionX_AddressLine5, @PositionX_zipcode, @CommentLine1, @CommentLine2, @CommentLine3, @CommentLine4, @CommentLine5, @CommentLine6, @CommentLine7, @CommentLine8, @HeaderCommentLine1, @HeaderCommentLine2, @HeaderCommentLine3, @HeaderCommentLine4, @HeaderCommentLine5, @HeaderCommentLine6, @HeaderCommentLine7, @HeaderCommentLine8, @TipoDocumento
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PARAMETRIZACION_TICKERA WHERE Id_Printer = @Id_Printer)
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_IMPRESORA_FISCAL_SelectAll AS
SELECT CodCaja, NomCaja, ModeloImpresora, SubModeloImpresora, PuertoImpresora, SerialImpresora FROM NORVALOR_CAJA ORDER BY CodCaja
GO
CREATE PROCEDURE NORVALOR_POS_GetInfoAppByID @Caso NVARCHAR(50) AS
SELECT Nombre, Telefono FROM NORVALOR_NOTIFICACIONES_SMS
WHERE (@Caso = 'ClaveDescuentoMayorParametrizado' AND ClaveDescuentoMayorParametrizado = 1)
   OR (@Caso = 'PagoEnOM' AND PagoEnOM = 1)
   OR (@Caso = 'FacturacionconDescuento' AND FacturacionconDescuento = 1)
   OR (@Caso = 'CambiodePrecio' AND CambiodePrecio = 1)
   OR (@Caso = 'FacturacionenNegativo' AND FacturacionenNegativo = 1)
   OR (@Caso = 'InicioSesionGerente' AND InicioSesionGerente = 1)
ORDER BY Telefono
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateEmpresa
    @Rif NVARCHAR(50), @RazonSocial NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(50), @Telefono1 NVARCHAR(50),
    @Correo NVARCHAR(100), @PaginaWeb NVARCHAR(100), @IGTF BIT, @CodRetencion NVARCHAR(50), @Estado INT AS
UPDATE NORVALOR_EMPRESA SET
    Rif = @Rif, RazonSocial = @RazonSocial, Direccion = @Direccion, Telefono = @Telefono, Telefono1 = @Telefono1,
    Correo = @Correo, PaginaWeb = @PaginaWeb, IGTF = @IGTF, CodRetencion = @CodRetencion
WHERE Estado = @Estado;
INSERT INTO NORVALOR_EMPRESA (Rif, RazonSocial, Direccion, Telefono, Telefono1, Correo, PaginaWeb, IGTF, CodRetencion, Estado)
SELECT @Rif, @RazonSocial, @Direccion, @Telefono, @Telefono1, @Correo, @PaginaWeb, @IGTF, @CodRetencion, @Estado
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EMPRESA WHERE Estado = @Estado)
GO
CREATE PROCEDURE NORVALOR_POS_GetEmpresa AS
SELECT * FROM NORVALOR_EMPRESA WHERE Estado = 1
GO
CREATE PROCEDURE NORVALOR_POSGetNextCajaNumber AS
SELECT MAX(CodCaja) AS CodCaja FROM NORVALOR_CAJA
GO
