CREATE TABLE NORVALOR_CAJAOPERATIVA (
    Id_CajaOperativa NVARCHAR(100),
    Descripcion NVARCHAR(100),
    Fecha_Creacion DATETIME,
    Fecha_Modificacion DATETIME,
    Usuario NVARCHAR(100),
    CuentaContable NVARCHAR(100),
    ContraPartida NVARCHAR(100),
    NCuenta NVARCHAR(100),
    NCuenta1 NVARCHAR(100),
    TipoCaja BIT
)
