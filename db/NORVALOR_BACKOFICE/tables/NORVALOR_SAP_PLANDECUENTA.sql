CREATE TABLE NORVALOR_SAP_PLANDECUENTA (
    CodigoCuenta NVARCHAR(50),
    DescripcionCuenta NVARCHAR(100),
    TarjetaCredito NVARCHAR(50),
    IdFPagoSAP NVARCHAR(50),
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(50)
)
