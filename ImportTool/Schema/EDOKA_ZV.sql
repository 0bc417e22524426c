-- Database EDOKA_ZV. The ZV job looks up a blank partner number from the contract number;
-- 0 means not found.
CREATE TABLE dbo.vv (
    nevvg00 varchar(17) NOT NULL PRIMARY KEY,
    nrpar00 int NOT NULL
)
GO
CREATE PROCEDURE dbo.sp_get_nrpar00 @nevvg00 varchar(17), @nrpar00 int OUTPUT AS
SELECT @nrpar00 = COALESCE((SELECT nrpar00 FROM dbo.vv WHERE nevvg00 = @nevvg00), 0)
