-- A small data set to try the page on; the samples are dated today.
INSERT INTO hospital VALUES ('H01', 'City Hospital', 'Y', 'N');
INSERT INTO multihospital VALUES ('MH01', 'City Hospital Main', 'Y'), ('MH02', 'City Hospital Annex', 'Y');
INSERT INTO labparam VALUES ('H01', 'L01', 'Y', 'N', 'N', 'Y', 'Y', 'N');
INSERT INTO users VALUES ('U01', 'ADMIN'), ('U02', 'CLERK');
INSERT INTO userrights VALUES ('H01', 'U01', 'LR', 'ALLOW_SAMP_ACCEPT_SAMRECR'), ('H01', 'U01', 'LR', 'ALLOW_SAMP_REJECT_SAMRECR'),
  ('H01', 'U01', 'LR', 'SAMPLEACCEPTFROM_SAMPCOLL'), ('H01', 'U02', 'LR', 'VIEW_RESULTS');
INSERT INTO cancelreason VALUES ('R1', 'Haemolysed sample'), ('R2', 'Insufficient quantity');
INSERT INTO patient VALUES ('PT000001', 'Mr', 'John Mathew', 'M', 45, 0, 0, 'SV1001'),
  ('PT000002', 'Mrs', 'Mary Thomas', 'F', 38, 0, 0, 'SV2002'), ('PT000003', 'Baby', 'Anu Joseph', 'F', 0, 3, 12, NULL);
INSERT INTO billmast VALUES ('B0001', '000101', 'PT000001', now(), 'C', 'O', 'Dr. Ravi Kumar'),
  ('B0002', '000102', 'PT000002', now(), 'I', 'I', 'Dr. Sara Paul'), ('B0003', '000103', 'PT000003', now(), 'R', 'O', 'Dr. Ravi Kumar');
INSERT INTO procgroup VALUES ('BIO', 'BIOCHEMISTRY', 'BIO', 2, 'LR'), ('HEM', 'HAEMATOLOGY', 'HEM', 1, 'LR');
INSERT INTO sampletype VALUES ('BLD', 'Blood'), ('SER', 'Serum');
INSERT INTO procedures VALUES ('LFT', 'LIVER FUNCTION TEST', 'LFT', 'BIO', 'SER', 'S'), ('SGOT', 'SGOT', 'SGOT', 'BIO', 'SER', NULL),
  ('SGPT', 'SGPT', 'SGPT', 'BIO', 'SER', NULL), ('GLU', 'GLUCOSE FASTING', 'FBS', 'BIO', 'SER', 'F'), ('CBC', 'COMPLETE BLOOD COUNT', 'CBC', 'HEM', 'BLD', 'E');
INSERT INTO samplecoll (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, pg_code, smc_slno, smc_date, pt_no, tsc_frmhcode, lb_code) VALUES
  ('B0001', 1, 'LFT', 'SGOT', 'BIO', 'S1001', now(), 'PT000001', 'MH01', 'L01'),
  ('B0001', 1, 'LFT', 'SGPT', 'BIO', 'S1001', now(), 'PT000001', 'MH01', 'L01'),
  ('B0001', 2, 'CBC', 'CBC', 'HEM', 'S1002', now(), 'PT000001', 'MH01', 'L01'),
  ('B0002', 1, 'GLU', 'GLU', 'BIO', 'S1003', now(), 'PT000002', 'MH01', 'L01'),
  ('B0003', 1, 'CBC', 'CBC', 'HEM', 'S1004', now(), 'PT000003', 'MH02', 'L01');
