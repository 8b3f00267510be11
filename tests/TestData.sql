-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');
