-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');

-- Issue 6: account status change, instalment ledgers and DDC id change.
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('RD6', 'Recurring deposit');
-- 6001 open, 6002 closed, 6003 not authorised; 6201 at branch 002.
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, AcctStatus, AuthStatus) VALUES ('001', 'RD6', '6001', 'O', 'Y'),
    ('001', 'RD6', '6002', 'C', 'Y'), ('001', 'RD6', '6003', 'O', 'N'), ('002', 'RD6', '6201', 'O', 'Y');
INSERT INTO DEP_tInstLdgrHdr (BrID, PrdID, AcctID, InsGrpID, DDCID) VALUES ('001', 'RD6', '6001', '61', '6501'), ('002', 'RD6', '6201', '61', '6502');
