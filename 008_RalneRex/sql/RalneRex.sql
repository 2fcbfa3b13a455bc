-- Tables the auto database backup (RalneRex) reads and writes: its config in master, data_issue in msdb, and the product database's
-- tables (here RPOS7, the MainDB/DBName of localdata.ini, with RPOS7ACC as its accounts database).
IF OBJECT_ID('master.dbo.ADB_CONFIG') IS NULL
  CREATE TABLE master.dbo.ADB_CONFIG (CONFIG varchar(8000), ProductName varchar(15));
IF OBJECT_ID('msdb.dbo.data_issue') IS NULL
  CREATE TABLE msdb.dbo.data_issue (id int IDENTITY(1,1) NOT NULL, database_id int NULL, error_no int NULL, error_desc varchar(200) NULL,
    submitted_date datetime NULL, last_updated_date datetime NULL, sts varchar(20) NULL, source varchar(20) NULL,
    sysName varchar(20) NULL, complaint_id varchar(10) NULL);
GO
CREATE DATABASE RPOS7ACC;
GO
CREATE DATABASE RPOS7;
GO
USE RPOS7;
CREATE TABLE med_shop_mast (msm_customerid varchar(20) NULL, msm_rcver varchar(20) NULL, msm_default int NULL);
CREATE TABLE MED_SEQ_MAST (msqm_tran_type varchar(20) NOT NULL, msqm_tran_slno smallint NULL);
CREATE TABLE Gdrive_dtl (gd_name varchar(100) NULL, gd_email varchar(100) NULL, gd_pic varchar(500) NULL, gd_BytesTotal varchar(20) NULL, gd_BytesUsed varchar(20) NULL);
CREATE TABLE gdrive_info (gi_path varchar(500) NULL, gi_status varchar(20) NULL);
CREATE TABLE POST_TO_CRM (PTC_ID int IDENTITY(1,1) NOT NULL, PTC_PURPOSE varchar(100) NULL, PTC_META_DATA nvarchar(max) NULL, PTC_ATTACHMENT varbinary(max) NULL,
  PTC_REMARKS nvarchar(1000) NULL, PTC_STATUS char(1) NOT NULL DEFAULT 'P', PTC_DATETIME varchar(8) NULL, PTC_SYSTEM_NAME varchar(50) NULL);
CREATE TABLE med_barcode_profile (MBP_PROFILE_ID varchar(50) NOT NULL, MBP_PROFILE_PATH varchar(500) NULL);
CREATE TABLE med_barprint_profile (mbp_name varchar(50) NOT NULL, mbp_filename varchar(500) NULL);
CREATE TABLE DEVICE_SETTINGS_LIST_DTL (DSLD_PK int NOT NULL, DSLD_VALUES varchar(500) NULL);
-- The shop row: customer id and the product version that goes into backup file names.
INSERT INTO med_shop_mast (msm_customerid, msm_rcver, msm_default) VALUES ('C1', '7.0.1', 1);
GO
