CREATE TABLE NORVALOR_DESGLOSE_HDR (
    NumDesglose NVARCHAR(50),
    NumOferta NVARCHAR(50),
    CantCaja NVARCHAR(50),
    Peso DECIMAL(18,4),
    Fecha DATE,
    EnviadoaSap BIT,
    Estatus BIT,
    CantPiezas DECIMAL(18,4),
    Cliente NVARCHAR(100),
    Sucursal NVARCHAR(100),
    Supervisor NVARCHAR(100),
    Auxiliar NVARCHAR(100),
    CantCajaCont NVARCHAR(50)
)
