-- The tables SolmeVo (003, appointments) reads and writes: RPOS7 (the POS database of clsData), the accounts vouchers in
-- RPOS7TRACDB and the print server's queue; then the master rows a fresh shop needs to book (category, services, staff).
CREATE DATABASE RPOS7;
GO
CREATE DATABASE RPOS7TRACDB;
GO
CREATE DATABASE printserver;
GO
USE RPOS7TRACDB;
CREATE TABLE accofflinevoucher (companycode int, divisioncode int, ledgercode int, amount money);
GO
USE printserver;
CREATE TABLE PPTStatus (SystemName varchar(50), ConnectionString varchar(500), ProfileId int, LocalLanguageNo int,
  PrintPriview int, PrintNo varchar(20), SingleArg int, Server varchar(50), ExeFile int);
GO
USE RPOS7;
CREATE TABLE MED_CATEGORY_dtl (MCD_CAT_CODE int, MCD_CAT_NAME varchar(50), mcd_cat_aname varchar(30));
CREATE TABLE MED_ITEM_HDR (MIH_ITEM_CODE int, MIH_ITEM_NAME varchar(100), MIH_MRP money, MIH_SERVICE_DURATION int,
  MIH_PRODTYPE int, MIH_CATEGORY_1 int, mih_easy_recharge int DEFAULT 0);
CREATE TABLE MED_PRODSET_ITEM_MAST (TSID int IDENTITY(1,1), MPIM_CODE int, MPIM_ITEM_CODE int);
CREATE TABLE Med_Sales_Man (MSM_CODE int, MSM_NAME varchar(50));
CREATE TABLE MED_EMP_VS_SERVICE (MEVS_EMP_ID int, mevs_service_code int);
CREATE TABLE MED_RESOURCE_MASTER (MRM_ID int, MRM_NAME varchar(50));
CREATE TABLE MED_RESOURCE_VS_SERVICE (MRVS_ITEM_CODE int, MRVS_RES_ID int);
CREATE TABLE MED_CUSTOMER_MAST (MCM_CUST_CODE int, MCM_CUST_NAME varchar(100), MCM_CUST_ADDR1 varchar(100), MCM_CUST_ADDR2 varchar(100),
  MCM_CUST_ADDR3 varchar(100), MCM_PLACE varchar(50), MCM_CUST_TEL varchar(25), MCM_PHONE1 varchar(25), MCM_PHONE2 varchar(25),
  mcm_compid int, mcm_diviid int);
CREATE TABLE MED_CUSTOMER_VS_MEMBERS (MCVM_AUTO_ID int IDENTITY(1,1), MCVM_MEMBER_NAME varchar(100), MCVM_CUST_CODE int);
CREATE TABLE MED_PAKAGE_MASTER (MPM_ID int, MPM_NAME varchar(50), MPM_BONUS_ALLOWED int);
CREATE TABLE MED_MEMBERSHIP_CONFIG (MMC_PACK_CODE int, MMC_CUST_CODE int, MMC_CUST_MEMO_CODE int);
CREATE TABLE med_local_system (MLS_CTR_CODE varchar(20));
CREATE TABLE med_seq_mast (msqm_tran_type varchar(20), msqm_tran_slno int);
CREATE TABLE MED_PRINT_PROFILES (MPP_PROFILE_ID int, mpp_profile_type varchar(20), MPP_COUNTER_CODE varchar(20));
CREATE TABLE alert_product_notify (apn_id int IDENTITY(1,1), apn_message varchar(max), apn_submit_time datetime, apn_status char(1));
-- Working hours per weekday (0 = Sunday); only the time of day counts.
CREATE TABLE tblBIZworkingdays (tbwh_Day int, tbwh_Working_start_time datetime, tbwh_Working_end_time datetime, tbwh_Working_status int);
-- Ticket lines being booked at a counter (ttd_Ticket_Fk = 0) until the ticket is saved.
CREATE TABLE tblTicket_dtl (ttd_Pk int IDENTITY(1,1), ttd_Ticket_Fk int, ttd_Item_FK int, ttd_Emp_fk int, ttd_Res_Fk int,
  ttd_App_Begin_Time datetime, ttd_App_end_Time datetime, ttd_App_Duration int, ttd_Counter varchar(20));
CREATE TABLE tbl_App_Ticket_hdr (tath_Ticket_Pk int IDENTITY(1,1), tath_Customer_code int, tath_customer_name varchar(100),
  tath_customer_phone varchar(25), tath_Customer_Type int, tath_member_fk int, tath_member_name varchar(100), tath_package_fk int,
  tath_amount money, tath_App_Status varchar(20), tath_app_date datetime, tath_sot_type varchar(30), tath_check_in_time datetime,
  tath_booked_time datetime, tath_cancel_reason varchar(200), tath_bill_status int, tath_bill_Pk int);
CREATE TABLE tbl_App_Ticket_dtl (tatd_ID int IDENTITY(1,1), tatd_TicketFk int, tatd_Item_code int, tatd_Emp_code int, tatd_res_code int,
  tatd_app_BeginTime datetime, tatd_app_end_Time datetime, tatd_app_duration int, tatd_Amount money, tatd_item_ass_code int,
  tatd_Performed_Emp_Code int, tatd_Job_start_Time datetime, tatd_Job_end_Time datetime);
-- Employees' and resources' appointments: ticket services (type T) and blocks (O off, L leave, B break).
CREATE TABLE tblAppointments (ta_ID int IDENTITY(1,1), ta_Ticket_Fk int, ta_App_Employee_Fk int, ta_App_Res_Fk int, ta_App_date datetime,
  ta_App_From_Time datetime, ta_App_Duration int, ta_App_To_Time datetime, ta_App_Description varchar(500), ta_App_Type char(1),
  ta_App_Status varchar(20));
CREATE TABLE tbl_Res_Emp_Blk (TREB_Rs_Emp_ID int, TREB_fromDate datetime, TREB_ToDate datetime, TREB_Type varchar(10),
  TREB_ReasonType char(1), TREB_Comment varchar(200), TREB_APP_ID int);
GO
-- Master rows: counter C1, Monday to Saturday 09:00-18:00, one category with three services and a package of two,
-- two employees, a room for the massage, and a member customer with a Gold package.
INSERT INTO med_local_system VALUES ('C1');
INSERT INTO MED_PRINT_PROFILES VALUES (7, 'SOT', 'C1');
INSERT INTO tblBIZworkingdays VALUES (0, '1900-01-01 09:00', '1900-01-01 18:00', 0);
INSERT INTO tblBIZworkingdays VALUES (1, '1900-01-01 09:00', '1900-01-01 18:00', 1);
INSERT INTO tblBIZworkingdays VALUES (2, '1900-01-01 09:00', '1900-01-01 18:00', 1);
INSERT INTO tblBIZworkingdays VALUES (3, '1900-01-01 09:00', '1900-01-01 18:00', 1);
INSERT INTO tblBIZworkingdays VALUES (4, '1900-01-01 09:00', '1900-01-01 18:00', 1);
INSERT INTO tblBIZworkingdays VALUES (5, '1900-01-01 09:00', '1900-01-01 18:00', 1);
INSERT INTO tblBIZworkingdays VALUES (6, '1900-01-01 09:00', '1900-01-01 18:00', 1);
INSERT INTO MED_CATEGORY_dtl VALUES (1, 'Salon', 'MIH_CATEGORY_1');
INSERT INTO MED_ITEM_HDR (MIH_ITEM_CODE, MIH_ITEM_NAME, MIH_MRP, MIH_SERVICE_DURATION, MIH_PRODTYPE, MIH_CATEGORY_1) VALUES (101, 'Haircut', 300, 30, 10, 1);
INSERT INTO MED_ITEM_HDR (MIH_ITEM_CODE, MIH_ITEM_NAME, MIH_MRP, MIH_SERVICE_DURATION, MIH_PRODTYPE, MIH_CATEGORY_1) VALUES (102, 'Hair colour', 900, 60, 10, 1);
INSERT INTO MED_ITEM_HDR (MIH_ITEM_CODE, MIH_ITEM_NAME, MIH_MRP, MIH_SERVICE_DURATION, MIH_PRODTYPE, MIH_CATEGORY_1) VALUES (103, 'Massage', 1200, 60, 10, 1);
INSERT INTO MED_ITEM_HDR (MIH_ITEM_CODE, MIH_ITEM_NAME, MIH_MRP, MIH_SERVICE_DURATION, MIH_PRODTYPE, MIH_CATEGORY_1) VALUES (201, 'Cut and colour', 1000, 0, 3, 1);
INSERT INTO MED_PRODSET_ITEM_MAST (MPIM_CODE, MPIM_ITEM_CODE) VALUES (201, 101);
INSERT INTO MED_PRODSET_ITEM_MAST (MPIM_CODE, MPIM_ITEM_CODE) VALUES (201, 102);
INSERT INTO Med_Sales_Man VALUES (1, 'Anna');
INSERT INTO Med_Sales_Man VALUES (2, 'Ben');
INSERT INTO MED_EMP_VS_SERVICE VALUES (1, 101), (1, 102), (1, 103), (2, 101), (2, 103);
INSERT INTO MED_RESOURCE_MASTER VALUES (1, 'Massage room');
INSERT INTO MED_RESOURCE_VS_SERVICE VALUES (103, 1);
INSERT INTO MED_CUSTOMER_MAST VALUES (1, 'Carla Diaz', '12', 'Park Street', 'Near the lake', 'Springfield', '5550101', '5550102', '', 1, 1);
INSERT INTO MED_CUSTOMER_VS_MEMBERS (MCVM_MEMBER_NAME, MCVM_CUST_CODE) VALUES ('Dan Diaz', 1);
INSERT INTO MED_PAKAGE_MASTER VALUES (1, 'Gold', 1);
INSERT INTO MED_MEMBERSHIP_CONFIG VALUES (1, 1, 5001);
INSERT INTO RPOS7TRACDB..accofflinevoucher VALUES (1, 1, 5001, 5000);
GO
