-- NAF ERP (Oracle) package pv_pkg_ajuste_norvalor as a plain procedure of the NAF catalog of the SQL
-- Server stand-in (WSPOS tests and local runs): the first value selected is the function's answer.

-- Marks a branch's pending inventory adjustments as taken by the POS ('S').
CREATE PROCEDURE f_act_ind_procesado @no_cia NVARCHAR(100), @centro NVARCHAR(100)
AS
SELECT '0';
UPDATE ARINAJU_TXT SET IND_PROCESADO = 'S' WHERE NO_CIA = @no_cia AND CENTRO = @centro AND IND_PROCESADO = 'N'
GO
