CREATE TABLE impuesto (
    tipo NVARCHAR(30),
    descripcio NVARCHAR(100),
    porc_vent DECIMAL(18,4)
)
