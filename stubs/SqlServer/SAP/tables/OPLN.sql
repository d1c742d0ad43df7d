-- OPLN: price lists in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OPLN] (
    ListNum int NOT NULL PRIMARY KEY,
    ListName nvarchar(32),
    Factor numeric(19,6),
    RoundSys nvarchar(2),
    BASE_NUM int,
    PrimCurr nvarchar(3),
    ValidFor char(1),
    U_LISTA_DEVENTA char(1)
)
