-- Concept's tables as the AutoStoreReader tool uses them (columns only as used). Each firm's tables carry
-- the prefix A<firm>_; these are firm 01's. Dates are stored as 'yyyy-MM-dd HH:mm:ss'.

-- Articles: ARLAM = 1 for sheets, ARTUB = 1 for pipes; ARCOE is a pipe's weight.
CREATE TABLE A01_ART_ICO (
    CDART NVARCHAR(50) NOT NULL,
    ARDES NVARCHAR(100),
    ARLAM INT,
    ARTUB INT,
    ARMAT NVARCHAR(20),
    ARCLA NVARCHAR(20),
    ARCOE FLOAT,
    DTINS DATETIME,
    DTMDF DATETIME
);

-- Sheet formats of an article: LMCOE is the code the warehouse knows, LMDMX its length, LMPES its weight.
CREATE TABLE A01_ART_FMT (
    CDART NVARCHAR(50) NOT NULL,
    CDFMT NVARCHAR(50) NOT NULL,
    LMCOE NVARCHAR(50),
    LMDMX FLOAT,
    LMPES FLOAT,
    DTINS DATETIME,
    DTMDF DATETIME
);

-- Materials.
CREATE TABLE TAB_MAT (
    CDMAT NVARCHAR(20) NOT NULL
);

-- Settings: a key, the firm it is for ('' for none), its value and who wrote it.
CREATE TABLE TAB_CFG (
    CDCFG NVARCHAR(100) NOT NULL,
    CDAZI NVARCHAR(10) NOT NULL,
    CFVAL NVARCHAR(255),
    CFORI NVARCHAR(50)
);

-- Storage units of a store (CDMAG).
CREATE TABLE A01_UBI_ICO (
    CDMAG NVARCHAR(10) NOT NULL,
    CDUBI NVARCHAR(50) NOT NULL,
    UBDES NVARCHAR(100),
    UBORI NVARCHAR(50)
);

-- Contents of a storage unit: quantity, type, information, lot and state of each article in it.
CREATE TABLE A01_UBI_DET (
    CDMAG NVARCHAR(10) NOT NULL,
    CDUBI NVARCHAR(50) NOT NULL,
    CDART NVARCHAR(50) NOT NULL,
    UDQTA INT,
    UDTIP NVARCHAR(5),
    UDINF NVARCHAR(50),
    UDLOT NVARCHAR(50),
    UDSTA NVARCHAR(5)
);
