-- UGP1: units of a unit-of-measure group in SAP Business One's company database (catalog SAP).
-- Only SAP writes it; WSPOS reads it for an item's pieces per unit.
CREATE TABLE UGP1 (
    UgpEntry int NOT NULL,
    UomEntry int NOT NULL,
    BaseQty  numeric(19,6)
)
