-- OITW: item stock per warehouse in SAP Business One's company database (catalog SAP).
-- WSPOS's SAP sync and integrator read it.
CREATE TABLE [OITW] (
    ItemCode nvarchar(50),
    WhsCode nvarchar(8),
    OnHand numeric(19,6)
)
