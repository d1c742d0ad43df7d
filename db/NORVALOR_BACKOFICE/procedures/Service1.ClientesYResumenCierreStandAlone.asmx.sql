CREATE PROCEDURE NORVALOR_INSERTAR_BOVEDAHDR_STANDALONE @NroPase NVARCHAR(250), @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Fecha DATETIME, @Monto DECIMAL(18,4), @Usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @RecibidoPor NVARCHAR(250), @Contabilizado BIT, @Rechazado BIT, @FechaContabilizado DATETIME, @Comentario NVARCHAR(250), @Comentario1 NVARCHAR(250), @CodBovedaPrincipal NVARCHAR(250), @NombreBoveda NVARCHAR(250), @Principal BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250), @NCorteX NVARCHAR(250), @CorteX BIT AS
UPDATE NORVALOR_BOVEDAHDR SET
    NomCaja = @NomCaja,
    Fecha = @Fecha,
    Monto = @Monto,
    Usuario = @Usuario,
    AprobadoPor = @AprobadoPor,
    RecibidoPor = @RecibidoPor,
    Contabilizado = @Contabilizado,
    Rechazado = @Rechazado,
    FechaContabilizado = @FechaContabilizado,
    Comentario = @Comentario,
    Comentario1 = @Comentario1,
    CodBovedaPrincipal = @CodBovedaPrincipal,
    NombreBoveda = @NombreBoveda,
    Principal = @Principal,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    NombreVendedorPOS = @NombreVendedorPOS,
    NCorteX = @NCorteX,
    CorteX = @CorteX
WHERE NroPase = @NroPase AND CodApertura = @CodApertura AND CodCaja = @CodCaja;
INSERT INTO NORVALOR_BOVEDAHDR (NroPase, CodApertura, CodCaja, NomCaja, Fecha, Monto, Usuario, AprobadoPor, RecibidoPor, Contabilizado, Rechazado, FechaContabilizado, Comentario, Comentario1, CodBovedaPrincipal, NombreBoveda, Principal, TasaUSD, TasaEUR, TasaCOP, CodigoVendedorPOS, NombreVendedorPOS, NCorteX, CorteX)
SELECT @NroPase, @CodApertura, @CodCaja, @NomCaja, @Fecha, @Monto, @Usuario, @AprobadoPor, @RecibidoPor, @Contabilizado, @Rechazado, @FechaContabilizado, @Comentario, @Comentario1, @CodBovedaPrincipal, @NombreBoveda, @Principal, @TasaUSD, @TasaEUR, @TasaCOP, @CodigoVendedorPOS, @NombreVendedorPOS, @NCorteX, @CorteX
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_BOVEDAHDR WHERE NroPase = @NroPase AND CodApertura = @CodApertura AND CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_BOVEDALINE_STANDALONE @NroPase NVARCHAR(250), @NroLinea INT, @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Fecha DATETIME, @TipoMoneda NVARCHAR(250), @Monto DECIMAL(18,4), @Comentario NVARCHAR(250), @Tipo_Pase NVARCHAR(250), @CodBovedaPrincipal NVARCHAR(250), @NombreBoveda NVARCHAR(250), @Principal BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250), @NCorteX NVARCHAR(250), @CorteX BIT AS
UPDATE NORVALOR_BOVEDALINE SET
    NomCaja = @NomCaja,
    Fecha = @Fecha,
    TipoMoneda = @TipoMoneda,
    Monto = @Monto,
    Comentario = @Comentario,
    Tipo_Pase = @Tipo_Pase,
    CodBovedaPrincipal = @CodBovedaPrincipal,
    NombreBoveda = @NombreBoveda,
    Principal = @Principal,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    NombreVendedorPOS = @NombreVendedorPOS,
    NCorteX = @NCorteX,
    CorteX = @CorteX
WHERE NroPase = @NroPase AND NroLinea = @NroLinea AND CodApertura = @CodApertura AND CodCaja = @CodCaja;
INSERT INTO NORVALOR_BOVEDALINE (NroPase, NroLinea, CodApertura, CodCaja, NomCaja, Fecha, TipoMoneda, Monto, Comentario, Tipo_Pase, CodBovedaPrincipal, NombreBoveda, Principal, TasaUSD, TasaEUR, TasaCOP, CodigoVendedorPOS, NombreVendedorPOS, NCorteX, CorteX)
SELECT @NroPase, @NroLinea, @CodApertura, @CodCaja, @NomCaja, @Fecha, @TipoMoneda, @Monto, @Comentario, @Tipo_Pase, @CodBovedaPrincipal, @NombreBoveda, @Principal, @TasaUSD, @TasaEUR, @TasaCOP, @CodigoVendedorPOS, @NombreVendedorPOS, @NCorteX, @CorteX
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_BOVEDALINE WHERE NroPase = @NroPase AND NroLinea = @NroLinea AND CodApertura = @CodApertura AND CodCaja = @CodCaja)
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTE_StandAlone AS
SELECT *, correoe AS CorreoElectronico, face AS Facebook, twiter AS Twitter, instag AS Instagram FROM NORVALOR_CLIENTE WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY CodCliente
GO
CREATE PROCEDURE NORVALOR_UpdateClienteEnviadoStandAlone @CodCliente NVARCHAR(250) AS
UPDATE NORVALOR_CLIENTE SET EnviadoStandAlone = 1 WHERE CodCliente = @CodCliente
GO
CREATE PROCEDURE NORVALOR_INSERTAR_CLIENTE_STANDALONE @CodCliente NVARCHAR(250), @RifCliente NVARCHAR(250), @NomCliente NVARCHAR(250), @Telefono NVARCHAR(250), @Telefono1 NVARCHAR(250), @Correo NVARCHAR(250), @Direccion NVARCHAR(250), @Estatus BIT, @FechaUltimaTrans DATE, @Error NVARCHAR(250), @CreadoModificado BIT, @Agente NVARCHAR(250), @CodigoRet NVARCHAR(250), @NombreRetencion NVARCHAR(250), @Tasa DECIMAL(18,4), @CorreoElectronico NVARCHAR(250), @Facebook NVARCHAR(250), @Twitter NVARCHAR(250), @Instagram NVARCHAR(250), @Contribuyente NVARCHAR(250), @SaldoaFavorBs DECIMAL(18,4), @SaldoaFavorUSD DECIMAL(18,4), @FechaCreacionCliente DATETIME, @FechaModificacionCliente DATETIME AS
UPDATE NORVALOR_CLIENTE SET
    RifCliente = @RifCliente,
    NomCliente = @NomCliente,
    Telefono = @Telefono,
    Telefono1 = @Telefono1,
    Correo = @Correo,
    Direccion = @Direccion,
    Estatus = @Estatus,
    FechaUltimaTrans = @FechaUltimaTrans,
    Error = @Error,
    CreadoModificado = @CreadoModificado,
    Agente = @Agente,
    CodigoRet = @CodigoRet,
    NombreRetencion = @NombreRetencion,
    Tasa = @Tasa,
    correoe = @CorreoElectronico,
    face = @Facebook,
    twiter = @Twitter,
    instag = @Instagram,
    Contribuyente = @Contribuyente,
    SaldoaFavorBs = @SaldoaFavorBs,
    SaldoaFavorUSD = @SaldoaFavorUSD,
    FechaCreacionCliente = @FechaCreacionCliente,
    FechaModificacionCliente = @FechaModificacionCliente
WHERE CodCliente = @CodCliente;
INSERT INTO NORVALOR_CLIENTE (CodCliente, RifCliente, NomCliente, Telefono, Telefono1, Correo, Direccion, Estatus, FechaUltimaTrans, Error, CreadoModificado, Agente, CodigoRet, NombreRetencion, Tasa, correoe, face, twiter, instag, Contribuyente, SaldoaFavorBs, SaldoaFavorUSD, FechaCreacionCliente, FechaModificacionCliente)
SELECT @CodCliente, @RifCliente, @NomCliente, @Telefono, @Telefono1, @Correo, @Direccion, @Estatus, @FechaUltimaTrans, @Error, @CreadoModificado, @Agente, @CodigoRet, @NombreRetencion, @Tasa, @CorreoElectronico, @Facebook, @Twitter, @Instagram, @Contribuyente, @SaldoaFavorBs, @SaldoaFavorUSD, @FechaCreacionCliente, @FechaModificacionCliente
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CLIENTE WHERE CodCliente = @CodCliente)
GO
