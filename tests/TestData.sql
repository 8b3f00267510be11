-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');

-- Issue 3: certificates. Receipt forms 3101-3106 issued to branch 001 for FD3; 3001 has its original
-- (authorised) and a renewal receipt allotted, 3002's original is cancelled (awaiting authorisation),
-- 3003 has no certificate yet, 3004 is not authorised; form 3106 was cancelled. 3005 is at branch 003,
-- which branch 001 may not work on.
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD3', 'Fixed deposit with certificate');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, AuthStatus, DepEffDt, RenewReceiptNo) VALUES
    ('001', 'FD3', '3001', 'Y', '2026-01-10', '3103'), ('001', 'FD3', '3002', 'Y', '2026-01-10', NULL),
    ('001', 'FD3', '3003', 'Y', '2026-03-01', NULL), ('001', 'FD3', '3004', 'N', '2026-03-01', NULL),
    ('003', 'FD3', '3005', 'Y', '2026-01-10', NULL);
INSERT INTO DEP_tInstrIssDetl (BrID, InvType, ReceiptNo) VALUES
    ('001', 'FD3', '3101'), ('001', 'FD3', '3102'), ('001', 'FD3', '3103'), ('001', 'FD3', '3104'), ('001', 'FD3', '3105'), ('001', 'FD3', '3106');
INSERT INTO DEP_tDupCertDetl (BrID, PrdID, AcctID, ReceiptID, CertType, ReceiptNo, CertIssDt, AuthStatus) VALUES
    ('001', 'FD3', '3001', '301', 'origin', '3101', '2026-01-10', 'Y'),
    ('001', 'FD3', '3002', '302', 'origin', '3102', '2026-01-10', 'Y'), ('001', 'FD3', '3002', '302', 'Can', '3102', '2026-02-01', 'N'),
    ('003', 'FD3', '3005', '305', 'origin', '3301', '2026-01-10', 'Y');
INSERT INTO DEP_tInstrCancDetl (BrID, InvType, AcctId, ReceiptNo, ChqNo, CancDt) VALUES ('001', 'FD3', '3001', '3106', '3201', '2026-02-01');
