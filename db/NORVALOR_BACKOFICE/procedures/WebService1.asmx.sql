CREATE PROCEDURE sp_NORVALOR_GetDatosCobroIGTF @NroCobro NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50), @NFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSLINE
WHERE NroCobro = @NroCobro AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND NFactura = @NFactura ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_ComparativoIGTF @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @FechaNota DATE, @NFactura NVARCHAR(50),
    @CodCaja1 NVARCHAR(50), @FechaFactura DATE AS
SELECT NumNota, CodCaja, ISNULL(MontoIGTF, 0) AS MontoIGTF FROM NORVALOR_NCREDITOHDR
WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CAST(FechaNota AS DATE) = @FechaNota;
SELECT NumFactura, CodCaja, ISNULL(MontoIGTF, 0) AS MontoIGTF, ISNULL(BaseIGTF, 0) AS BaseIGTF FROM NORVALOR_FACTURAHDR
WHERE NumFactura = @NFactura AND CodCaja = @CodCaja1 AND CAST(FechaFactura AS DATE) = @FechaFactura
GO
CREATE PROCEDURE NORVALOR_UpdateCierreEnviadoConsolidado @Cierre NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_CIERRE SET EnviadoConsolidado = 1 WHERE NroCierre = @Cierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_GetFacturasFechas AS
SELECT MAX(NumFactura) AS NumFactura, MAX(FechaCreacion) AS FechaCreacion, CodApertura, CodCaja FROM NORVALOR_FACTURAHDR
WHERE FechaCreacion IS NOT NULL GROUP BY CodCaja, CodApertura ORDER BY CodCaja, CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdateFechaFactura @CodCaja NVARCHAR(50), @NumFact NVARCHAR(50), @CodApertura NVARCHAR(50), @FechaFactura DATETIME AS
UPDATE NORVALOR_FACTURAHDR SET FechaCreacion = @FechaFactura WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND FechaCreacion IS NULL
GO
CREATE PROCEDURE NORVALOR_GetNCFechas AS
SELECT NumNota, FechaCreacion, CodApertura, CodCaja FROM NORVALOR_NCREDITOHDR WHERE FechaCreacion IS NOT NULL ORDER BY CodCaja, NumNota
GO
CREATE PROCEDURE NORVALOR_UpdateFechaNC @CodCaja NVARCHAR(50), @NumFact NVARCHAR(50), @CodApertura NVARCHAR(50), @FechaFactura DATETIME AS
UPDATE NORVALOR_NCREDITOHDR SET FechaCreacion = @FechaFactura WHERE CodCaja = @CodCaja AND NumNota = @NumFact AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdate_SAP_LISTAPRECIO @Numero NVARCHAR(50), @NomLista NVARCHAR(100), @Factor DECIMAL(18,4),
    @MetRedondeo INT, @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_SAP_LISTAPRECIO SET NombreListaPrecio = @NomLista, Factor = @Factor, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoListaPrecio = @Numero;
INSERT INTO NORVALOR_SAP_LISTAPRECIO (CodigoListaPrecio, NombreListaPrecio, Factor, FechaCreacion, FechaModificacion, Usuario)
SELECT @Numero, @NomLista, @Factor, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_LISTAPRECIO WHERE CodigoListaPrecio = @Numero)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdate_SAP_VENDEDORES @CodVendedor NVARCHAR(50), @NomVendedor NVARCHAR(100), @Comision DECIMAL(18,4),
    @Telefono NVARCHAR(50), @Telefono1 NVARCHAR(50), @Correo NVARCHAR(100), @GrupoComision INT, @Activo NVARCHAR(50),
    @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_SAP_VENDEDORES SET NomVendedor = @NomVendedor, Comision = @Comision, Telefono = @Telefono, Telefono1 = @Telefono1,
    Correo = @Correo, GrupoComision = @GrupoComision, Activo = @Activo, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodVendedor = @CodVendedor;
INSERT INTO NORVALOR_SAP_VENDEDORES (CodVendedor, NomVendedor, Comision, Telefono, Telefono1, Correo, GrupoComision, Activo,
    FechaCreacion, FechaModificacion, Usuario)
SELECT @CodVendedor, @NomVendedor, @Comision, @Telefono, @Telefono1, @Correo, @GrupoComision, @Activo, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_VENDEDORES WHERE CodVendedor = @CodVendedor)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdate_SAP_FORMAPAGO @CodPago NVARCHAR(50), @Descripcion NVARCHAR(100), @MediosPago NVARCHAR(50),
    @ClasePago NVARCHAR(50), @Banco NVARCHAR(50), @Sucursal NVARCHAR(50), @Cuenta NVARCHAR(50), @Activo NVARCHAR(50),
    @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_SAP_FORMAPAGO SET Descripcion = @Descripcion, MediosPago = @MediosPago, ClasePago = @ClasePago, Banco = @Banco,
    Sucursal = @Sucursal, Cuenta = @Cuenta, Activo = @Activo, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodPago = @CodPago;
INSERT INTO NORVALOR_SAP_FORMAPAGO (CodPago, Descripcion, MediosPago, ClasePago, Banco, Sucursal, Cuenta, Activo, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodPago, @Descripcion, @MediosPago, @ClasePago, @Banco, @Sucursal, @Cuenta, @Activo, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_FORMAPAGO WHERE CodPago = @CodPago)
GO
CREATE PROCEDURE sp_NORVALOR_SAP_VENDEDORES_SelectAll AS
SELECT * FROM NORVALOR_SAP_VENDEDORES ORDER BY CodVendedor
GO
CREATE PROCEDURE sp_NORVALOR_SAP_MONEDA_SelectAll AS
SELECT * FROM NORVALOR_SAP_MONEDA ORDER BY CodigoMoneda
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ALMACEN_SelectAll AS
SELECT * FROM NORVALOR_SAP_ALMACEN ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_GET_ALMACEN_TRASLADO_DESTINO AS
SELECT CodigoAlmacen, NombreAlmacen FROM NORVALOR_SAP_ALMACEN
WHERE CodigoAlmacen NOT IN (SELECT CodigoAlmacen FROM NORVALOR_PARAMETRIZACION_ALMACENES) ORDER BY CodigoAlmacen
GO
