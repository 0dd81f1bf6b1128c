USE [$(nazwa_bazy)]
GO
IF NOT EXISTS (SELECT name FROM sysobjects WHERE name = 'wersja' AND xtype = 'U') CREATE TABLE wersja (numer int, data_instalacji datetime)
GO
INSERT INTO wersja (numer, data_instalacji) VALUES (1, CURRENT_TIMESTAMP)
GO
