-- Tables and views the connector (WebSync, 001) and its dashboard's data layer (005, for 002's windows) read and write, in
-- RPOS7: the base database of CONNECT_DB_LIST, the MainDB and DBNAME of localdata.ini. A database added to CONNECT_DB_LIST
-- needs the tables marked "each synced database".
CREATE DATABASE RPOS7;
GO
ALTER DATABASE RPOS7 SET ALLOW_SNAPSHOT_ISOLATION ON;
GO
USE RPOS7;
-- The shop: customer id, licence (order) number, product code (fnencrypt with the key clsProcess decrypts it with) and
-- versions. MSM_BASE_PRDCODE is Blowfish text from the licence component; there is none without a licence.
CREATE TABLE MED_SHOP_MAST (MSM_ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, MSM_CUSTOMERID varchar(20) NULL, MSM_RCVER varchar(20) NULL,
  MSM_SCHEMA_VERSION varchar(20) NULL, MSM_RAD_LIC_NO varchar(30) NULL, MSM_PROD_CODE nvarchar(30) NULL, MSM_BASE_PRDCODE nvarchar(100) NULL,
  MSM_DEFAULT int NULL, MSM_TIMESTAMP rowversion, MSM_LIC_VALUE varchar(100) NULL);
-- Add-on licences; 706 is the cloud connector, its API key is Blowfish text that only the licence component decrypts.
CREATE TABLE MED_ADDON_LIC_MAST (ADDON_PROD_CODE int NOT NULL, ADDON_APIKEY varchar(500) NULL);
-- Databases to sync; db_type 'base' names the one that holds the connector's own tables. Activation sets IS_SYNC on those
-- with a CERTIFIED_STATUS; DB_SET goes to the accounts program for a 'trac' database.
CREATE TABLE CONNECT_DB_LIST (TSID int IDENTITY(1,1) NOT NULL, DB_NAME varchar(128) NOT NULL, DB_TYPE varchar(20) NULL, IS_DYNAMIC int NULL,
  IS_SYNC int NULL, [TIMESTAMP] timestamp, LOCALDBRES smallint NOT NULL DEFAULT 0, DB_SET int NOT NULL DEFAULT 0, CERTIFIED_STATUS varchar(20) NULL);
-- WLS_ISACTIVE 'Y' once the dashboard (002) has activated the connector.
CREATE TABLE WEBSYNC_LAST_SYNC_STATUS (WLS_ISSUSPENDED int NULL DEFAULT 0, WLS_LASTSYNC_STS char(1) NULL, WLS_LASTSYNC_DT varchar(30) NULL,
  WLS_ISACTIVE char(1) NULL);
CREATE TABLE WEBSYNC_INFO (WI_ID int IDENTITY(1,1) NOT NULL, WI_DATE datetime NULL, WI_TYPE varchar(20) NULL, WI_OPERATION varchar(100) NULL,
  WI_MESSAGE varchar(500) NULL, WI_ERRNO varchar(20) NULL, WI_ERRDESC varchar(500) NULL);
CREATE TABLE WEBSYNC_HISTORY (WH_ID int NOT NULL, WH_ST_DT datetime NULL, WH_ED_DT datetime NULL);
-- Uploads: one header per basket (P pending, C committed, F failed; file A present, D deleted), one detail per chunk.
CREATE TABLE WSYNC_OUTBOUND_HDR (WOH_ID int IDENTITY(1,1) NOT NULL, WOH_TRAN_DATE datetime NULL, WOH_BUCKET_ID bigint NULL, WOH_STATUS char(1) NULL,
  WOH_FILE_NAME varchar(500) NULL, WOH_LAST_UPLOADED_FILE varchar(500) NULL, WOH_FILE_MD5 varchar(32) NULL, WOH_TOTAL_PARTS int NULL,
  WOH_FILE_DELETED char(1) NOT NULL DEFAULT 'A');
CREATE TABLE WSYNC_OUTBOUND_DTL (WOD_ID int IDENTITY(1,1) NOT NULL, WOD_HDR_ID int NULL, WOD_CHUNKFILE_NAME varchar(500) NULL,
  WOD_CHUNKFILE_FULLPATH varchar(1000) NULL, WOD_STS_CODE varchar(10) NULL, WOD_EXCEPTION varchar(1000) NULL, WOD_PART_NO int NULL,
  WOD_STS char(1) NULL, WOD_RESOLUTION_TYPE int NULL, WOD_FILE_DELETED varchar(1) NULL);
-- Upgrade lock (INIT_LOCK) and data-reset lock (DATA_RESET_INIT); a service pack that is still running is in the view.
CREATE TABLE CONNECT_LOCK_STATUS (CLS_LOCK_ID bigint NULL, CLS_LOCK_STATUS varchar(30) NULL, CLS_FROM_VERSION varchar(30) NULL,
  CLS_TO_VERSION varchar(30) NULL, CLS_PATCH_STATUS varchar(30) NULL);
CREATE TABLE CONNECT_PDC_STATUS (CPS_ID int IDENTITY(1,1) NOT NULL, CPS_VERSION varchar(500) NULL, CPS_LOCKID varchar(20) NULL, CPS_STATUS varchar(30) NULL);
CREATE TABLE LASTRESTORETIMESTAMP (DBNAME varchar(128) NULL, CONNECTPLUSREQID varchar(20) NULL, LASTTIMESTAMP varchar(30) NULL);
CREATE TABLE BACKUP_INFO (PROP_NAME varchar(50) NULL, PROP_VALUE varchar(1000) NULL);
-- What the dashboard's Activation checks read (005): the admin's mobile number (employee 1), the product's properties
-- (WR_INSTALLATION_STATUS_POSTED_TO_SAM 1 once the web reporter is installed), the sequences (ISHQE/ISVSS 1 in a chain
-- head office or VSS installation; CONNECPLUS), the product's version, the companies (TRACINSTALL 1 where Trac is
-- installed), the add-ons' activation and the support issues waiting to be posted (SAM_RESPONSE_SUCCESS_STATUS 1 once posted).
CREATE TABLE RSM_EMPLOYEE_MASTER (REM_EMP_ID int NOT NULL PRIMARY KEY, REM_MOBILE varchar(20) NULL);
CREATE TABLE PROJECT_PROPERTIES (PROP_NAME varchar(100) NOT NULL, PROP_VALUE varchar(1000) NULL);
CREATE TABLE MED_SEQ_MAST (MSQM_TRAN_TYPE varchar(20) NOT NULL, MSQM_TRAN_SLNO int NULL);
CREATE TABLE SOLBENIA_PRODUCT_CONFIG (GPC_CRNT_VERID varchar(20) NULL, GPC_EXT_VERID varchar(50) NULL);
CREATE TABLE COMPANYMAST (TRACINSTALL int NULL);
CREATE TABLE MED_ADDON_META (MAM_ADDON_CODE int NOT NULL, MAM_IS_ACTIVATED char(1) NULL);
CREATE TABLE PRODUCT_ISSUELOG_SAMPOST (ID int IDENTITY(1,1) NOT NULL, VERSION varchar(30) NULL, ISSUEDATETIME varchar(30) NULL,
  ISSUECATEGORY varchar(100) NULL, PRIORITY varchar(20) NULL, SEVERITY varchar(20) NULL, DESCRIPTION nvarchar(max) NULL, USERID varchar(20) NULL,
  SYSTEMNAME varchar(100) NULL, STATUS varchar(30) NULL, COMPLAINT_CODE varchar(10) NULL, SAMURL nvarchar(max) NULL, SAM_RESPONSE_STATUS varchar(100) NULL,
  SAM_RESPONSE_ID varchar(30) NULL, SAM_RESPONSE_SUCCESS_STATUS int NULL);
-- The messages of each DBCC CHECKDB run, in the columns of its TABLERESULTS (as the SQL stand-in gives them).
CREATE TABLE DBCC_HISTORY_4_SP (Error int NULL, Level int NULL, State int NULL, MessageText nvarchar(2048) NULL, DbId int NULL);
GO
-- DB CheckUp: checks the named database and keeps the messages; the dashboard reads the "CHECKDB found ..." lines.
CREATE PROCEDURE usp_CheckDBIntegrity_4_SP @dbname varchar(128)
AS
BEGIN
  SET NOCOUNT ON;
  INSERT INTO DBCC_HISTORY_4_SP (Error, Level, State, MessageText, DbId)
    EXEC sp_executesql N'DBCC CHECKDB (@db) WITH TABLERESULTS', N'@db varchar(128)', @db = @dbname
END
GO
-- Enables (@ENABLESTATE 1) or disables an add-on; @RESULT SUCCESS, or FAILURE when the add-on is unknown.
CREATE PROCEDURE SP_ENABLE_ADDON @ADDON_CODE int, @ENABLESTATE int, @RESULT nvarchar(200) OUTPUT
AS
BEGIN
  SET NOCOUNT ON;
  UPDATE MED_ADDON_META SET MAM_IS_ACTIVATED = CASE WHEN @ENABLESTATE = 1 THEN 'Y' ELSE 'N' END WHERE MAM_ADDON_CODE = @ADDON_CODE
  SET @RESULT = CASE WHEN @@ROWCOUNT > 0 THEN 'SUCCESS' ELSE 'FAILURE: no add-on ' + CAST(@ADDON_CODE AS varchar(10)) END
END
GO
CREATE VIEW VU_CONNECTPLUS_SPACK_STATE AS SELECT CLS_LOCK_ID FROM CONNECT_LOCK_STATUS WHERE CLS_PATCH_STATUS = 'RUNNING';
GO
-- Each synced database: the tables to export (CTL_TIMESTAMP_COL empty or CFL_IS_FULL_SYNC 1: every row, else the rows
-- changed since the cloud's timestamp), the export's bookkeeping and the rows an upgrade leaves to send afterwards.
CREATE TABLE CONNECT_TABLE_LIST (CTL_TABLENAME varchar(128) NOT NULL, CTL_TIMESTAMP_COL varchar(128) NULL, CTL_IS_INDEX int NOT NULL DEFAULT 0,
  CTL_IS_DYNAMIC_TABLE int NOT NULL DEFAULT 0, CTL_AUTO_ID_COL varchar(128) NOT NULL, CTL_TABLEORDER int NOT NULL);
CREATE TABLE CONNECT_FSTABLE_LIST (CFL_TABLE_NAME varchar(128) NOT NULL, CFL_IS_FULL_SYNC int NULL DEFAULT 0, CFL_LAST_FULL_SYNC_TS bigint NULL DEFAULT 0,
  CFL_IS_FOR_FIRST_SYNC int NULL DEFAULT 1);
CREATE TABLE DB_BACKUP_INFO (PROP_NAME varchar(50) NULL, PROP_VALUE varchar(100) NULL);
CREATE TABLE TABLE_ROW_COUNT (TABLE_NAME varchar(128) NULL, RECORDS bigint NULL);
CREATE TABLE MED_REQUEST_PROCESS (MRP_ID int IDENTITY(1,1) NOT NULL, MRP_REQUEST_ID int NULL, MRP_DATE datetime NULL DEFAULT GETDATE());
CREATE TABLE CONNECT_PATCH_TIMESTAMP (CPT_BEFORE_PATCH_TS bigint NULL, CPT_AFTER_PATCH_TS bigint NULL);
CREATE TABLE CONNECT_UNSYNCED_RECORDS (CUR_TABLENAME varchar(128) NULL, CUR_TABLETSID bigint NULL);
CREATE TABLE CONNECT_PATCH_UPDATE_TABLES (CPUT_TABLE_NAME varchar(128) NULL, CPUT_TEMP_TABLE_NAME varchar(128) NULL);
CREATE TABLE CONNECT_PATCH_INSERT_TABLES (CPIT_TABLE_NAME varchar(128) NULL, CPIT_MAX_AUTOID bigint NULL, CPIT_AFTER_PATCH_AUTOID bigint NULL);
CREATE TABLE UPDATE_COLUMN_DETAILS (UCD_TABLE_NAME varchar(128) NULL, UCD_COLUMN_NAME varchar(128) NULL);
-- DB Key Validation's findings (Check_for_Duplicate_primarykey), which the dashboard lists.
CREATE TABLE TBL_PK_VALIDATION_RESULT (TABLENAME varchar(128) NULL, COLUMNNAME varchar(128) NULL, REMARKS varchar(500) NULL);
GO
CREATE VIEW VU_CONNECT_TABLE_LIST AS
  SELECT CTL_TABLENAME, CTL_TIMESTAMP_COL, CTL_IS_INDEX, CTL_IS_DYNAMIC_TABLE, CTL_AUTO_ID_COL, CTL_TABLEORDER,
    CFL_IS_FULL_SYNC AS IS_FULL_SYNC, CFL_IS_FOR_FIRST_SYNC
  FROM CONNECT_TABLE_LIST LEFT JOIN CONNECT_FSTABLE_LIST ON CFL_TABLE_NAME = CTL_TABLENAME;
GO
-- Before an upgrade (INIT_UNSYNC): the rows of each listed table changed since the cloud's last timestamp, to send after it.
CREATE PROCEDURE proc_postUnsyncedData @lasttimestamp bigint, @dbname varchar(128), @isconnect int, @status nvarchar(200) OUTPUT
AS
BEGIN
  SET NOCOUNT ON;
  DECLARE @order int = 0, @table varchar(128), @ts varchar(128), @id varchar(128), @sql nvarchar(2000);
  WHILE 1 = 1
  BEGIN
    SELECT TOP 1 @order = CTL_TABLEORDER, @table = CTL_TABLENAME, @ts = CTL_TIMESTAMP_COL, @id = CTL_AUTO_ID_COL
      FROM CONNECT_TABLE_LIST WHERE CTL_TABLEORDER > @order AND ISNULL(CTL_TIMESTAMP_COL, '') <> '' ORDER BY CTL_TABLEORDER
    IF @@ROWCOUNT = 0 BREAK
    SET @sql = N'INSERT INTO CONNECT_UNSYNCED_RECORDS (CUR_TABLENAME, CUR_TABLETSID) SELECT ''' + @table + ''', ' + @id + ' FROM ' + @table
      + ' WHERE ' + @ts + ' > CAST(@from AS binary(8))'
    EXEC sp_executesql @sql, N'@from bigint', @from = @lasttimestamp
  END
  SELECT @status = 'unsynced rows: ' + CAST(COUNT(*) AS varchar(10)) FROM CONNECT_UNSYNCED_RECORDS
END
GO
-- DB Key Validation (the dashboard passes @iswebsync 1): each listed table's id column must be unique, as the cloud keeps it.
-- The duplicated ids are the findings; @RESULT is '1##...' when there are none, '0##...' otherwise.
CREATE PROCEDURE Check_for_Duplicate_primarykey @iswebsync int, @RESULT nvarchar(200) OUTPUT
AS
BEGIN
  SET NOCOUNT ON;
  DECLARE @order int = 0, @table varchar(128), @id varchar(128), @sql nvarchar(2000);
  DELETE FROM TBL_PK_VALIDATION_RESULT
  WHILE 1 = 1
  BEGIN
    SELECT TOP 1 @order = CTL_TABLEORDER, @table = CTL_TABLENAME, @id = CTL_AUTO_ID_COL
      FROM CONNECT_TABLE_LIST WHERE CTL_TABLEORDER > @order ORDER BY CTL_TABLEORDER
    IF @@ROWCOUNT = 0 BREAK
    SET @sql = N'INSERT INTO TBL_PK_VALIDATION_RESULT (TABLENAME, COLUMNNAME, REMARKS) SELECT @table, @id, ''Duplicate key '' + CAST('
      + @id + ' AS varchar(100)) FROM ' + @table + ' GROUP BY ' + @id + ' HAVING COUNT(*) > 1'
    EXEC sp_executesql @sql, N'@table varchar(128), @id varchar(128)', @table = @table, @id = @id
  END
  SELECT @RESULT = CASE WHEN COUNT(*) = 0 THEN '1##No duplicate keys' ELSE '0##Duplicate keys: ' + CAST(COUNT(*) AS varchar(10)) END
    FROM TBL_PK_VALIDATION_RESULT
END
GO
INSERT INTO CONNECT_DB_LIST (DB_NAME, DB_TYPE, IS_DYNAMIC, IS_SYNC) VALUES ('RPOS7', 'base', 0, 1);
INSERT INTO WEBSYNC_LAST_SYNC_STATUS (WLS_ISSUSPENDED) VALUES (0);
INSERT INTO MED_SHOP_MAST (MSM_CUSTOMERID, MSM_RCVER, MSM_SCHEMA_VERSION, MSM_RAD_LIC_NO, MSM_PROD_CODE, MSM_DEFAULT)
  VALUES ('C1001', '12', '7.0.12', 'RAD-1001', N'|s‚‰', 1);
-- The key the licence server syncs here; without a licence the component refuses to decrypt it.
INSERT INTO MED_ADDON_LIC_MAST (ADDON_PROD_CODE, ADDON_APIKEY) VALUES (706, 'synced-from-the-licence-server');
INSERT INTO MED_ADDON_META (MAM_ADDON_CODE, MAM_IS_ACTIVATED) VALUES (706, 'N');
INSERT INTO RSM_EMPLOYEE_MASTER (REM_EMP_ID) VALUES (1);
INSERT INTO CONNECT_TABLE_LIST (CTL_TABLENAME, CTL_TIMESTAMP_COL, CTL_AUTO_ID_COL, CTL_TABLEORDER) VALUES
  ('DB_BACKUP_INFO', NULL, 'PROP_NAME', 1), ('MED_SHOP_MAST', 'MSM_TIMESTAMP', 'MSM_ID', 2);
INSERT INTO CONNECT_FSTABLE_LIST (CFL_TABLE_NAME) VALUES ('MED_SHOP_MAST');
