CREATE TABLE NORVALOR_SEGURIDAD_NIVEL (
    Id_Usuario NVARCHAR(50),
    Jerarquia INT,
    ModificaPermiso BIT
)
