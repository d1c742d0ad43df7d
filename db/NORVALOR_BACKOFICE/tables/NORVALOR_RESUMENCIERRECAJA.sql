CREATE TABLE NORVALOR_RESUMENCIERRECAJA (
    NroCierre NVARCHAR(100),
    CodApertura NVARCHAR(100),
    CodCaja NVARCHAR(100),
    FechaCierre DATETIME,
    IDSucursal NVARCHAR(100),
    Sucursal NVARCHAR(100),
    TotalFacturaHDR INT,
    TotalFacturaLINE INT,
    TotalCobroHDR INT,
    TotalCobroLINE INT,
    TotalNCreditoHDR INT,
    TotalNCreditoLINE INT,
    EnviadoASAP BIT,
    EnviadoStandAlone BIT,
    EnviadoConsolidado BIT
)
