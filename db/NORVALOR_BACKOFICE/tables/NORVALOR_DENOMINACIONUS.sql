CREATE TABLE NORVALOR_DENOMINACIONUS (
    NCobro NVARCHAR(50),
    NFactura NVARCHAR(50),
    Fecha DATE,
    Denominacion INT,
    Serial NVARCHAR(50),
    CodCaja NVARCHAR(50),
    Comentario NVARCHAR(250),
    MontoPago DECIMAL(18,4),
    TipoMoneda NVARCHAR(50),
    TipoTransaccion NVARCHAR(50),
    CodApertura NVARCHAR(50),
    NumLinea INT,
    NumFactFiscal NVARCHAR(50)
)
