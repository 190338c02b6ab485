CREATE TABLE hospital_settings (pt_prefix TEXT NOT NULL, pt_length INTEGER NOT NULL);
CREATE TABLE auth_right (opc_newregtype TEXT);
CREATE TABLE salutation (sal_code TEXT PRIMARY KEY, sal_name TEXT NOT NULL);
CREATE TABLE patient (pt_no TEXT PRIMARY KEY, pt_name TEXT NOT NULL, sal_code TEXT REFERENCES salutation, uhid TEXT);
CREATE TABLE insurer (ins_code TEXT PRIMARY KEY, ins_name TEXT NOT NULL);
CREATE TABLE bill (
  sl_no INTEGER PRIMARY KEY, bill_no TEXT NOT NULL, bill_date TEXT NOT NULL, -- yyyy-MM-dd
  pt_no TEXT NOT NULL REFERENCES patient, ins_code TEXT REFERENCES insurer, bill_type TEXT NOT NULL,
  bill_amount REAL NOT NULL, claim_amount REAL, approved_amount REAL, policy_no TEXT,
  req_status TEXT NOT NULL DEFAULT 'REQ', req_date TEXT, ho_code TEXT, acnt_code TEXT, visit_no TEXT,
  dis_mode TEXT, dis_hosp TEXT NOT NULL DEFAULT 'N', claim_no TEXT);
INSERT INTO hospital_settings VALUES ('P', 6);
INSERT INTO auth_right VALUES ('U');
INSERT INTO salutation VALUES ('1', 'Mr.'), ('2', 'Mrs.'), ('3', 'Ms.'), ('4', 'Master'), ('5', 'Baby'), ('6', 'Dr.');
