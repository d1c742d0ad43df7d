CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllBusquedaEtiqueta AS
SELECT * FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_ORDENHDR_LINE_ById @Id_Transaccion NVARCHAR(50) AS
SELECT * FROM NORVALOR_ORDENHDR WHERE Id_Transaccion = @Id_Transaccion;
SELECT * FROM NORVALOR_ORDENLINE WHERE Id_Transaccion = @Id_Transaccion ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_ByCod @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_INSERT_ORDEN_HDR
    @Id_Transaccion NVARCHAR(50), @Id_Proveedor NVARCHAR(50), @NombreProvedor NVARCHAR(100),
    @FechaModificacion DATE, @FechaCreacion DATE, @CodSucursal NVARCHAR(50), @Sucursal NVARCHAR(100),
    @Comentario NVARCHAR(250), @Referencia NVARCHAR(100), @Enviado BIT, @Id_Entrega NVARCHAR(50),
    @TotalBs DECIMAL(18,4), @TotalOM DECIMAL(18,4), @Moneda NVARCHAR(50), @Tasa DECIMAL(18,4) AS
UPDATE NORVALOR_ORDENHDR SET Id_Proveedor = @Id_Proveedor, NombreProvedor = @NombreProvedor,
    FechaModificacion = @FechaModificacion, CodSucursal = @CodSucursal, Sucursal = @Sucursal,
    Comentario = @Comentario, Referencia = @Referencia, Enviado = @Enviado, Id_Entrega = @Id_Entrega,
    TotalBs = @TotalBs, TotalOM = @TotalOM, Moneda = @Moneda, Tasa = @Tasa
WHERE Id_Transaccion = @Id_Transaccion;
INSERT INTO NORVALOR_ORDENHDR (Id_Transaccion, Id_Proveedor, NombreProvedor, FechaModificacion, FechaCreacion,
    CodSucursal, Sucursal, Comentario, Referencia, Enviado, Id_Entrega, TotalBs, TotalOM, Moneda, Tasa)
SELECT @Id_Transaccion, @Id_Proveedor, @NombreProvedor, @FechaModificacion, @FechaCreacion,
    @CodSucursal, @Sucursal, @Comentario, @Referencia, @Enviado, @Id_Entrega, @TotalBs, @TotalOM, @Moneda, @Tasa
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ORDENHDR WHERE Id_Transaccion = @Id_Transaccion)
GO
CREATE PROCEDURE NORVALOR_INSERT_ORDEN_LINE
    @Id_Transaccion NVARCHAR(50), @NroLinea INT, @CodSucursal NVARCHAR(50), @Sucursal NVARCHAR(100),
    @CodArticulo NVARCHAR(50), @NombreArticulo NVARCHAR(250), @Cantidad DECIMAL(18,4),
    @PrecioBs DECIMAL(18,4), @PrecioOM DECIMAL(18,4), @TotalBs DECIMAL(18,4), @TotalOM DECIMAL(18,4),
    @AlicuotaTransporte DECIMAL(18,4), @AlicuotaImpuesto DECIMAL(18,4), @AlicuotaOtros DECIMAL(18,4),
    @CostoUnitarioTotalBs DECIMAL(18,4), @CostoUnitarioTotalOM DECIMAL(18,4), @FechaExpiracion DATE,
    @Lote NVARCHAR(50) AS
UPDATE NORVALOR_ORDENLINE SET CodSucursal = @CodSucursal, Sucursal = @Sucursal, CodArticulo = @CodArticulo,
    NombreArticulo = @NombreArticulo, Cantidad = @Cantidad, PrecioBs = @PrecioBs, PrecioOM = @PrecioOM,
    TotalBs = @TotalBs, TotalOM = @TotalOM, AlicuotaTransporte = @AlicuotaTransporte,
    AlicuotaImpuesto = @AlicuotaImpuesto, AlicuotaOtros = @AlicuotaOtros,
    CostoUnitarioTotalBs = @CostoUnitarioTotalBs, CostoUnitarioTotalOM = @CostoUnitarioTotalOM,
    FechaExpiracion = @FechaExpiracion, Lote = @Lote
WHERE Id_Transaccion = @Id_Transaccion AND NroLinea = @NroLinea;
INSERT INTO NORVALOR_ORDENLINE (Id_Transaccion, NroLinea, CodSucursal, Sucursal, CodArticulo, NombreArticulo,
    Cantidad, PrecioBs, PrecioOM, TotalBs, TotalOM, AlicuotaTransporte, AlicuotaImpuesto, AlicuotaOtros,
    CostoUnitarioTotalBs, CostoUnitarioTotalOM, FechaExpiracion, Lote, CantDespachada, Estatus)
SELECT @Id_Transaccion, @NroLinea, @CodSucursal, @Sucursal, @CodArticulo, @NombreArticulo,
    @Cantidad, @PrecioBs, @PrecioOM, @TotalBs, @TotalOM, @AlicuotaTransporte, @AlicuotaImpuesto, @AlicuotaOtros,
    @CostoUnitarioTotalBs, @CostoUnitarioTotalOM, @FechaExpiracion, @Lote, 0, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ORDENLINE WHERE Id_Transaccion = @Id_Transaccion AND NroLinea = @NroLinea)
GO
CREATE PROCEDURE NORVALOR_POSGetNextOrdenNumber AS
SELECT MAX(Id_Transaccion) AS Id_Transaccion FROM NORVALOR_ORDENHDR
GO
CREATE PROCEDURE NORVALOR_ENTRADAHDR_LINE_ById @Id_Transaccion NVARCHAR(50) AS
SELECT * FROM NORVALOR_ENTRADAHDR WHERE Id_Transaccion = @Id_Transaccion;
SELECT * FROM NORVALOR_ENTRADALINE WHERE Id_Transaccion = @Id_Transaccion ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_EXISTENCIA_LOTE_InsertUpdate
    @CodArticulo NVARCHAR(50), @Lote NVARCHAR(50), @Existencia DECIMAL(18,4), @FechaExpiracion DATE,
    @UltimaFechaCompra DATE, @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_EXISTENCIA_LOTE SET Existencia = Existencia + @Existencia, FechaExpiracion = @FechaExpiracion,
    UltimaFechaCompra = @UltimaFechaCompra, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND Lote = @Lote;
INSERT INTO NORVALOR_EXISTENCIA_LOTE (CodArticulo, Lote, Existencia, FechaExpiracion, UltimaFechaCompra,
    FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @Lote, @Existencia, @FechaExpiracion, @UltimaFechaCompra, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA_LOTE WHERE CodArticulo = @CodArticulo AND Lote = @Lote)
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_ActualizarLoteyFechaVencimiento
    @CodArticulo NVARCHAR(50), @Lote NVARCHAR(50), @FechaExpiracion DATE AS
UPDATE NORVALOR_SAP_ARTICULO SET Lote = @Lote, FechaExpiracion = @FechaExpiracion WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_INSERT_ENTRADA_HDR
    @Id_Transaccion NVARCHAR(50), @Id_Proveedor NVARCHAR(50), @NombreProvedor NVARCHAR(100),
    @FechaModificacion DATE, @FechaCreacion DATE, @CodSucursal NVARCHAR(50), @Sucursal NVARCHAR(100),
    @Comentario NVARCHAR(250), @Referencia NVARCHAR(100), @Enviado BIT, @Id_Orden NVARCHAR(50),
    @TotalBs DECIMAL(18,4), @TotalOM DECIMAL(18,4), @Moneda NVARCHAR(50), @Tasa DECIMAL(18,4),
    @Anulado NVARCHAR(50) AS
UPDATE NORVALOR_ENTRADAHDR SET Id_Proveedor = @Id_Proveedor, NombreProvedor = @NombreProvedor,
    FechaModificacion = @FechaModificacion, CodSucursal = @CodSucursal, Sucursal = @Sucursal,
    Comentario = @Comentario, Referencia = @Referencia, Enviado = @Enviado, Id_Orden = @Id_Orden,
    TotalBs = @TotalBs, TotalOM = @TotalOM, Moneda = @Moneda, Tasa = @Tasa, Anulado = @Anulado
WHERE Id_Transaccion = @Id_Transaccion;
INSERT INTO NORVALOR_ENTRADAHDR (Id_Transaccion, Id_Proveedor, NombreProvedor, FechaModificacion, FechaCreacion,
    CodSucursal, Sucursal, Comentario, Referencia, Enviado, Id_Orden, TotalBs, TotalOM, Moneda, Tasa, Anulado)
SELECT @Id_Transaccion, @Id_Proveedor, @NombreProvedor, @FechaModificacion, @FechaCreacion,
    @CodSucursal, @Sucursal, @Comentario, @Referencia, @Enviado, @Id_Orden, @TotalBs, @TotalOM, @Moneda, @Tasa, @Anulado
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAHDR WHERE Id_Transaccion = @Id_Transaccion)
GO
CREATE PROCEDURE NORVALOR_INSERT_ENTRADA_LINE
    @Id_Transaccion NVARCHAR(50), @NroLinea INT, @CodSucursal NVARCHAR(50), @Sucursal NVARCHAR(100),
    @CodArticulo NVARCHAR(50), @NombreArticulo NVARCHAR(250), @Cantidad DECIMAL(18,4), @Estatus BIT,
    @CantPedido DECIMAL(18,4), @PrecioBs DECIMAL(18,4), @PrecioOM DECIMAL(18,4), @TotalBs DECIMAL(18,4),
    @TotalOM DECIMAL(18,4), @AlicuotaTransporte DECIMAL(18,4), @AlicuotaImpuesto DECIMAL(18,4),
    @AlicuotaOtros DECIMAL(18,4), @CostoUnitarioTotalBs DECIMAL(18,4), @CostoUnitarioTotalOM DECIMAL(18,4),
    @FechaExpiracion DATE, @Lote NVARCHAR(50) AS
UPDATE NORVALOR_ENTRADALINE SET CodSucursal = @CodSucursal, Sucursal = @Sucursal, CodArticulo = @CodArticulo,
    NombreArticulo = @NombreArticulo, Cantidad = @Cantidad, Estatus = @Estatus, CantPedido = @CantPedido,
    PrecioBs = @PrecioBs, PrecioOM = @PrecioOM, TotalBs = @TotalBs, TotalOM = @TotalOM,
    AlicuotaTransporte = @AlicuotaTransporte, AlicuotaImpuesto = @AlicuotaImpuesto, AlicuotaOtros = @AlicuotaOtros,
    CostoUnitarioTotalBs = @CostoUnitarioTotalBs, CostoUnitarioTotalOM = @CostoUnitarioTotalOM,
    FechaExpiracion = @FechaExpiracion, Lote = @Lote
WHERE Id_Transaccion = @Id_Transaccion AND NroLinea = @NroLinea;
INSERT INTO NORVALOR_ENTRADALINE (Id_Transaccion, NroLinea, CodSucursal, Sucursal, CodArticulo, NombreArticulo,
    Cantidad, Estatus, CantPedido, PrecioBs, PrecioOM, TotalBs, TotalOM, AlicuotaTransporte, AlicuotaImpuesto,
    AlicuotaOtros, CostoUnitarioTotalBs, CostoUnitarioTotalOM, FechaExpiracion, Lote)
SELECT @Id_Transaccion, @NroLinea, @CodSucursal, @Sucursal, @CodArticulo, @NombreArticulo,
    @Cantidad, @Estatus, @CantPedido, @PrecioBs, @PrecioOM, @TotalBs, @TotalOM, @AlicuotaTransporte, @AlicuotaImpuesto,
    @AlicuotaOtros, @CostoUnitarioTotalBs, @CostoUnitarioTotalOM, @FechaExpiracion, @Lote
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADALINE WHERE Id_Transaccion = @Id_Transaccion AND NroLinea = @NroLinea)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdataExistencia
    @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATETIME, @FechaModificacion DATETIME AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = Existencia + @Existencia, FechaModificacion = @FechaModificacion
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
