CREATE TABLE NORVALOR_CARGOS (
    Id_Cargo NVARCHAR(50),
    Cargo NVARCHAR(100),
    ActivarComision BIT,
    PorcComision DECIMAL(18,4)
)
