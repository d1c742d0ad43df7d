CREATE PROCEDURE sp_NORVALOR_ARQUEOCAJA_EGRESOS_Existe_StandAlone @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodEgreso INT AS
SELECT CodEgreso FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodEgreso = @CodEgreso
GO
CREATE PROCEDURE sp_NORVALOR_ARQUEOCAJA_EGRESOS_InsertOrUpdate_StandAlone @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @CodEgreso INT, @CodTipoEgreso NVARCHAR(250), @TipoEgreso NVARCHAR(250), @Monto DECIMAL(18,4), @Id_Usuario NVARCHAR(250), @NombreUsuario NVARCHAR(250), @Comentario NVARCHAR(250), @CorteX BIT, @NCorteX NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4) AS
UPDATE NORVALOR_ARQUEOCAJA_EGRESOS SET
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Orden = @Orden,
    CodTipoEgreso = @CodTipoEgreso,
    TipoEgreso = @TipoEgreso,
    Monto = @Monto,
    Id_Usuario = @Id_Usuario,
    NombreUsuario = @NombreUsuario,
    Comentario = @Comentario,
    CorteX = @CorteX,
    NCorteX = @NCorteX,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP
WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodEgreso = @CodEgreso;
INSERT INTO NORVALOR_ARQUEOCAJA_EGRESOS (CodApertura, CodCaja, CodigoVendedorPOS, Orden, CodEgreso, CodTipoEgreso, TipoEgreso, Monto, Id_Usuario, NombreUsuario, Comentario, CorteX, NCorteX, TasaUSD, TasaEUR, TasaCOP)
SELECT @CodApertura, @CodCaja, @CodigoVendedorPOS, @Orden, @CodEgreso, @CodTipoEgreso, @TipoEgreso, @Monto, @Id_Usuario, @NombreUsuario, @Comentario, @CorteX, @NCorteX, @TasaUSD, @TasaEUR, @TasaCOP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodEgreso = @CodEgreso)
GO
CREATE PROCEDURE NORVALOR_UpdateARQUEOCAJA_EGRESOS_EnviadoStandAlone @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodEgreso INT AS
UPDATE NORVALOR_ARQUEOCAJA_EGRESOS SET EnviadoStandAlone = 1 WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodEgreso = @CodEgreso
GO
CREATE PROCEDURE sp_NORVALOR_COTIZACIONHDR_StandAlone AS
SELECT * FROM NORVALOR_COTIZACIONHDR WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY FechaFactura, CodCaja, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_COTIZACION_SelectRowStandAlone @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_COTIZACIONHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COTIZACIONLINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_COTIZACIONHDR_Existe_StandAlone @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT NumFactura FROM NORVALOR_COTIZACIONHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_COTIZACIONLINE_DeleteRows_StandAlone @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
DELETE FROM NORVALOR_COTIZACIONLINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdateCOTIZACION_EnviadoStandAlone @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_COTIZACIONHDR SET EnviadoStandAlone = 1 WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
