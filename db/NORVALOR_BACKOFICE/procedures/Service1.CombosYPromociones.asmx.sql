CREATE PROCEDURE NORVALOR_SAP_EXISTENCIA_InsertOrUpdateExistenciaCombo @CodCombo NVARCHAR(50), @Cantidad DECIMAL(18,4),
    @Usuario NVARCHAR(50), @FechaModificacion DATETIME AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Cantidad, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodCombo;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodCombo, CodigoAlmacenDefault, @Cantidad, @FechaModificacion, @FechaModificacion, @Usuario FROM NORVALOR_SAP_ARTICULO
WHERE CodArticulo = @CodCombo AND NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodCombo)
GO
CREATE PROCEDURE NORVALOR_ARTICULOALT_SelectAllCombo AS
SELECT CodArticulo, NomArticulo, CodBarra, Precio, PrecioUsd, Impuesto, Serial FROM NORVALOR_SAP_ARTICULO
WHERE GrpArticulo <> 'COMBO' ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_GET_ComboGrupoReemplazoArticulo @CodGrupo NVARCHAR(50), @CodArticuloReemplazo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COMBO_ARTICULOSALTERNATIVOS WHERE CodListaArtAlt = @CodGrupo AND CodArtAlt = @CodArticuloReemplazo
GO
CREATE PROCEDURE NORVALOR_GET_ComboGrupoReemplazo @CodCombo NVARCHAR(50), @CodArticulo NVARCHAR(50), @CodListaArtAlt NVARCHAR(50) AS
SELECT A.*, R.NomArticulo, R.CodBarra FROM NORVALOR_COMBO_ARTICULOSALTERNATIVOS A
LEFT JOIN NORVALOR_SAP_ARTICULO R ON R.CodArticulo = A.CodArtAlt
WHERE A.CodCombo = @CodCombo AND A.CodArtOrigen = @CodArticulo AND A.CodListaArtAlt = @CodListaArtAlt
ORDER BY A.NroLinea
GO
CREATE PROCEDURE NORVALOR_GET_ComboLinea @CodCombo NVARCHAR(50), @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COMBOLINE WHERE CodCombo = @CodCombo AND CodProducto = @CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCION_HDR_SelectTodas AS
SELECT * FROM NORVALOR_PROMOCIONHDR ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_PROMOCION_HDR_SelectAll AS
SELECT Codigo, Descripcion, FechaInicio, FechaFin, Estatus, CodTipoPromo FROM NORVALOR_PROMOCIONHDR ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllPromocion AS
SELECT CodArticulo, NomArticulo, CodBarra, GrpArticulo, Marca, Departamento, Categoria, Composicion, Precio, PrecioUsd
FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_PROMOCIONTIPO_SelectAll AS
SELECT CodTipoPromo, Descripcion FROM NORVALOR_PROMOCIONTIPO ORDER BY CodTipoPromo
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdatePromociones @Codigo NVARCHAR(50), @descripcion NVARCHAR(250),
    @MensajePromo NVARCHAR(250), @Estatus BIT, @FechaInicio DATE, @FechaFin DATE, @HoraInicio DATETIME, @HoraFin DATETIME,
    @Lunes BIT, @Martes BIT, @Miercoles BIT, @Jueves BIT, @Viernes BIT, @Sabado BIT, @Domingo BIT,
    @CodTipoPromo NVARCHAR(50), @PorGrupo BIT, @PorArticuloSeleccionado BIT, @EntrePrecios BIT,
    @PrecioMin DECIMAL(18,4), @PrecioMax DECIMAL(18,4), @CodGrupoArticulo NVARCHAR(50), @CodSubGrupo NVARCHAR(50),
    @CodMarca NVARCHAR(50), @CodDepartamento NVARCHAR(50), @CodCategoria NVARCHAR(50), @CodComposicion NVARCHAR(50),
    @CantidadVenta1 DECIMAL(18,4), @CantidadPagar1 DECIMAL(18,4), @PorcDescuento1 DECIMAL(18,4), @PrecioPagar1 DECIMAL(18,4),
    @CantidadVenta2 DECIMAL(18,4), @CantidadPagar2 DECIMAL(18,4), @PorcDescuento2 DECIMAL(18,4), @PrecioPagar2 DECIMAL(18,4),
    @CantidadVenta3 DECIMAL(18,4), @CantidadPagar3 DECIMAL(18,4), @PorcDescuento3 DECIMAL(18,4), @PrecioPagar3 DECIMAL(18,4),
    @CantidadVenta4 DECIMAL(18,4), @CantidadPagar4 DECIMAL(18,4), @PorcDescuento4 DECIMAL(18,4), @PrecioPagar4 DECIMAL(18,4),
    @CantidadVenta5 DECIMAL(18,4), @CantidadPagar5 DECIMAL(18,4), @PorcDescuento5 DECIMAL(18,4), @PrecioPagar5 DECIMAL(18,4),
    @CantidadVenta6 DECIMAL(18,4), @CantidadPagar6 DECIMAL(18,4), @PorcDescuento6 DECIMAL(18,4), @PrecioPagar6 DECIMAL(18,4),
    @CantidadVenta7 DECIMAL(18,4), @CantidadPagar7 DECIMAL(18,4), @PorcDescuento7 DECIMAL(18,4), @PrecioPagar7 DECIMAL(18,4),
    @FechaCreacion DATE, @FechaModificacion DATE, @usuario NVARCHAR(50), @PorExistencia BIT, @PorExistenciaStockTotal BIT,
    @CodGrupoPromo NVARCHAR(50), @SoloaListasPrecio BIT, @ListasPrecios NVARCHAR(250), @TipoCondAplicar NVARCHAR(50),
    @SoloClientesFidelizados NVARCHAR(10), @CantidadListaPrecio DECIMAL(18,4), @CodigoListaPrecio NVARCHAR(50) AS
UPDATE NORVALOR_PROMOCIONHDR SET Descripcion = @descripcion, MensajePromo = @MensajePromo, Estatus = @Estatus,
    FechaInicio = @FechaInicio, FechaFin = @FechaFin, HoraInicio = @HoraInicio, HoraFin = @HoraFin, Lunes = @Lunes,
    Martes = @Martes, Miercoles = @Miercoles, Jueves = @Jueves, Viernes = @Viernes, Sabado = @Sabado,
    Domingo = @Domingo, CodTipoPromo = @CodTipoPromo, PorGrupo = @PorGrupo,
    PorArticuloSeleccionado = @PorArticuloSeleccionado, EntrePrecios = @EntrePrecios, PrecioMin = @PrecioMin,
    PrecioMax = @PrecioMax, CodGrupoArticulo = @CodGrupoArticulo, CodSubGrupo = @CodSubGrupo, CodMarca = @CodMarca,
    CodDepartamento = @CodDepartamento, CodCategoria = @CodCategoria, CodComposicion = @CodComposicion,
    CantidadVenta1 = @CantidadVenta1, CantidadPagar1 = @CantidadPagar1, PorcDescuento1 = @PorcDescuento1,
    PrecioPagar1 = @PrecioPagar1, CantidadVenta2 = @CantidadVenta2, CantidadPagar2 = @CantidadPagar2,
    PorcDescuento2 = @PorcDescuento2, PrecioPagar2 = @PrecioPagar2, CantidadVenta3 = @CantidadVenta3,
    CantidadPagar3 = @CantidadPagar3, PorcDescuento3 = @PorcDescuento3, PrecioPagar3 = @PrecioPagar3,
    CantidadVenta4 = @CantidadVenta4, CantidadPagar4 = @CantidadPagar4, PorcDescuento4 = @PorcDescuento4,
    PrecioPagar4 = @PrecioPagar4, CantidadVenta5 = @CantidadVenta5, CantidadPagar5 = @CantidadPagar5,
    PorcDescuento5 = @PorcDescuento5, PrecioPagar5 = @PrecioPagar5, CantidadVenta6 = @CantidadVenta6,
    CantidadPagar6 = @CantidadPagar6, PorcDescuento6 = @PorcDescuento6, PrecioPagar6 = @PrecioPagar6,
    CantidadVenta7 = @CantidadVenta7, CantidadPagar7 = @CantidadPagar7, PorcDescuento7 = @PorcDescuento7,
    PrecioPagar7 = @PrecioPagar7, FechaModificacion = @FechaModificacion, Usuario = @usuario,
    PorExistencia = @PorExistencia, PorExistenciaStockTotal = @PorExistenciaStockTotal,
    CodGrupoPromo = @CodGrupoPromo, SoloaListasPrecio = @SoloaListasPrecio, ListasPrecios = @ListasPrecios,
    TipoCondAplicar = @TipoCondAplicar, SoloClientesFidelizados = @SoloClientesFidelizados,
    CantidadListaPrecio = @CantidadListaPrecio, CodigoListaPrecio = @CodigoListaPrecio
WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_PROMOCIONHDR (Codigo, Descripcion, MensajePromo, Estatus, FechaInicio, FechaFin, HoraInicio, HoraFin,
    Lunes, Martes, Miercoles, Jueves, Viernes, Sabado, Domingo, CodTipoPromo, PorGrupo, PorArticuloSeleccionado, EntrePrecios,
    PrecioMin, PrecioMax, CodGrupoArticulo, CodSubGrupo, CodMarca, CodDepartamento, CodCategoria, CodComposicion,
    CantidadVenta1, CantidadPagar1, PorcDescuento1, PrecioPagar1, CantidadVenta2, CantidadPagar2, PorcDescuento2, PrecioPagar2,
    CantidadVenta3, CantidadPagar3, PorcDescuento3, PrecioPagar3, CantidadVenta4, CantidadPagar4, PorcDescuento4, PrecioPagar4,
    CantidadVenta5, CantidadPagar5, PorcDescuento5, PrecioPagar5, CantidadVenta6, CantidadPagar6, PorcDescuento6, PrecioPagar6,
    CantidadVenta7, CantidadPagar7, PorcDescuento7, PrecioPagar7, FechaCreacion, FechaModificacion, Usuario, PorExistencia,
    PorExistenciaStockTotal, CodGrupoPromo, SoloaListasPrecio, ListasPrecios, TipoCondAplicar, SoloClientesFidelizados,
    CantidadListaPrecio, CodigoListaPrecio)
SELECT@Codigo, @descripcion, @MensajePromo, @Estatus, @FechaInicio, @FechaFin, @HoraInicio, @HoraFin,
    @Lunes, @Martes, @Miercoles, @Jueves, @Viernes, @Sabado, @Domingo, @CodTipoPromo, @PorGrupo, @PorArticuloSeleccionado, @EntrePrecios,
    @PrecioMin, @PrecioMax, @CodGrupoArticulo, @CodSubGrupo, @CodMarca, @CodDepartamento, @CodCategoria, @CodComposicion,
    @CantidadVenta1, @CantidadPagar1, @PorcDescuento1, @PrecioPagar1, @CantidadVenta2, @CantidadPagar2, @PorcDescuento2, @PrecioPagar2,
    @CantidadVenta3, @CantidadPagar3, @PorcDescuento3, @PrecioPagar3, @CantidadVenta4, @CantidadPagar4, @PorcDescuento4, @PrecioPagar4,
    @CantidadVenta5, @CantidadPagar5, @PorcDescuento5, @PrecioPagar5, @CantidadVenta6, @CantidadPagar6, @PorcDescuento6, @PrecioPagar6,
    @CantidadVenta7, @CantidadPagar7, @PorcDescuento7, @PrecioPagar7, @FechaCreacion, @FechaModificacion, @usuario, @PorExistencia,
    @PorExistenciaStockTotal, @CodGrupoPromo, @SoloaListasPrecio, @ListasPrecios, @TipoCondAplicar, @SoloClientesFidelizados,
    @CantidadListaPrecio, @CodigoListaPrecio
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PROMOCIONHDR WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_ELIMINAR_PROMOCION_LINE_BY_CODIGO @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_PROMOCIONLINE WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_INSERT_PROMOCION_ARTICULO_LINE @Codigo NVARCHAR(50), @NroLinea INT, @CantidadVenta DECIMAL(18,4),
    @CantidadPagar DECIMAL(18,4), @PorcDescuento DECIMAL(18,4), @PrecioPagar DECIMAL(18,4) AS
INSERT INTO NORVALOR_PROMOCIONLINE (Codigo, NroLinea, CantidadVenta, CantidadPagar, PorcDescuento, PrecioPagar)
VALUES (@Codigo, @NroLinea, @CantidadVenta, @CantidadPagar, @PorcDescuento, @PrecioPagar)
GO
CREATE PROCEDURE NORVALOR_BuscarPromocionSelectRow @FechaDesde DATE AS
SELECT * FROM NORVALOR_PROMOCIONHDR WHERE FechaFin >= @FechaDesde ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_PROMOCIONLINE_SelectRowByCodigo @Codigo NVARCHAR(50) AS
SELECT L.*, H.Descripcion, H.CodTipoPromo FROM NORVALOR_PROMOCIONLINE L
INNER JOIN NORVALOR_PROMOCIONHDR H ON H.Codigo = L.Codigo
WHERE L.Codigo = @Codigo ORDER BY L.NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCION_LINE_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_PROMOCIONLINE WHERE Codigo = @Codigo ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_PROMOCION_HDR_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_PROMOCIONHDR WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_POSGetNextPromocionNumber AS
SELECT MAX(Codigo) FROM NORVALOR_PROMOCIONHDR
GO
