CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateEntradaPDAHDR @DocEntry INT, @DocNum INT, @Currency NVARCHAR(50), @BPLId NVARCHAR(50),
    @BPLName NVARCHAR(100), @WhsCode NVARCHAR(50), @DocStatus NVARCHAR(50), @Enviada BIT, @EnviadaSAP BIT AS
UPDATE NORVALOR_ENTRADAPDA_HDR SET DocNum = @DocNum, Currency = @Currency, BPLId = @BPLId, BPLName = @BPLName, WhsCode = @WhsCode,
    DocStatus = @DocStatus
WHERE DocEntry = @DocEntry;
INSERT INTO NORVALOR_ENTRADAPDA_HDR (DocEntry, DocNum, Currency, BPLId, BPLName, WhsCode, DocStatus, Enviada, EnviadaSAP)
SELECT @DocEntry, @DocNum, @Currency, @BPLId, @BPLName, @WhsCode, @DocStatus, @Enviada, @EnviadaSAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAPDA_HDR WHERE DocEntry = @DocEntry)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateEntradaPDALine @DocEntry INT, @CrtUserId NVARCHAR(50), @CodeBars NVARCHAR(254), @LineNum INT,
    @ItemCode NVARCHAR(50), @LineStatus NVARCHAR(50), @Quantity DECIMAL(18,4), @CountQuantity DECIMAL(18,4), @OpenQty DECIMAL(18,4),
    @LeftOverQty DECIMAL(18,4), @Price DECIMAL(18,4), @Currency NVARCHAR(50), @Dscription NVARCHAR(100), @UomCode NVARCHAR(50),
    @UomEntry INT, @BaseQty DECIMAL(18,4), @TaxCode NVARCHAR(50), @WhsCode NVARCHAR(50), @ArtNoPedido BIT, @BinAbs INT,
    @CantEnviada DECIMAL(18,4) = NULL AS
UPDATE NORVALOR_ENTRADAPDA_LINE SET CodeBars = @CodeBars, ItemCode = @ItemCode, Dscription = @Dscription, LineStatus = @LineStatus,
    Quantity = @Quantity, Price = @Price, Currency = @Currency, UomCode = @UomCode, WhsCode = @WhsCode, UomEntry = @UomEntry,
    BaseQty = @BaseQty, TaxCode = @TaxCode, BinAbs = @BinAbs
WHERE DocEntry = @DocEntry AND LineNum = @LineNum;
INSERT INTO NORVALOR_ENTRADAPDA_LINE (DocEntry, CrtUserId, LineNum, CodeBars, ItemCode, Dscription, LineStatus, Quantity, OpenQty,
    CountQuantity, LeftOverQty, Price, Currency, UomCode, WhsCode, ArtNoPedido, UomEntry, BaseQty, TaxCode, BinAbs, CantEnviada)
SELECT @DocEntry, @CrtUserId, @LineNum, @CodeBars, @ItemCode, @Dscription, @LineStatus, @Quantity, @OpenQty,
    @CountQuantity, @LeftOverQty, @Price, @Currency, @UomCode, @WhsCode, @ArtNoPedido, @UomEntry, @BaseQty, @TaxCode, @BinAbs, @CantEnviada
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ENTRADAPDA_LINE WHERE DocEntry = @DocEntry AND LineNum = @LineNum)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateTransaccionalHDR @NrodocumentoSap NVARCHAR(50), @Fecha DATE, @TipoDocumento NVARCHAR(50),
    @Enviada BIT, @StatusDocumento NVARCHAR(50), @FechaCreacion DATE, @FechaModificacion DATE, @SucursalDestino NVARCHAR(50),
    @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_TRANSACCIONALHDR SET Fecha = @Fecha, Enviada = @Enviada, StatusDocumento = @StatusDocumento,
    FechaModificacion = @FechaModificacion, SucursalDestino = @SucursalDestino, Usuario = @Usuario
WHERE NrodocumentoSap = @NrodocumentoSap AND TipoDocumento = @TipoDocumento;
INSERT INTO NORVALOR_TRANSACCIONALHDR (NrodocumentoSap, Fecha, TipoDocumento, Enviada, StatusDocumento, FechaCreacion, FechaModificacion,
    SucursalDestino, Usuario, Recibido)
SELECT @NrodocumentoSap, @Fecha, @TipoDocumento, @Enviada, @StatusDocumento, @FechaCreacion, @FechaModificacion, @SucursalDestino, @Usuario, 0
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRANSACCIONALHDR WHERE NrodocumentoSap = @NrodocumentoSap AND TipoDocumento = @TipoDocumento)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateTransaccionalLine @NrodocumentoSap NVARCHAR(50), @NumLineas INT, @Fecha DATE,
    @CodArticulo NVARCHAR(50), @Cantidad DECIMAL(18,4), @Cantidad_Procesada DECIMAL(18,4), @Cantidad_Devuelta DECIMAL(18,4),
    @TipoDocumento NVARCHAR(50), @Enviada NVARCHAR(50), @StatusDocumento NVARCHAR(50), @FechaCreacion DATE, @FechaModificacion DATE,
    @SucursalDestino NVARCHAR(50), @Usuario NVARCHAR(50) = NULL, @Almacen NVARCHAR(50) AS
UPDATE NORVALOR_TRANSACCIONALLINE SET Fecha = @Fecha, CodArticulo = @CodArticulo, Cantidad = @Cantidad, StatusDocumento = @StatusDocumento,
    FechaModificacion = @FechaModificacion, SucursalDestino = @SucursalDestino, Usuario = @Usuario, Almacen = @Almacen
WHERE NrodocumentoSap = @NrodocumentoSap AND NumLineas = @NumLineas;
INSERT INTO NORVALOR_TRANSACCIONALLINE (NrodocumentoSap, NumLineas, Fecha, CodArticulo, Cantidad, Cantidad_Procesada, Cantidad_Devuelta,
    TipoDocumento, Enviada, StatusDocumento, FechaCreacion, FechaModificacion, SucursalDestino, Usuario, Almacen)
SELECT @NrodocumentoSap, @NumLineas, @Fecha, @CodArticulo, @Cantidad, @Cantidad_Procesada, @Cantidad_Devuelta,
    @TipoDocumento, CASE WHEN @Enviada = 'TRUE' THEN 1 ELSE 0 END, @StatusDocumento, @FechaCreacion, @FechaModificacion, @SucursalDestino, @Usuario, @Almacen
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRANSACCIONALLINE WHERE NrodocumentoSap = @NrodocumentoSap AND NumLineas = @NumLineas)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateSerialesTransaccional @Documento NVARCHAR(50), @Linea INT, @CodArticulo NVARCHAR(50),
    @Serial NVARCHAR(100), @Disponible BIT, @Usuario NVARCHAR(50) = NULL, @Almacen NVARCHAR(50), @StatusDocumento NVARCHAR(50) = NULL AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL SET NumLineas = @Linea, StatusDocumento = @StatusDocumento, Usuario = @Usuario, Almacen = @Almacen
WHERE Documento = @Documento AND CodArticulo = @CodArticulo AND Serial = @Serial;
INSERT INTO NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL (Documento, CodArticulo, Serial, NumLineas, StatusDocumento, Usuario, Almacen)
SELECT @Documento, @CodArticulo, @Serial, @Linea, @StatusDocumento, @Usuario, @Almacen
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL WHERE Documento = @Documento AND CodArticulo = @CodArticulo AND Serial = @Serial)
GO
