-- Example settings of the Ciampalini warehouse plugin, configuration 01: firm 01, machine CIAMP1, store 01,
-- sheets and pipes read and written, the warehouse database WAREHOUSE on the SQL Server stand-in at
-- 127.0.0.1,14330. Then one sheet article, so that the first run has something to send.
INSERT INTO TAB_CFG (CDCFG, CDAZI, CFVAL, CFORI) VALUES
    ('CIAMPALINI_01_AZI', '', '01', 'example'),
    ('CIAMPALINI_01_MAC', '', 'CIAMP1', 'example'),
    ('CIAMPALINI_01_MAG', '', '01', 'example'),
    ('CIAMPALINI_01_READ', '', '1', 'example'),
    ('CIAMPALINI_01_WRITE', '', '1', 'example'),
    ('CIAMPALINI_01_SHEETS_WAREHOUSE', '', '1', 'example'),
    ('CIAMPALINI_01_PIPES_WAREHOUSE', '', '1', 'example'),
    ('CIAMPALINI_01_PREFIX_UBI', '', 'CP', 'example'),
    ('CIAMPALINI_01_SERVERNAME', '', '127.0.0.1,14330', 'example'),
    ('CIAMPALINI_01_DATABASENAME', '', 'WAREHOUSE', 'example'),
    ('CIAMPALINI_01_USERNAME', '', 'sa', 'example'),
    ('CIAMPALINI_01_NETWORKCREDENTIAL', '', '0', 'example');

INSERT INTO TAB_MAT (CDMAT) VALUES ('S235');
INSERT INTO A01_ART_ICO (CDART, ARDES, ARLAM, ARTUB, ARMAT, DTINS) VALUES ('LAM-2', 'Sheet S235 2 mm', 1, 0, 'S235', '2026-01-10 08:00:00');
INSERT INTO A01_ART_FMT (CDART, CDFMT, LMCOE, LMDMX, LMPES, DTINS) VALUES ('LAM-2', '3000x1500', 'L2-3000', 3000, 70.65, '2026-01-10 08:00:00');
