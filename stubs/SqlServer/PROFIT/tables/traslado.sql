CREATE TABLE traslado (
    tras_num INT,
    fecha DATETIME,
    alm_orig NVARCHAR(30),
    alm_dest NVARCHAR(30),
    origen_sincronizado BIT,
    destino_sincronizado BIT
)
