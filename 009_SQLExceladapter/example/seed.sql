-- The example's database XLDB: SQLExcelExample exports dbo.items to Excel and imports the sheets back into new tables.
CREATE DATABASE XLDB
GO
USE XLDB
GO
CREATE TABLE items (id int PRIMARY KEY, name nvarchar(50), price decimal(10,2), sold datetime)
GO
INSERT INTO items VALUES (1, N'Tea', 2.50, '2024-03-14'), (2, N'Café au lait', 3.75, '2024-03-15 09:30'), (3, N'Scone, plain', NULL, NULL)
GO
