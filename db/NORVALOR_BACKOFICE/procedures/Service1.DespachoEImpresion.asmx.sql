CREATE PROCEDURE sp_NORVALOR_FACTURA_BYCLIENTE_ESTATUSDespacho @NumFactura NVARCHAR(50) AS
SELECT H.NumFactura, H.CodCaja, H.CodApertura, H.CodCliente, H.NomCliente, H.FechaFactura, H.Total, ISNULL(H.Entregado, 0) AS Entregado,
    (SELECT COUNT(*) FROM NORVALOR_FACTURALINE L WHERE L.NumFactura = H.NumFactura AND L.CodCaja = H.CodCaja AND ISNULL(L.Despachado, 0) = 0) AS LineasPorDespachar
FROM NORVALOR_FACTURAHDR H WHERE H.NumFactura = @NumFactura ORDER BY H.CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowDespacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY NumLineas;
SELECT * FROM NORVALOR_FACTURAIMPUESTOS WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY CodImpuesto
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_FacturaLineEntregaSerial @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodArticulo NVARCHAR(50), @Almacen NVARCHAR(50), @Despachado BIT, @Linea INT, @Serial NVARCHAR(50) AS
UPDATE NORVALOR_FACTURALINE SET Despachado = @Despachado, Serial = @Serial
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodArticulo = @CodArticulo AND CodigoAlmacen = @Almacen
    AND NumLineas = @Linea
GO
CREATE PROCEDURE NORVALOR_UpdateSerial @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100), @Almacen NVARCHAR(50), @Ubicacion NVARCHAR(50) AS
UPDATE NORVALOR_SAP_SERIALES SET Ubicacion = @Ubicacion, Almacen = CASE WHEN @Almacen = '' THEN Almacen ELSE @Almacen END
WHERE CodArticulo = @CodArticulo AND Serial = @Serial
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_FACTURA_BYCLIENTE_SERIALIZADO @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET Entregado = 1
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE L WHERE L.NumFactura = @NumFactura AND L.CodCaja = @CodCaja
        AND ISNULL(L.Despachado, 0) = 0)
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SerialAlmacen @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion, Disponible FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Serial = @Serial
GO
CREATE PROCEDURE NORVALOR_UpdateSerial1 @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100), @Ubicacion NVARCHAR(50) AS
UPDATE NORVALOR_SAP_SERIALES SET Ubicacion = @Ubicacion WHERE CodArticulo = @CodArticulo AND Serial = @Serial
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SerialAlmacenUbicacion @CodArticulo NVARCHAR(50), @Serial NVARCHAR(100),
    @Almacen NVARCHAR(50), @Ubicacion NVARCHAR(50) AS
SELECT CodArticulo, Serial, Imei, Almacen, Ubicacion, Disponible FROM NORVALOR_SAP_SERIALES
WHERE CodArticulo = @CodArticulo AND Serial = @Serial AND Almacen = @Almacen AND Ubicacion = @Ubicacion
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateFacturaSerial @CodArticulo NVARCHAR(50), @Ubicacion NVARCHAR(50),
    @Serial NVARCHAR(100), @Descripcion NVARCHAR(250), @NroFactura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodApertura NVARCHAR(50), @Devuelto BIT, @NumNota NVARCHAR(50), @Fecha DATETIME AS
UPDATE NORVALOR_SAP_SERIALES SET Ubicacion = @Ubicacion, Descripcion = @Descripcion, NroFactura = @NroFactura,
    CodCaja = @CodCaja, CodApertura = @CodApertura, Devuelto = @Devuelto, NumNota = @NumNota, Fecha = @Fecha,
    Disponible = @Devuelto
WHERE CodArticulo = @CodArticulo AND Serial = @Serial;
INSERT INTO NORVALOR_SAP_SERIALES (CodArticulo, NombreArticulo, Serial, Almacen, Ubicacion, Disponible, Serializado, HasImei,
    Descripcion, NroFactura, CodCaja, CodApertura, Devuelto, NumNota, Fecha)
SELECT @CodArticulo, @Descripcion, @Serial,
    (SELECT MAX(L.CodigoAlmacen) FROM NORVALOR_FACTURALINE L WHERE L.NumFactura = @NroFactura AND L.CodCaja = @CodCaja
        AND L.CodArticulo = @CodArticulo),
    @Ubicacion, @Devuelto, 1, 0, @Descripcion, @NroFactura, @CodCaja, @CodApertura, @Devuelto, @NumNota, @Fecha
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_SERIALES WHERE CodArticulo = @CodArticulo AND Serial = @Serial)
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_NcreditoLineEntregaSerial @NumNota NVARCHAR(50), @CodArticulo NVARCHAR(50), @Linea INT, @Serial NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOLINE SET Despachado = 1, Serial = @Serial
WHERE NumNota = @NumNota AND CodArticulo = @CodArticulo AND NumLineas = @Linea
GO
CREATE PROCEDURE NORVALOR_FACTURA_IMPRESION_Despacho AS
SELECT NumFactura, CodCaja, CodApertura, CodCliente, NomCliente, FechaFactura, Total FROM NORVALOR_FACTURAHDR
WHERE ISNULL(Impreso, 0) = 0 ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRow_Despacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaImpreso_Despacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET Impreso = 1 WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateReimprimir_Despacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @Ubicacion NVARCHAR(50), @TipoDoc NVARCHAR(50) AS
UPDATE NORVALOR_FACTURALINE SET Impreso = 0
WHERE @TipoDoc <> 'NC' AND NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(Ubicacion, CodigoAlmacen) = @Ubicacion;
UPDATE NORVALOR_FACTURAHDR SET Impreso = 0
WHERE @TipoDoc <> 'NC' AND NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
UPDATE NORVALOR_NCREDITOLINE SET Impreso = 0
WHERE @TipoDoc = 'NC' AND NumNota = @NumFactura AND CodCaja = @CodCaja AND ISNULL(Ubicacion, CodigoAlmacen) = @Ubicacion;
UPDATE NORVALOR_NCREDITOHDR SET Impreso = 0
WHERE @TipoDoc = 'NC' AND NumNota = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_NC_IMPRESION_Despacho AS
SELECT NumNota, CodCaja, CodApertura, CodCliente, NomCliente, FechaNota, Total FROM NORVALOR_NCREDITOHDR
WHERE ISNULL(Impreso, 0) = 0 ORDER BY FechaNota, NumNota
GO
CREATE PROCEDURE sp_NORVALOR_NC_SelectRow_Despacho @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE NumNota = @NumNota AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_NCREDITOLINE WHERE NumNota = @NumNota AND CodCaja = @CodCaja ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_UpdateNCImpreso_Despacho @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOHDR SET Impreso = 1 WHERE NumNota = @NumNota AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateNCLineImpreso_Despacho @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @Ubicacion NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOLINE SET Impreso = 1 WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND ISNULL(Ubicacion, CodigoAlmacen) = @Ubicacion
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaLineImpreso_Despacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Ubicacion NVARCHAR(50) AS
UPDATE NORVALOR_FACTURALINE SET Impreso = 1 WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND ISNULL(Ubicacion, CodigoAlmacen) = @Ubicacion
GO
