-- NAF ERP (Oracle) package pv_pkg_ofertas_norvalor as a plain procedure of the NAF catalog of the SQL
-- Server stand-in (WSPOS tests and local runs): the first value selected is the function's answer.

-- Marks an offer of a branch, header and articles, as taken by the POS ('S').
CREATE PROCEDURE f_act_ind_procesado_e @no_cia NVARCHAR(100), @centrod NVARCHAR(100), @cod_oferta NVARCHAR(100)
AS
SELECT CASE WHEN EXISTS (SELECT 1 FROM PVENCABEZADO_OFERTA_NORVALOR WHERE NO_CIA = @no_cia AND CENTROD = @centrod AND COD_OFERTA = @cod_oferta) THEN '0' ELSE 'No existe la oferta ' + @cod_oferta END;
UPDATE PVENCABEZADO_OFERTA_NORVALOR SET IND_PROCESADO = 'S' WHERE NO_CIA = @no_cia AND CENTROD = @centrod AND COD_OFERTA = @cod_oferta;
UPDATE PVDETALLE_OFERTA_NORVALOR SET IND_PROCESADO = 'S' WHERE NO_CIA = @no_cia AND CENTROD = @centrod AND COD_OFERTA = @cod_oferta
GO
