-- The deposits database: only the tables and columns the DAL reads. Dates are ISO text (yyyy-MM-dd).

-- Branches, and the branches an operating branch may work on for a menu.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
CREATE TABLE SAM_tBrRights (OprBrID TEXT NOT NULL, BrID TEXT NOT NULL, MnuID TEXT NOT NULL, PRIMARY KEY (OprBrID, BrID, MnuID));

-- Customers.
CREATE TABLE CUS_tCusMst (CusID TEXT PRIMARY KEY, BrID TEXT NOT NULL, CusName TEXT NOT NULL, DOB TEXT);

-- Products and the accounts opened under them. AcctStatus: O open, F frozen, C closed.
-- AuthStatus: Y once the account is authorised.
CREATE TABLE SAM_tProductMst (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE DEP_tDepAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, CusID TEXT, AccType TEXT,
    AcctStatus TEXT NOT NULL DEFAULT 'O', AuthStatus TEXT NOT NULL DEFAULT 'Y', DepEffDt TEXT, MatDt TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID));

-- Slabs: a duration, amount or percentage range that rates and charges are set by.
CREATE TABLE SAM_tSlabInfo (SlabID TEXT PRIMARY KEY, SlabType TEXT NOT NULL,
    LowerLmtYrs INTEGER, LowerLmtMns INTEGER, LowerLmtDays INTEGER, UpperLmtYrs INTEGER, UpperLmtMns INTEGER, UpperLmtDays INTEGER,
    LowerLimitAmt REAL, UpperLimitAmt REAL, LowerLimitPerc REAL, UpperLimitPerc REAL);

-- Direct-debit cards (DDC) held by customers. Status: L live.
CREATE TABLE DEP_tDDCEntity (BrID TEXT NOT NULL, DDCNo TEXT PRIMARY KEY, CusID TEXT NOT NULL, DDCJoinDt TEXT, DDCLeftDt TEXT,
    Status TEXT NOT NULL DEFAULT 'L', VRDNo TEXT);

-- Account opening and renewal: a screen's product group (SB, NOSB, RD, FD), product parameters (Y/N), relations, renewals of old accounts.
CREATE TABLE DEP_tScrGroup (ScrID TEXT PRIMARY KEY, GroupID TEXT NOT NULL);
CREATE TABLE SAM_tPrdParams (PrdID TEXT PRIMARY KEY, IsDDCReqd TEXT NOT NULL DEFAULT 'N', IsODAllowed TEXT NOT NULL DEFAULT 'N',
    IsIntDevAllowed TEXT NOT NULL DEFAULT 'N', MinIntSpread NUMERIC, MaxIntSpread NUMERIC);
CREATE TABLE SAM_tRelnMst (RelnID TEXT PRIMARY KEY, RelnName TEXT NOT NULL);
CREATE TABLE DEP_tRenewalDetails (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, OldAcctID TEXT NOT NULL, AuthStatus TEXT NOT NULL DEFAULT 'N',
    PRIMARY KEY (BrID, PrdID, OldAcctID));
