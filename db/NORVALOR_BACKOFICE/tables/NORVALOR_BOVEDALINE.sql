CREATE TABLE NORVALOR_BOVEDALINE (
    NroPase NVARCHAR(100),
    NroLinea INT,
    CodApertura NVARCHAR(100),
    CodCaja NVARCHAR(100),
    NomCaja NVARCHAR(100),
    Fecha DATETIME,
    Tipo_Pase NVARCHAR(100),
    TipoMoneda NVARCHAR(100),
    Monto DECIMAL(18,4),
    Comentario NVARCHAR(250),
    CodBovedaPrincipal NVARCHAR(100),
    NombreBoveda NVARCHAR(100),
    TasaUSD DECIMAL(18,4),
    TasaEUR DECIMAL(18,4),
    TasaCOP DECIMAL(18,4),
    CodigoVendedorPOS NVARCHAR(100),
    NombreVendedorPOS NVARCHAR(100)
)
