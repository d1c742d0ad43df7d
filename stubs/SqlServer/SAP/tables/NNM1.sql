-- NNM1: document numbering series in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [NNM1] (
    ObjectCode nvarchar(20),
    Series int,
    SeriesName nvarchar(8)
)
