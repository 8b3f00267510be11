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

-- Signatories (how many an account takes), joint holders (AccType SIN takes none, EOS one), product groups, liens.
ALTER TABLE DEP_tDepAcctMst ADD COLUMN NoofAllowpersn INTEGER NOT NULL DEFAULT 0;
ALTER TABLE SAM_tProductMst ADD COLUMN GroupID TEXT;
CREATE TABLE DEP_tAuthoriseDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, AuthID TEXT NOT NULL, AuthAddress TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID, AuthID));
CREATE TABLE DEP_tDepJointHldrDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, JntHldrID TEXT NOT NULL, JNADD TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID, JntHldrID));
CREATE TABLE SAM_tLienRefDet (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, LienRefNo TEXT NOT NULL, LienAmt REAL NOT NULL,
    LienDt TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID, LienRefNo));
