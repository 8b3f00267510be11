-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');

-- Slabs, rates and charges of product FD9, and post-dated cheques.
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD9', 'Fixed deposit nine');
INSERT INTO SAM_tSlabInfo (SlabID, SlabType) VALUES ('D91', 'Duration'), ('A91', 'Amount'), ('P91', 'Percentage');
INSERT INTO SAM_tPrdIRHdr (PrdID, CyID, IRType, EffDate) VALUES ('FD9', 'INR', 'F', '2027-01-20');
INSERT INTO Ref_tFRWPrdIRHdr (RefID, BorrwID, ClaimNo, CyID, IRType, EffDate) VALUES ('FD9', 'B91', 'CL91', 'INR', 'F', '2027-01-20');
INSERT INTO SAM_tSplRateMst (SplRateID) VALUES ('SR91'), ('SR92');
INSERT INTO SAM_tPrdSPLRates (PrdID, SplRateID, EffDate) VALUES ('FD9', 'SR91', '2027-01-20');
INSERT INTO SAM_tChrgMst (ChrgID) VALUES ('CH91'), ('CH92');
INSERT INTO SAM_tPrdChrgHdr (PrdID, CyID, ChrgID) VALUES ('FD9', 'INR', 'CH91');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD9', '9001'), ('001', 'FD9', '9002'), ('002', 'FD9', '9201'), ('003', 'FD9', '9301'), ('003', 'FD9', '9302');
INSERT INTO SAM_tPDC (BrID, PrdId, AcctID, ChqNo, ChqDate, ChqAmt) VALUES ('001', 'FD9', '9001', '900002', '2027-02-16', 5000), ('001', 'FD9', '9001', '900001', '2027-01-16', 5000),
    ('003', 'FD9', '9302', '930001', '2027-03-16', 5000);

-- Direct-debit cards (7001 live, 7002 left, 7003 stored as Live), the VRD account 7101, uploads and postings of card 7001.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('C701', '001', 'Card holder'), ('C702', '001', 'Former card holder'), ('C703', '001', 'No card'), ('C704', '001', 'Live card holder');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('RD7', 'Recurring deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, CusID) VALUES ('001', 'RD7', '7101', 'C701');
INSERT INTO DEP_tDDCEntity (BrID, DDCNo, CusID, Status) VALUES ('001', '7001', 'C701', 'L'), ('001', '7002', 'C702', 'C'), ('001', '7003', 'C704', 'Live');
INSERT INTO DEP_tDDCUpLoad (BrID, DDCID, SLNo, UpLoadDt, PostDt) VALUES
    ('001', '7001', '1', '2026-12-16', NULL), ('001', '7001', '2', '2026-12-16', '2026-12-16'), ('001', '7001', '3', '2026-12-15', '2026-12-15');

-- Account status change, instalment ledgers and DDC id change.
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('RD6', 'Recurring deposit');
-- 6001 open, 6002 closed, 6003 not authorised; 6201 at branch 002.
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, AcctStatus, AuthStatus) VALUES ('001', 'RD6', '6001', 'O', 'Y'),
    ('001', 'RD6', '6002', 'C', 'Y'), ('001', 'RD6', '6003', 'O', 'N'), ('002', 'RD6', '6201', 'O', 'Y');
INSERT INTO DEP_tInstLdgrHdr (BrID, PrdID, AcctID, InsGrpID, DDCID) VALUES ('001', 'RD6', '6001', '61', '6501'), ('002', 'RD6', '6201', '61', '6502');

-- A product with a short description, and one stored slab of each type (803 has no upper amount).
INSERT INTO SAM_tProductMst (PrdID, PrdName, PrdShrtDesc) VALUES ('FD8', 'Fixed deposit eight', 'FD EIGHT');
INSERT INTO SAM_tSlabInfo (SlabID, SlabType, LowerLmtYrs, LowerLmtMns, LowerLmtDays, UpperLmtYrs, UpperLmtMns, UpperLmtDays) VALUES ('801', 'Duration', 0, 0, 8, 1, 8, 28);
INSERT INTO SAM_tSlabInfo (SlabID, SlabType, LowerLimitAmt, UpperLimitAmt) VALUES ('802', 'Amount', 8800, 8899), ('803', 'Amount', 8800000, 0);
INSERT INTO SAM_tSlabInfo (SlabID, SlabType, LowerLimitPerc, UpperLimitPerc) VALUES ('804', 'Percentage', 8, 18);

-- Certificates. Receipt forms 3101-3106 issued to branch 001 for FD3; 3001 has its original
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

-- Account opening and renewal. FD4 needs a DDC number and allows a deviation of 1 down, 2 up.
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

-- Signatories, joint holders and liens. 5001 JNT, 2 signatories, holders and a lien stored;
-- 5002 EOS, 1 signatory allowed, nothing stored; 5003 single, no signatories allowed.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('C501', '001', 'Asha Rao'), ('C502', '001', 'Ravi Rao'), ('C503', '001', 'Uma Das');
INSERT INTO SAM_tProductMst (PrdID, PrdName, GroupID) VALUES ('FD5', 'Fixed deposit', 'DEP'), ('SB5', 'Savings', 'SB');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, CusID, AccType, NoofAllowpersn) VALUES ('001', 'FD5', '5001', 'C501', 'JNT', 2),
    ('001', 'FD5', '5002', 'C501', 'EOS', 1), ('001', 'FD5', '5003', 'C501', 'SIN', 0), ('001', 'SB5', '5004', 'C501', 'SIN', 0);
INSERT INTO DEP_tAuthoriseDetl (BrID, PrdID, AcctID, AuthID, AuthAddress) VALUES ('001', 'FD5', '5001', 'C502', 'Pune'), ('001', 'FD5', '5001', 'C503', 'Goa');
INSERT INTO DEP_tDepJointHldrDetl (BrID, PrdID, AcctID, JntHldrID, JNADD) VALUES ('001', 'FD5', '5001', 'C502', 'Pune');
INSERT INTO SAM_tLienRefDet (BrID, PrdID, AcctID, LienRefNo, LienAmt, LienDt) VALUES ('001', 'FD5', '5001', 'L501', 50000, '2026-11-02');
