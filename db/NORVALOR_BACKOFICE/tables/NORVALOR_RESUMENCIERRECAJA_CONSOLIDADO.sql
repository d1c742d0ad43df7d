CREATE TABLE NORVALOR_RESUMENCIERRECAJA_CONSOLIDADO (
    NroCierre NVARCHAR(250),
    FechaCierre DATETIME,
    TotalFacturaHDR INT,
    TotalFacturaLINE INT,
    TotalCobroHDR INT,
    TotalCobroLINE INT,
    TotalNCreditoHDR INT,
    TotalNCreditoLINE INT,
    CodCaja NVARCHAR(250),
    CodApertura NVARCHAR(250),
    IDSucursal NVARCHAR(250),
    Sucursal NVARCHAR(250)
)
