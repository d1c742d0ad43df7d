-- ORTT: daily exchange rates in SAP Business One's company database (catalog SAP).
-- WSPOS's consolidation queries read the latest USD rate.
CREATE TABLE [ORTT] (
    RateDate datetime,
    Currency nvarchar(3),
    Rate numeric(19,6)
)
