-- A weighbridge site's database at version 10.8, for the SQL Server stand-in: only the tables and
-- columns that the upgrade reads or alters, with a few rows.
CREATE TABLE Com.Config(Version nvarchar(10) NOT NULL, UpdateDate char(10) NOT NULL, SMSUserName nvarchar(50), SMSText nvarchar(800))
GO
INSERT INTO Com.Config (Version, UpdateDate, SMSUserName, SMSText) VALUES ('10.8', '1399/06/15', 'bascule', 'weighed')
GO
CREATE TABLE Com.Bascule(BId int IDENTITY(1,1) NOT NULL, BTime char(8) NOT NULL, TotalMablag int NOT NULL)
GO
INSERT INTO Com.Bascule (BTime, TotalMablag) VALUES ('08:15:00', 1500000)
GO
INSERT INTO Com.Bascule (BTime, TotalMablag) VALUES ('09:40:00', 2750000)
GO
CREATE TABLE Com.Ware(WId int IDENTITY(1,1) NOT NULL, WName nvarchar(50) NOT NULL)
GO
INSERT INTO Com.Ware (WName) VALUES ('Wheat')
GO
INSERT INTO Com.Ware (WName) VALUES ('Barley')
GO
CREATE TABLE Com.Cars(CId int IDENTITY(1,1) NOT NULL, CNumber nvarchar(50) NOT NULL)
GO
INSERT INTO Com.Cars (CNumber) VALUES ('12-345')
GO
CREATE TABLE Com.Person(PId int IDENTITY(1,1) NOT NULL, PName nvarchar(50) NOT NULL)
GO
INSERT INTO Com.Person (PName) VALUES ('Farmer')
GO
