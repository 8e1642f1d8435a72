-- Sample databases for the SQL Server stand-in (login sa, password sa).
GO
CREATE DATABASE 社内
GO
USE 社内
GO
CREATE TABLE 社員 (ID int, 氏名 nvarchar(50), 部署 varchar(20), 入社日 datetime);
CREATE TABLE 部署 (部署 varchar(20), 部署名 nvarchar(30));
CREATE TABLE [売上 明細] (ID int, 社員ID int, 金額 money, 数量 decimal(10, 2));
GO
CREATE VIEW 社員一覧 AS SELECT 社員.ID, 社員.氏名, 部署.部署名 FROM 社員 LEFT JOIN 部署 ON 社員.部署 = 部署.部署
GO
CREATE PROCEDURE 社員検索 @部署 varchar(20), @氏名 nvarchar(50) = NULL
AS
SELECT * FROM 社員 WHERE 部署 = @部署 AND (@氏名 IS NULL OR 氏名 = @氏名)
GO
CREATE DATABASE 在庫
GO
USE 在庫
GO
CREATE TABLE 商品 (ID int, 商品名 nvarchar(40), 単価 money);
GO
