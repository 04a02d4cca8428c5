-- The Sample database's tables, on PostgreSQL standing in for SQL Server. Names are left unquoted, so
-- the program's SQL (SELECT * FROM Company) finds them whatever case it writes them in.
CREATE SCHEMA IF NOT EXISTS dbo;

CREATE TABLE IF NOT EXISTS dbo.Company (
    CompanyMasterID integer PRIMARY KEY,
    CompanyID varchar(50),
    CompanyName varchar(50),
    AddressLine1 varchar(10),
    AddressLine2 varchar(50),
    City varchar(16),
    State varchar(50),
    ZipCode varchar(50)
);

CREATE TABLE IF NOT EXISTS dbo.State (
    StateMasterID integer PRIMARY KEY,
    State varchar(50),
    StateName varchar(50),
    ZipCodeLowest varchar(50),
    ZipCodeHighest varchar(50),
    TrailerLength varchar(50)
);
