-- OBCD: item barcodes in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OBCD] (
    BcdCode nvarchar(254),
    ItemCode nvarchar(50)
)
