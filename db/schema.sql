-- The lab database that the page's data classes (src/Core) read and write.
CREATE TABLE hospital (ho_code varchar(10) PRIMARY KEY, hsc_name varchar(100), hsc_central char(1), hsc_sampacceptauth char(1));
CREATE TABLE multihospital (mh_code varchar(10) PRIMARY KEY, multihospitalname varchar(100), active char(1));
CREATE TABLE labparam (ho_code varchar(10), lb_code varchar(10), screquired char(1), worklistrequired char(1),
  bacodeqtyfromprogroup char(1), showcancelreason char(1), enablesrvcenosearch char(1), groupwiseview char(1),
  PRIMARY KEY (ho_code, lb_code));
CREATE TABLE users (user_code varchar(10) PRIMARY KEY, user_name varchar(50) UNIQUE);
CREATE TABLE userrights (ho_code varchar(10), user_code varchar(10), module varchar(10), cmenu_uniqueid varchar(50));
CREATE TABLE cancelreason (rs_code varchar(10) PRIMARY KEY, rsc_desc varchar(100));
CREATE TABLE patient (pt_no varchar(20) PRIMARY KEY, ptc_prefix varchar(10), ptc_name varchar(100), ptc_sex char(1),
  ptn_yearage int, ptn_monthage int, ptn_dayage int, ptc_servno varchar(20));
CREATE TABLE billmast (bmc_slno varchar(20) PRIMARY KEY, bm_no varchar(20), pt_no varchar(20) REFERENCES patient, bmd_date timestamp,
  bmc_cacr char(1), bmc_ipop char(1), bmc_docname varchar(100));
CREATE TABLE procgroup (pg_code varchar(10) PRIMARY KEY, pgc_desc varchar(100), pgc_alias varchar(20), pgn_defabarcodeqty int, pgc_module varchar(10));
CREATE TABLE sampletype (sm_code varchar(10) PRIMARY KEY, smc_desc varchar(100));
-- Main procedures and their sub-procedures (tests); a procedure without sub-procedures is its own sub-procedure.
CREATE TABLE procedures (pd_code varchar(10) PRIMARY KEY, pdc_desc varchar(100), pdc_alias varchar(20), pg_code varchar(10),
  sm_code varchar(10), pdc_barcodechar varchar(5));
-- Sample rows: one for each bill line, main procedure and sub-procedure; status P pending, A received, R rejected.
CREATE TABLE samplecoll (bmc_slno varchar(20) REFERENCES billmast, bmc_cnt int, pd_code varchar(10), tsc_pdcodesub varchar(10),
  pg_code varchar(10), smc_slno varchar(20), smc_date timestamp, pt_no varchar(20), tsc_frmhcode varchar(10), lb_code varchar(10),
  smc_status char(1) DEFAULT 'P', smc_recuser varchar(10), smc_recdate timestamp, smc_rejreason varchar(200),
  smc_informedto varchar(100), smc_actionreq varchar(200));
CREATE TABLE sampledellog (bmc_slno varchar(20), bmc_cnt int, pd_code varchar(10), tsc_pdcodesub varchar(10), smc_slno varchar(20),
  smc_date timestamp, sample_name varchar(100), pt_no varchar(20), ptc_name varchar(100), user_code varchar(10), ho_code varchar(10),
  user_name varchar(50), os_domain varchar(50), machine varchar(50), remarks varchar(200), app_name varchar(100), deleted_on timestamp);
-- The label print queue that the label printer reads.
CREATE TABLE barcodeprint (pt_no varchar(20), ptc_name varchar(100), age varchar(20), gender varchar(10), bill_type varchar(20),
  ptype varchar(2), smc_slno varchar(20), bm_no varchar(20), sample_char varchar(100), smc_date timestamp, doc_name varchar(100),
  servno varchar(20), nocopy int, user_code varchar(10), queued_on timestamp);
