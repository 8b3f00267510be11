-- The deposits database: only the tables and columns the DAL reads. Dates are ISO text (yyyy-MM-dd).

-- Branches, and the branches an operating branch may work on for a menu.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
CREATE TABLE SAM_tBrRights (OprBrID TEXT NOT NULL, BrID TEXT NOT NULL, MnuID TEXT NOT NULL, PRIMARY KEY (OprBrID, BrID, MnuID));

-- Customers.
CREATE TABLE CUS_tCusMst (CusID TEXT PRIMARY KEY, BrID TEXT NOT NULL, CusName TEXT NOT NULL, DOB TEXT);

-- Products and the accounts opened under them. AcctStatus: O open, F frozen, C closed.
-- AuthStatus: Y once the account is authorised.
CREATE TABLE SAM_tProductMst (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL, PrdShrtDesc TEXT, GroupID TEXT);
CREATE TABLE DEP_tDepAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, CusID TEXT, AccType TEXT,
    AcctStatus TEXT NOT NULL DEFAULT 'O', AuthStatus TEXT NOT NULL DEFAULT 'Y', DepEffDt TEXT, MatDt TEXT, RenewReceiptNo TEXT,
    NoofAllowpersn INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (BrID, PrdID, AcctID));

-- Slabs: a duration, amount or percentage range that rates and charges are set by.
CREATE TABLE SAM_tSlabInfo (SlabID TEXT PRIMARY KEY, SlabType TEXT NOT NULL,
    LowerLmtYrs INTEGER, LowerLmtMns INTEGER, LowerLmtDays INTEGER, UpperLmtYrs INTEGER, UpperLmtMns INTEGER, UpperLmtDays INTEGER,
    LowerLimitAmt REAL, UpperLimitAmt REAL, LowerLimitPerc REAL, UpperLimitPerc REAL);

-- Direct-debit cards (DDC) held by customers. Status: L or Live, live.
CREATE TABLE DEP_tDDCEntity (BrID TEXT NOT NULL, DDCNo TEXT PRIMARY KEY, CusID TEXT NOT NULL, Status TEXT NOT NULL DEFAULT 'L');

-- Rates and charges set per product (interest rates, refinance rates, special rates, charges), and post-dated cheques.
CREATE TABLE SAM_tPrdIRHdr (PrdID TEXT NOT NULL, CyID TEXT NOT NULL, IRType TEXT NOT NULL, EffDate TEXT NOT NULL, PRIMARY KEY (PrdID, CyID, IRType, EffDate));
CREATE TABLE Ref_tFRWPrdIRHdr (RefID TEXT NOT NULL, BorrwID TEXT NOT NULL, ClaimNo TEXT NOT NULL, CyID TEXT NOT NULL, IRType TEXT NOT NULL, EffDate TEXT NOT NULL,
    PRIMARY KEY (RefID, BorrwID, ClaimNo, CyID, IRType, EffDate));
CREATE TABLE SAM_tSplRateMst (SplRateID TEXT PRIMARY KEY);
CREATE TABLE SAM_tPrdSPLRates (PrdID TEXT NOT NULL, SplRateID TEXT NOT NULL, EffDate TEXT NOT NULL, PRIMARY KEY (PrdID, SplRateID, EffDate));
CREATE TABLE SAM_tChrgMst (ChrgID TEXT PRIMARY KEY);
CREATE TABLE SAM_tPrdChrgHdr (PrdID TEXT NOT NULL, CyID TEXT NOT NULL, ChrgID TEXT NOT NULL, PRIMARY KEY (PrdID, CyID, ChrgID));
CREATE TABLE SAM_tPDC (BrID TEXT NOT NULL, PrdId TEXT NOT NULL, AcctID TEXT NOT NULL, ChqNo TEXT NOT NULL, ChqDate TEXT, ChqAmt NUMERIC,
    PRIMARY KEY (BrID, PrdId, AcctID, ChqNo));

-- Direct-debit card uploads: a debit a card and serial number, the day it was uploaded and the day it was posted.
CREATE TABLE DEP_tDDCUpLoad (BrID TEXT NOT NULL, DDCID TEXT NOT NULL, SLNo TEXT NOT NULL, UpLoadDt TEXT NOT NULL, PostDt TEXT,
    PRIMARY KEY (BrID, DDCID, SLNo, UpLoadDt));

-- Instalment ledger headers: one a deposit account and instalment group, with the DDC id paying it.
CREATE TABLE DEP_tInstLdgrHdr (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, InsGrpID TEXT NOT NULL, DDCID TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID, InsGrpID));

-- Certificates: receipt forms issued to a branch by instrument type (for deposit receipts, the product),
-- the certificates printed on them (CertType origin, Dup, Renew, Can; AuthStatus Y once authorised),
-- and the instruments cancelled. DEP_tDepAcctMst.RenewReceiptNo: the receipt number a deposit's renewal was allotted.
CREATE TABLE DEP_tInstrIssDetl (BrID TEXT NOT NULL, InvType TEXT NOT NULL, ReceiptNo TEXT NOT NULL, PRIMARY KEY (BrID, InvType, ReceiptNo));
CREATE TABLE DEP_tDupCertDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, ReceiptID TEXT NOT NULL,
    CertType TEXT NOT NULL, ReceiptNo TEXT NOT NULL, CertIssDt TEXT, AuthStatus TEXT NOT NULL DEFAULT 'N');
CREATE TABLE DEP_tInstrCancDetl (BrID TEXT NOT NULL, InvType TEXT NOT NULL, AcctId TEXT NOT NULL, ReceiptNo TEXT NOT NULL,
    ChqNo TEXT NOT NULL, CancDt TEXT);

-- Account opening and renewal: a screen's product group (SB, NOSB, RD, FD), product parameters (Y/N), relations, renewals of old accounts.
CREATE TABLE DEP_tScrGroup (ScrID TEXT PRIMARY KEY, GroupID TEXT NOT NULL);
CREATE TABLE SAM_tPrdParams (PrdID TEXT PRIMARY KEY, IsDDCReqd TEXT NOT NULL DEFAULT 'N', IsODAllowed TEXT NOT NULL DEFAULT 'N',
    IsIntDevAllowed TEXT NOT NULL DEFAULT 'N', MinIntSpread NUMERIC, MaxIntSpread NUMERIC);
CREATE TABLE SAM_tRelnMst (RelnID TEXT PRIMARY KEY, RelnName TEXT NOT NULL);
CREATE TABLE DEP_tRenewalDetails (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, OldAcctID TEXT NOT NULL, AuthStatus TEXT NOT NULL DEFAULT 'N',
    PRIMARY KEY (BrID, PrdID, OldAcctID));

-- Signatories (DEP_tDepAcctMst.NoofAllowpersn: how many an account takes), joint holders (AccType SIN takes none,
-- EOS one), liens (on products of the group SAM_tProductMst.GroupID).
CREATE TABLE DEP_tAuthoriseDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, AuthID TEXT NOT NULL, AuthAddress TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID, AuthID));
CREATE TABLE DEP_tDepJointHldrDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, JntHldrID TEXT NOT NULL, JNADD TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID, JntHldrID));
CREATE TABLE SAM_tLienRefDet (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, LienRefNo TEXT NOT NULL, LienAmt NUMERIC NOT NULL,
    LienDt TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID, LienRefNo));
