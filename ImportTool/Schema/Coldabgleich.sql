-- Database Coldabgleich. The HOST1 and HOST2 jobs load both mappings: the document type of a
-- mailing product and order type, and the delivering partner of an address.
CREATE TABLE dbo.AVQ_DokType (
    mailingproduct varchar(50) NOT NULL,
    ordertype varchar(50),
    Doktype varchar(10) NOT NULL
)
GO
CREATE TABLE dbo.AVQ_PnrMapping (
    adressid varchar(20) NOT NULL,
    nrpar00 varchar(9) NOT NULL
)
