CREATE TABLE NORVALOR_TRASLADOHDR (
    NDocumento NVARCHAR(50),
    CodSucursalOrigen NVARCHAR(50),
    CodAlmOrigen NVARCHAR(50),
    NomAlmOrigen NVARCHAR(100),
    CodSucursalDestino NVARCHAR(50),
    CodAlDestino NVARCHAR(50),
    NomAlmDestino NVARCHAR(100),
    Fecha DATE,
    TotalCostoBs DECIMAL(18,4),
    TotalCostoOM DECIMAL(18,4),
    Enviado BIT,
    Recibido BIT,
    EnviadoASAP BIT
)
