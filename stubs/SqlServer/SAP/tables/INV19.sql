-- INV19: A/R invoice bin allocations in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [INV19] (
    DocEntry int NOT NULL,
    BinAbs int
)
