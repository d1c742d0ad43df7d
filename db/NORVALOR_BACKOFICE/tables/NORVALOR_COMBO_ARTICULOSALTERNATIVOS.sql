CREATE TABLE NORVALOR_COMBO_ARTICULOSALTERNATIVOS (
    CodListaArtAlt NVARCHAR(50),
    CodCombo NVARCHAR(50),
    CodArtOrigen NVARCHAR(50),
    NroLinea NVARCHAR(50),
    CodArtAlt NVARCHAR(50),
    PrecioComboDolares DECIMAL(18,4),
    PrecioComboBolivares DECIMAL(18,4),
    FechaCreacion DATE,
    FechaModificacion DATE
)
