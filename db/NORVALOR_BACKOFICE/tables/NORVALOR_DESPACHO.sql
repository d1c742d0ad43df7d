CREATE TABLE NORVALOR_DESPACHO (
    NumFactura NVARCHAR(50),
    CodArticulo NVARCHAR(50),
    CodCaja NVARCHAR(50),
    CodApertura NVARCHAR(50),
    CantFacturada DECIMAL(18,4),
    CantContada DECIMAL(18,4),
    CantDespachada DECIMAL(18,4)
)
