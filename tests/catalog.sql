CREATE DATABASE テスト
GO
USE テスト
GO
CREATE TABLE 社員 (ID int, 氏名 nvarchar(50), 部署 varchar(20));
CREATE TABLE 部署 (部署 varchar(20), 部署名 nchar(10));
CREATE TABLE "売上 [明細]" (ID int, 金額 money);
GO
CREATE VIEW 社員一覧 AS SELECT 社員.ID, 社員.氏名, 部署.部署名 FROM 社員 LEFT JOIN 部署 ON 社員.部署 = 部署.部署
GO
CREATE PROCEDURE 社員検索 @部署 varchar(20), @件数 int AS SELECT 1
GO
CREATE PROCEDURE [部署 一覧] (@部署名 nchar(10)) AS SELECT 1
GO
CREATE TABLE 他人.住所 (氏名 nvarchar(20), 住所 nvarchar(100));
GO
CREATE PROCEDURE 他人.住所検索 @住所 nvarchar(100) AS SELECT 1
GO
CREATE DATABASE 休止
GO
ALTER DATABASE 休止 SET OFFLINE
GO
