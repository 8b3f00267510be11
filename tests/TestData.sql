-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');

-- Issue 5: signatories, joint holders and liens. 5001 JNT, 2 signatories, holders and a lien stored;
-- 5002 EOS, 1 signatory allowed, nothing stored; 5003 single, no signatories allowed.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('C501', '001', 'Asha Rao'), ('C502', '001', 'Ravi Rao'), ('C503', '001', 'Uma Das');
INSERT INTO SAM_tProductMst (PrdID, PrdName, GroupID) VALUES ('FD5', 'Fixed deposit', 'DEP'), ('SB5', 'Savings', 'SB');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, CusID, AccType, NoofAllowpersn) VALUES ('001', 'FD5', '5001', 'C501', 'JNT', 2),
    ('001', 'FD5', '5002', 'C501', 'EOS', 1), ('001', 'FD5', '5003', 'C501', 'SIN', 0), ('001', 'SB5', '5004', 'C501', 'SIN', 0);
INSERT INTO DEP_tAuthoriseDetl (BrID, PrdID, AcctID, AuthID, AuthAddress) VALUES ('001', 'FD5', '5001', 'C502', 'Pune'), ('001', 'FD5', '5001', 'C503', 'Goa');
INSERT INTO DEP_tDepJointHldrDetl (BrID, PrdID, AcctID, JntHldrID, JNADD) VALUES ('001', 'FD5', '5001', 'C502', 'Pune');
INSERT INTO SAM_tLienRefDet (BrID, PrdID, AcctID, LienRefNo, LienAmt, LienDt) VALUES ('001', 'FD5', '5001', 'L501', 50000, '2026-11-02');
