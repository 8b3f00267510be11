-- The bank's rows the tests run against.
INSERT INTO SAM_tBrMst (BrID, BrName) VALUES ('001', 'Main branch'), ('002', 'North branch'), ('003', 'South branch');
-- Branch 001 may work on branch 002 for menu M01 only.
INSERT INTO SAM_tBrRights (OprBrID, BrID, MnuID) VALUES ('001', '002', 'M01');
INSERT INTO SAM_tProductMst (PrdID, PrdName) VALUES ('FD1', 'Fixed deposit');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID) VALUES ('001', 'FD1', '1001'), ('002', 'FD1', '2001');

-- Issue 8: a product with a short description, and one stored slab of each type (803 has no upper amount).
INSERT INTO SAM_tProductMst (PrdID, PrdName, PrdShrtDesc) VALUES ('FD8', 'Fixed deposit eight', 'FD EIGHT');
INSERT INTO SAM_tSlabInfo (SlabID, SlabType, LowerLmtYrs, LowerLmtMns, LowerLmtDays, UpperLmtYrs, UpperLmtMns, UpperLmtDays) VALUES ('801', 'Duration', 0, 0, 8, 1, 8, 28);
INSERT INTO SAM_tSlabInfo (SlabID, SlabType, LowerLimitAmt, UpperLimitAmt) VALUES ('802', 'Amount', 8800, 8899), ('803', 'Amount', 8800000, 0);
INSERT INTO SAM_tSlabInfo (SlabID, SlabType, LowerLimitPerc, UpperLimitPerc) VALUES ('804', 'Percentage', 8, 18);
