-- Database EDOKA. vv: the contracts that the VV job reads from its XML file (nevvg00, nrpar00,
-- bezeichnung, eroeffnet), with the key NRVVG00 and the language NRSPR00 that it sets.
CREATE TABLE dbo.vv (
    NRVVG00 int NOT NULL PRIMARY KEY,
    nevvg00 varchar(17),
    nrpar00 varchar(9),
    bezeichnung varchar(100),
    eroeffnet varchar(10),
    NRSPR00 int
)
