CREATE TABLE NORVALOR_GRUPOPROMOCIONHDR (
    CodGrupoPromo NVARCHAR(50),
    Descripcion NVARCHAR(250),
    CodGrupoArticulo NVARCHAR(50),
    CodSubGrupo NVARCHAR(50),
    CodMarca NVARCHAR(50),
    CodDepartamento NVARCHAR(50),
    CodCategoria NVARCHAR(50),
    CodComposicion NVARCHAR(50),
    SoloArticuloSelecionados BIT
)
