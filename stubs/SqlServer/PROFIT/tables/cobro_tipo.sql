CREATE TABLE cobro_tipo (
    cob_num INT,
    reng_num INT,
    tip_cob NVARCHAR(100),
    movi INT,
    num_doc NVARCHAR(100),
    mont_doc DECIMAL(18,4),
    mont_tmp DECIMAL(18,4),
    moneda NVARCHAR(100),
    banco NVARCHAR(100),
    cod_caja NVARCHAR(100),
    des_caja NVARCHAR(100),
    fec_cheq DATETIME,
    nombre_ban NVARCHAR(100),
    numero NVARCHAR(100),
    devuelto BIT,
    operador NVARCHAR(100),
    clave NVARCHAR(100)
)
