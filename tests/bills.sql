-- The tests' bills, all of January 2001 and near it; loaded anew before the tests.
DELETE FROM bill WHERE sl_no BETWEEN 9001 AND 9005;
INSERT OR REPLACE INTO insurer VALUES ('I01', 'Star Health');
INSERT OR REPLACE INTO patient VALUES ('P000012', 'RAHUL KUMAR', '1', 'U1001'), ('P000013', 'ANITA MENON', '2', 'U1002');
INSERT INTO bill (sl_no, bill_no, bill_date, pt_no, ins_code, bill_type, bill_amount, req_status) VALUES
  (9001, '000007', '2001-01-01', 'P000012', 'I01', 'BIL', 1500, 'REQ'),
  (9002, '000008', '2001-01-15', 'P000013', 'I01', 'PBL', 250.5, 'REQ'),
  (9003, '000009', '2001-01-31', 'P000013', 'I01', 'OPC', 100, 'REQ'),
  (9004, '000010', '2001-01-20', 'P000012', 'I01', 'RPC', 80, 'APR'),
  (9005, '000011', '2001-02-01', 'P000012', 'I01', 'BIL', 90, 'REQ');
