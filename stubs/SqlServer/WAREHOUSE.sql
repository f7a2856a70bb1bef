-- The automated warehouse's own tables, as the Ciampalini plugin uses them (columns only as used).
-- Articles that Concept sends to the warehouse.
CREATE TABLE SSAARTI (
    XART NVARCHAR(50) NOT NULL,
    XDESC NVARCHAR(50),
    XUNQUANT NVARCHAR(10),
    XLUNG NVARCHAR(50),
    XQP FLOAT
);

-- The warehouse's stock: pieces (XNUMBAR) of each article in each box.
CREATE TABLE SSAGIAC (
    XART NVARCHAR(50) NOT NULL,
    XBOX NVARCHAR(20) NOT NULL,
    XNUMBAR INT,
    XLUNG NVARCHAR(50)
);
