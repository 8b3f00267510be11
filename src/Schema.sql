-- The deposits database: only the tables and columns the DAL reads. Dates are ISO text (yyyy-MM-dd).

-- Branches, and the branches an operating branch may work on for a menu.
CREATE TABLE SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
CREATE TABLE SAM_tBrRights (OprBrID TEXT NOT NULL, BrID TEXT NOT NULL, MnuID TEXT NOT NULL, PRIMARY KEY (OprBrID, BrID, MnuID));

-- Products and the accounts opened under them.
CREATE TABLE SAM_tProductMst (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE DEP_tDepAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
