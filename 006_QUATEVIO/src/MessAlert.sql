-- MessAlert: the tables and columns DBConn's SQL names, in their plainest form (T-SQL).
create table ESST_MAS_Results (autoID int identity(1,1), itemClassID varchar(10), doUserID varchar(100), doDateTime datetime, doIP varchar(50), name varchar(100), adminMod int);
create table ESST_MAS_Users (autoID int identity(1,1), userName varchar(100), userIP varchar(50), isAdmin int);
create table ESST_RuleCodes (userName varchar(100), ruleCodes varchar(200));
create table ESST_AlertTime (itemID varchar(10), startTime datetime, endTime datetime, isMod int);
create table ESST_MAS_EditLog (doDate datetime, results varchar(500), userName varchar(100), realName varchar(100), doUserName varchar(100), doRealName varchar(100));
-- usersDbInfo: 'connection string|||| users query' (DBConn reads the first and the fifth part).
create table ESST_SystemInfo (usersDbInfo varchar(500));
-- The users database: here the same database.
create table account (email varchar(100), password varchar(100), name varchar(100));
insert into ESST_AlertTime (itemID) values ('001');
insert into ESST_SystemInfo (usersDbInfo) values ('Data Source=127.0.0.1;Initial Catalog=MessAlert;User Id=messalert;Password=MessAlert#2026;||||select email,name from account');
