-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');

-- Issue 4: account opening and renewal. FD4 needs a DDC number and allows a deviation of 1 down, 2 up.
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD4', 'Fixed deposit 4'), ('RD4', 'Recurring deposit 4');
INSERT INTO SAM_tPrdParams (PrdID, IsDDCReqd, IsODAllowed, IsIntDevAllowed, MinIntSpread, MaxIntSpread) VALUES ('FD4', 'Y', 'N', 'Y', 1, 2), ('RD4', 'N', 'Y', 'N', NULL, NULL);
INSERT INTO DEP_tScrGroup (ScrID, GroupID) VALUES ('S4FD', 'FD'), ('S4RD', 'RD'), ('S4SB', 'SB');
INSERT INTO SAM_tRelnMst (RelnID, RelnName) VALUES ('41', 'Father'), ('42', 'Spouse');
INSERT INTO CUS_tCusMst (CusID, BrID, CusName, DOB) VALUES ('C401', '001', 'Adult', '1980-05-01'), ('C402', '001', 'Minor', '2015-05-01'),
    ('C403', '001', 'FD holder', '1975-01-01'), ('C404', '002', 'Guardian', '1970-01-01');
INSERT INTO DEP_tDDCEntity (BrID, DDCNo, CusID, Status) VALUES ('001', 'D401', 'C401', 'L'), ('001', 'D402', 'C401', 'C');
-- 4001 matured, 4002 frozen, 4003 not matured, 4004 renewal authorised, 4005 renewal not yet authorised.
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, CusID, AcctStatus, MatDt) VALUES ('001', 'FD4', '4001', 'C403', 'O', '2026-12-01'),
    ('001', 'FD4', '4002', 'C403', 'F', '2026-12-01'), ('001', 'FD4', '4003', 'C403', 'O', '2027-06-01'),
    ('001', 'FD4', '4004', 'C403', 'O', '2026-11-01'), ('001', 'FD4', '4005', 'C403', 'O', '2026-11-01');
INSERT INTO DEP_tRenewalDetails (BrID, PrdID, OldAcctID, AuthStatus) VALUES ('001', 'FD4', '4004', 'Y'), ('001', 'FD4', '4005', 'N');
