-- PostgreSQL schema of the tables the DAL reads (PostgreSQL stands in for SQL Server).
-- ApprvSts 'A' marks an approved record.

-- Common: branches, users, employees, menus, screens, roles, products, operations.
CREATE TABLE IF NOT EXISTS SAM_tBrMst (BrId varchar(20) PRIMARY KEY, BrName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tEmpMst (EmpId varchar(20) PRIMARY KEY, EmpName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tRoleMst (RoleId varchar(20) PRIMARY KEY, RoleName varchar(100), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tUsr_h (UsrId varchar(30) PRIMARY KEY, UsrName varchar(100), BrId varchar(20), EmpId varchar(20), DefRoleId varchar(20), Password varchar(200), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tMnuMst (MnuId varchar(30) PRIMARY KEY, MnuName varchar(100), ScrId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tScrMst (ScrId varchar(30) PRIMARY KEY, ScrName varchar(100), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tUsrBrMnu (UsrId varchar(30), BrId varchar(20), MnuId varchar(30), PRIMARY KEY (UsrId, BrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tBrMnuAcs (UsrBrId varchar(20), BrId varchar(20), MnuId varchar(30), PRIMARY KEY (UsrBrId, BrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tPrdMst (PrdId varchar(20) PRIMARY KEY, PrdName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tBOPrdMst (PrdId varchar(20) PRIMARY KEY, PrdName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tOprtnTypeMst (OprtnTypeId varchar(20) PRIMARY KEY, OprtnTypeName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tBusnsOprtnMst (OprtnId varchar(20) PRIMARY KEY, OprtnName varchar(100), OprtnTypeId varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tGLHeadMst (GLHeadId varchar(20) PRIMARY KEY, GLHeadName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tOptnTypeMst (OptnTypeId varchar(20) PRIMARY KEY, OptnTypeName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tOptnMst (OptnId varchar(20) PRIMARY KEY, OptnName varchar(100), OptnTypeId varchar(20));
CREATE TABLE IF NOT EXISTS SAM_tBusnsSetlmntOptns (SetlmntId varchar(20) PRIMARY KEY, SetlmntName varchar(100));

-- User, role, rights and menu administration: the users' roles and the menu rights of users
-- and roles, each with its approval state (ApprvSts 'A' = approved).
CREATE TABLE IF NOT EXISTS SAM_tUsrRole (UsrId varchar(30), RoleId varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (UsrId, RoleId));
CREATE TABLE IF NOT EXISTS SAM_tUsrPrvlg (UsrId varchar(30), MnuId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (UsrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tRolePrvlg (RoleId varchar(20), MnuId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (RoleId, MnuId));

-- Issue 4: user and screen time restrictions. Each row is one slot: a from/to time for each
-- weekday, Monday to Sunday. ApprvSts 'A' marks an approved row.

CREATE TABLE IF NOT EXISTS SAM_tUsrTimeRstrct_h (
  UsrId varchar(30) NOT NULL, SlNo int NOT NULL,
  MonFrmTm time NOT NULL, MonToTm time NOT NULL, TueFrmTm time NOT NULL, TueToTm time NOT NULL,
  WedFrmTm time NOT NULL, WedToTm time NOT NULL, ThuFrmTm time NOT NULL, ThuToTm time NOT NULL,
  FriFrmTm time NOT NULL, FriToTm time NOT NULL, SatFrmTm time NOT NULL, SatToTm time NOT NULL,
  SunFrmTm time NOT NULL, SunToTm time NOT NULL,
  ApprvSts char(1) NOT NULL DEFAULT 'P',
  PRIMARY KEY (UsrId, SlNo));

CREATE TABLE IF NOT EXISTS SAM_tScrTimeRstrct_h (
  Menu_Id varchar(30) NOT NULL, SlNo int NOT NULL,
  MonFrmTm time NOT NULL, MonToTm time NOT NULL, TueFrmTm time NOT NULL, TueToTm time NOT NULL,
  WedFrmTm time NOT NULL, WedToTm time NOT NULL, ThuFrmTm time NOT NULL, ThuToTm time NOT NULL,
  FriFrmTm time NOT NULL, FriToTm time NOT NULL, SatFrmTm time NOT NULL, SatToTm time NOT NULL,
  SunFrmTm time NOT NULL, SunToTm time NOT NULL,
  ApprvSts char(1) NOT NULL DEFAULT 'P',
  PRIMARY KEY (Menu_Id, SlNo));

-- Tables behind the branch, bank system init, general code and bill, target, auto-post and
-- account checks (PostgreSQL stands in for SQL Server). Branches are in SAM_tBrMst (Schema.sql).

CREATE TABLE IF NOT EXISTS SAM_tGeneral (Code varchar(20) PRIMARY KEY, Descr varchar(100));
CREATE TABLE IF NOT EXISTS INS_tTargetEnt (TargetID varchar(20) PRIMARY KEY, BrId varchar(20) NOT NULL, BusnsDt date NOT NULL, TargetAmt numeric(18,2));
CREATE TABLE IF NOT EXISTS SAM_tAcctPayOutTypeEnt (PayOutTypeID varchar(20) PRIMARY KEY);
ALTER TABLE SAM_tAcctPayOutTypeEnt ADD COLUMN IF NOT EXISTS Purpose varchar(20);
CREATE TABLE IF NOT EXISTS DEP_tAcctMst (BrID varchar(20), PrdID varchar(20), AcctID varchar(30), PRIMARY KEY (BrID, PrdID, AcctID));

-- Business checks on the rows of a bill's account grid (DataSet XML: BrID, PrdID, AcctID, AMT):
-- one row (ERRORNO, CTRL, VALUE) per failed check, B001 account not held at the branch under
-- the product, B002 amount not a number above zero.
CREATE OR REPLACE FUNCTION SAM_sBusnsValdn(p_GrdXml text)
RETURNS TABLE ("ERRORNO" varchar, "CTRL" varchar, "VALUE" varchar) LANGUAGE sql STABLE AS $$
  WITH r AS (
    SELECT t.n,
           (xpath('/*/BrID/text()', t.x))[1]::text AS BrID,
           (xpath('/*/PrdID/text()', t.x))[1]::text AS PrdID,
           (xpath('/*/AcctID/text()', t.x))[1]::text AS AcctID,
           btrim((xpath('/*/AMT/text()', t.x))[1]::text) AS Amt
    FROM unnest(xpath('/*/*', p_GrdXml::xml)) WITH ORDINALITY AS t(x, n))
  SELECT e.ErrNo, e.Ctrl, e.Val FROM (
    SELECT r.n, 1 AS k, 'B001'::varchar AS ErrNo, 'AcctID'::varchar AS Ctrl, coalesce(r.AcctID, '')::varchar AS Val FROM r
    WHERE NOT EXISTS (SELECT 1 FROM DEP_tAcctMst a WHERE a.BrID = r.BrID AND a.PrdID = r.PrdID AND a.AcctID = r.AcctID)
    UNION ALL
    SELECT r.n, 2, 'B002', 'AMT', coalesce(r.Amt, '') FROM r
    WHERE CASE WHEN r.Amt ~ '^-?[0-9]+(\.[0-9]+)?$' THEN r.Amt::numeric <= 0 ELSE true END) e
  ORDER BY e.n, e.k;
$$;
