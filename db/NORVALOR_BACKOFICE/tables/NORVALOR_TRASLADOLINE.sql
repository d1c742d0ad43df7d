CREATE TABLE NORVALOR_TRASLADOLINE (
    NDocumento NVARCHAR(50),
    NroLinea INT,
    CodArticulo NVARCHAR(50),
    NomArticulo NVARCHAR(250),
    Cantidad DECIMAL(18,4),
    Precio DECIMAL(18,4),
    Estado BIT,
    Lote NVARCHAR(50),
    Clase NVARCHAR(50),
    Categoria NVARCHAR(50),
    Serial NVARCHAR(50),
    Imei NVARCHAR(50),
    CodAlterArticulo NVARCHAR(50)
)
