CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateTransaccional_EnntregaHDR_CONS @NrodocumentoSap NVARCHAR(250), @Fecha DATE, @TipoDocumento NVARCHAR(250), @Enviada BIT, @StatusDocumento NVARCHAR(250), @FechaCreacion DATE, @FechaModificacion DATE, @SucursalDestino NVARCHAR(250), @Usuario NVARCHAR(250), @IdSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGAHDR_CONS SET
    Fecha = @Fecha,
    TipoDocumento = @TipoDocumento,
    Enviada = @Enviada,
    StatusDocumento = @StatusDocumento,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    SucursalDestino = @SucursalDestino,
    Usuario = @Usuario,
    Sucursal = @Sucursal
WHERE NrodocumentoSap = @NrodocumentoSap AND IdSucursal = @IdSucursal;
INSERT INTO NORVALOR_TRANSACCIONAL_ENTREGAHDR_CONS (NrodocumentoSap, Fecha, TipoDocumento, Enviada, StatusDocumento, FechaCreacion, FechaModificacion, SucursalDestino, Usuario, IdSucursal, Sucursal)
SELECT @NrodocumentoSap, @Fecha, @TipoDocumento, @Enviada, @StatusDocumento, @FechaCreacion, @FechaModificacion, @SucursalDestino, @Usuario, @IdSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR_CONS WHERE NrodocumentoSap = @NrodocumentoSap AND IdSucursal = @IdSucursal)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateTransaccional_EntregaLine_CONS @NrodocumentoSap NVARCHAR(250), @NumLineas INT, @Fecha DATE, @CodArticulo NVARCHAR(250), @Cantidad DECIMAL(18,4), @Cantidad_Procesada DECIMAL(18,4), @Cantidad_Devuelta DECIMAL(18,4), @TipoDocumento NVARCHAR(250), @Enviada BIT, @StatusDocumento NVARCHAR(250), @FechaCreacion DATE, @FechaModificacion DATE, @SucursalDestino NVARCHAR(250), @Usuario NVARCHAR(250), @Almacen NVARCHAR(250), @IdSucursal NVARCHAR(250), @sucursal NVARCHAR(250) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGALINE_CONS SET
    Fecha = @Fecha,
    CodArticulo = @CodArticulo,
    Cantidad = @Cantidad,
    Cantidad_Procesada = @Cantidad_Procesada,
    Cantidad_Devuelta = @Cantidad_Devuelta,
    TipoDocumento = @TipoDocumento,
    Enviada = @Enviada,
    StatusDocumento = @StatusDocumento,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    SucursalDestino = @SucursalDestino,
    Usuario = @Usuario,
    Almacen = @Almacen,
    sucursal = @sucursal
WHERE NrodocumentoSap = @NrodocumentoSap AND NumLineas = @NumLineas AND IdSucursal = @IdSucursal;
INSERT INTO NORVALOR_TRANSACCIONAL_ENTREGALINE_CONS (NrodocumentoSap, NumLineas, Fecha, CodArticulo, Cantidad, Cantidad_Procesada, Cantidad_Devuelta, TipoDocumento, Enviada, StatusDocumento, FechaCreacion, FechaModificacion, SucursalDestino, Usuario, Almacen, IdSucursal, sucursal)
SELECT @NrodocumentoSap, @NumLineas, @Fecha, @CodArticulo, @Cantidad, @Cantidad_Procesada, @Cantidad_Devuelta, @TipoDocumento, @Enviada, @StatusDocumento, @FechaCreacion, @FechaModificacion, @SucursalDestino, @Usuario, @Almacen, @IdSucursal, @sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRANSACCIONAL_ENTREGALINE_CONS WHERE NrodocumentoSap = @NrodocumentoSap AND NumLineas = @NumLineas AND IdSucursal = @IdSucursal)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateSerialesTransaccional_Entrega_CONS @NrodocumentoSap NVARCHAR(250), @NumLineas INT, @Fecha DATE, @CodArticulo NVARCHAR(250), @Serial NVARCHAR(250), @Enviada BIT, @StatusDocumento NVARCHAR(250), @FechaCreacion DATE, @FechaModificacion DATE, @SucursalDestino NVARCHAR(250), @Usuario NVARCHAR(250), @Almacen NVARCHAR(250), @IdSucursal NVARCHAR(250), @sucursal NVARCHAR(250) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL_CONS SET
    NumLineas = @NumLineas,
    Fecha = @Fecha,
    Enviada = @Enviada,
    StatusDocumento = @StatusDocumento,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    SucursalDestino = @SucursalDestino,
    Usuario = @Usuario,
    Almacen = @Almacen,
    sucursal = @sucursal
WHERE NrodocumentoSap = @NrodocumentoSap AND CodArticulo = @CodArticulo AND Serial = @Serial AND IdSucursal = @IdSucursal;
INSERT INTO NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL_CONS (NrodocumentoSap, NumLineas, Fecha, CodArticulo, Serial, Enviada, StatusDocumento, FechaCreacion, FechaModificacion, SucursalDestino, Usuario, Almacen, IdSucursal, sucursal)
SELECT @NrodocumentoSap, @NumLineas, @Fecha, @CodArticulo, @Serial, @Enviada, @StatusDocumento, @FechaCreacion, @FechaModificacion, @SucursalDestino, @Usuario, @Almacen, @IdSucursal, @sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL_CONS WHERE NrodocumentoSap = @NrodocumentoSap AND CodArticulo = @CodArticulo AND Serial = @Serial AND IdSucursal = @IdSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_EntregaPDAHDR_SelectAllConsolidado AS
SELECT * FROM NORVALOR_ENTRADAPDA_HDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY DocEntry
GO
CREATE PROCEDURE sp_NORVALOR_EntregaPDA_ByCodigoConsolidado @Documento NVARCHAR(250) AS
SELECT * FROM NORVALOR_ENTRADAPDA_HDR WHERE DocEntry = @Documento;
SELECT * FROM NORVALOR_ENTRADAPDA_LINE WHERE DocEntry = @Documento ORDER BY LineNum
GO
CREATE PROCEDURE sp_NORVALOR_GetEntregaPDAConsolidado @Documento NVARCHAR(250) AS
SELECT DocEntry FROM NORVALOR_ENTRADAPDA_HDR_CONS WHERE DocEntry = @Documento
GO
CREATE PROCEDURE NORVALOR_UpdateEntregaPDAEnviadoASAPConsolidado @Documento NVARCHAR(250) AS
UPDATE NORVALOR_ENTRADAPDA_HDR SET EnviadoConsolidado = 1 WHERE DocEntry = @Documento
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdate_EntregaPDAHDR_CONS @DocEntry INT, @DocNum INT, @Currency NVARCHAR(250), @BPLId NVARCHAR(250), @BPLName NVARCHAR(250), @WhsCode NVARCHAR(250), @DocStatus NVARCHAR(250), @Enviada BIT, @EnviadaSAP BIT AS
UPDATE NORVALOR_ENTRADAPDA_HDR_CONS SET
    DocNum = @DocNum,
    Currency = @Currency,
    BPLId = @BPLId,
    BPLName = @BPLName,
    WhsCode = @WhsCode,
    DocStatus = @DocStatus,
    Enviada = @Enviada,
    EnviadaSAP = @EnviadaSAP
WHERE DocEntry = @DocEntry;
INSERT INTO NORVALOR_ENTRADAPDA_HDR_CONS (DocEntry, DocNum, Currency, BPLId, BPLName, WhsCode, DocStatus, Enviada, EnviadaSAP)
SELECT @DocEntry, @DocNum, @Currency, @BPLId, @BPLName, @WhsCode, @DocStatus, @Enviada, @EnviadaSAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAPDA_HDR_CONS WHERE DocEntry = @DocEntry)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateEntregaPDALine_CONS @DocEntry INT, @CrtUserId NVARCHAR(250), @CodeBars NVARCHAR(250), @LineNum INT, @ItemCode NVARCHAR(250), @LineStatus NVARCHAR(50), @Quantity DECIMAL(18,4), @CountQuantity DECIMAL(18,4), @OpenQty DECIMAL(18,4), @LeftOverQty DECIMAL(18,4), @Price DECIMAL(18,4), @Currency NVARCHAR(250), @Dscription NVARCHAR(250), @UomCode NVARCHAR(250), @UomEntry INT, @BaseQty DECIMAL(18,4), @TaxCode NVARCHAR(250), @WhsCode NVARCHAR(250), @ArtNoPedido BIT, @BinAbs INT, @ScanEndTime DATETIME, @ScanDuration DECIMAL(18,4), @CantEnviada DECIMAL(18,4) AS
UPDATE NORVALOR_ENTRADAPDA_LINE_CONS SET
    CrtUserId = @CrtUserId,
    CodeBars = @CodeBars,
    ItemCode = @ItemCode,
    LineStatus = @LineStatus,
    Quantity = @Quantity,
    CountQuantity = @CountQuantity,
    OpenQty = @OpenQty,
    LeftOverQty = @LeftOverQty,
    Price = @Price,
    Currency = @Currency,
    Dscription = @Dscription,
    UomCode = @UomCode,
    UomEntry = @UomEntry,
    BaseQty = @BaseQty,
    TaxCode = @TaxCode,
    WhsCode = @WhsCode,
    ArtNoPedido = @ArtNoPedido,
    BinAbs = @BinAbs,
    ScanEndTime = @ScanEndTime,
    ScanDuration = @ScanDuration,
    CantEnviada = @CantEnviada
WHERE DocEntry = @DocEntry AND LineNum = @LineNum;
INSERT INTO NORVALOR_ENTRADAPDA_LINE_CONS (DocEntry, CrtUserId, CodeBars, LineNum, ItemCode, LineStatus, Quantity, CountQuantity, OpenQty, LeftOverQty, Price, Currency, Dscription, UomCode, UomEntry, BaseQty, TaxCode, WhsCode, ArtNoPedido, BinAbs, ScanEndTime, ScanDuration, CantEnviada)
SELECT @DocEntry, @CrtUserId, @CodeBars, @LineNum, @ItemCode, @LineStatus, @Quantity, @CountQuantity, @OpenQty, @LeftOverQty, @Price, @Currency, @Dscription, @UomCode, @UomEntry, @BaseQty, @TaxCode, @WhsCode, @ArtNoPedido, @BinAbs, @ScanEndTime, @ScanDuration, @CantEnviada
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAPDA_LINE_CONS WHERE DocEntry = @DocEntry AND LineNum = @LineNum)
GO
CREATE PROCEDURE sp_NORVALOR_GetDatosFacturaIGTF @NumFactura NVARCHAR(250), @FechaFactura DATE, @CodCliente NVARCHAR(250) AS
SELECT NumFactura, CodCaja, CodApertura, CodCliente, FechaFactura, BaseIGTF, MontoIGTF, TasaUSD, Total FROM NORVALOR_FACTURAHDR
WHERE NumFactura = @NumFactura AND CodCliente = @CodCliente AND FechaFactura >= @FechaFactura AND FechaFactura < DATEADD(day, 1, @FechaFactura)
GO
