-- BLN19: delivery bin allocations in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [BLN19] (
    DocEntry int NOT NULL,
    BinAbs int
)
