IF NOT EXISTS (SELECT name FROM master..sysdatabases WHERE name = '$(nazwa_bazy)') CREATE DATABASE [$(nazwa_bazy)]
GO
