-- OADM: company settings in SAP Business One's company database (catalog SAP).
-- Only SAP writes it; WSPOS reads its decimal and thousands separators.
CREATE TABLE OADM (
    DecSep   nvarchar(1),
    ThousSep nvarchar(1)
)
