CREATE TABLE NORVALOR_COMBOHDR (
    CodCombo NVARCHAR(50),
    NombreCombo NVARCHAR(100),
    PrecioComboDolares DECIMAL(18,4),
    PrecioComboBolivares DECIMAL(18,4),
    Inactivo BIT,
    PorExistencia BIT
)
