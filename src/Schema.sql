-- PostgreSQL schema of the tables the DAL reads (PostgreSQL stands in for SQL Server).
-- ApprvSts 'A' marks an approved record.

-- Common: branches, users, employees, menus, screens, roles, products, operations.
-- Operations carry their product; products carry their category ('D' deposit, 'L' loan).
CREATE TABLE IF NOT EXISTS SAM_tBrMst (BrId varchar(20) PRIMARY KEY, BrName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tEmpMst (EmpId varchar(20) PRIMARY KEY, EmpName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tRoleMst (RoleId varchar(20) PRIMARY KEY, RoleName varchar(100), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tUsr_h (UsrId varchar(30) PRIMARY KEY, UsrName varchar(100), BrId varchar(20), EmpId varchar(20), DefRoleId varchar(20), Password varchar(200), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tMnuMst (MnuId varchar(30) PRIMARY KEY, MnuName varchar(100), ScrId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tScrMst (ScrId varchar(30) PRIMARY KEY, ScrName varchar(100), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS SAM_tUsrBrMnu (UsrId varchar(30), BrId varchar(20), MnuId varchar(30), PRIMARY KEY (UsrId, BrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tBrMnuAcs (UsrBrId varchar(20), BrId varchar(20), MnuId varchar(30), PRIMARY KEY (UsrBrId, BrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tPrdMst (PrdId varchar(20) PRIMARY KEY, PrdName varchar(100), PrdCategory char(1));
CREATE TABLE IF NOT EXISTS SAM_tBOPrdMst (PrdId varchar(20) PRIMARY KEY, PrdName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tOprtnTypeMst (OprtnTypeId varchar(20) PRIMARY KEY, OprtnTypeName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tBusnsOprtnMst (OprtnId varchar(20) PRIMARY KEY, OprtnName varchar(100), OprtnTypeId varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P', PrdID varchar(20));
CREATE TABLE IF NOT EXISTS SAM_tGLHeadMst (GLHeadId varchar(20) PRIMARY KEY, GLHeadName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tOptnTypeMst (OptnTypeId varchar(20) PRIMARY KEY, OptnTypeName varchar(100));
CREATE TABLE IF NOT EXISTS SAM_tOptnMst (OptnId varchar(20) PRIMARY KEY, OptnName varchar(100), OptnTypeId varchar(20));
CREATE TABLE IF NOT EXISTS SAM_tBusnsSetlmntOptns (SetlmntId varchar(20) PRIMARY KEY, SetlmntName varchar(100));

-- User, role, rights and menu administration: the users' roles and the menu rights of users
-- and roles, each with its approval state (ApprvSts 'A' = approved).
CREATE TABLE IF NOT EXISTS SAM_tUsrRole (UsrId varchar(30), RoleId varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (UsrId, RoleId));
CREATE TABLE IF NOT EXISTS SAM_tUsrPrvlg (UsrId varchar(30), MnuId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (UsrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tRolePrvlg (RoleId varchar(20), MnuId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (RoleId, MnuId));

-- User and screen time restrictions. Each row is one slot: a from/to time for each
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
-- account checks. Branches are in SAM_tBrMst.

CREATE TABLE IF NOT EXISTS SAM_tGeneral (Code varchar(20) PRIMARY KEY, Descr varchar(100));
CREATE TABLE IF NOT EXISTS INS_tTargetEnt (TargetID varchar(20) PRIMARY KEY, BrId varchar(20) NOT NULL, BusnsDt date NOT NULL, TargetAmt numeric(18,2));
CREATE TABLE IF NOT EXISTS SAM_tAcctPayOutTypeEnt (PayOutTypeID varchar(20) PRIMARY KEY, Purpose varchar(20));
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

-- Business operations, charges, rules, products, reports, sequences, branch profiles and payout types.

-- Product charges and the charges linked to business operations.
CREATE TABLE IF NOT EXISTS SAM_tPrdChrgHdr (PrdChrgID varchar(20) PRIMARY KEY, PrdID varchar(20) NOT NULL);
CREATE TABLE IF NOT EXISTS SAM_tChargeEntity (ChargeId varchar(20) PRIMARY KEY);
CREATE TABLE IF NOT EXISTS SAM_tChrgBOLnk (PrdID varchar(20), PrdChrgID varchar(20), ChargeId varchar(20), ChrgBOID varchar(20), PRIMARY KEY (PrdChrgID, ChargeId, ChrgBOID));

-- Operation levels per branch and screen; customers' accounts and the defaulters list.
CREATE TABLE IF NOT EXISTS SAM_tBusnsOprtnLvls (BrID varchar(20), ScrId varchar(30), OprtnId varchar(20), PRIMARY KEY (BrID, ScrId, OprtnId));
CREATE TABLE IF NOT EXISTS LON_tCusAcct (AcctID varchar(30) PRIMARY KEY, CusID varchar(30) NOT NULL);
CREATE TABLE IF NOT EXISTS LON_tDefaultersList (CusID varchar(30), AcctID varchar(30), PRIMARY KEY (CusID, AcctID));

-- Account transfer mapping: the operations allowed after an operation.
CREATE TABLE IF NOT EXISTS SAM_tBusnsAcctTrfMapng (OprtnID varchar(20), AllowedOprtnID varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (OprtnID, AllowedOprtnID));

-- Business rules and their links to callers (CallerType 'PRD' product, 'OPR' operation, 'CHG' product charge).
CREATE TABLE IF NOT EXISTS FRW_tBusnsRulesEnt (BRuleId varchar(20) PRIMARY KEY, OptnType varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P');
CREATE TABLE IF NOT EXISTS FRW_tBRuleLnk (CallerType varchar(10), CallerTypeId varchar(20), BruleId varchar(20), PRIMARY KEY (CallerType, CallerTypeId, BruleId));

-- Product to ledger head links.
CREATE TABLE IF NOT EXISTS SAM_tPrdGlLnk (PrdId varchar(20), GLHeadId varchar(20), OptnType varchar(20), PRIMARY KEY (PrdId, GLHeadId));

-- Reports and their schedules.
CREATE TABLE IF NOT EXISTS FRW_tReportMain (ReportCode varchar(20) PRIMARY KEY);
CREATE TABLE IF NOT EXISTS FRW_tSchldRpts (RoutineRptCode varchar(20), RptCode varchar(20), PRIMARY KEY (RoutineRptCode, RptCode));

-- Sequences per purpose and location (branch).
CREATE TABLE IF NOT EXISTS SAM_tSeqInitial (Purpose varchar(30), Location varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (Purpose, Location));

-- Operation profiles per branch.
CREATE TABLE IF NOT EXISTS Sam_tBusnsOprtnBrchProfile (OprtngBrid varchar(20), OprtnId varchar(20), PRIMARY KEY (OprtngBrid, OprtnId));

-- Payout types.
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkDrPrdID(p_PrdID text) RETURNS TABLE (PrdID varchar)
  LANGUAGE sql STABLE AS $$ SELECT p.PrdId FROM SAM_tPrdMst p WHERE p.PrdId = p_PrdID AND p.PrdCategory = 'D' $$;
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkDrBOID(p_PrdID text, p_OprtnId text) RETURNS TABLE (OprtnId varchar)
  LANGUAGE sql STABLE AS $$ SELECT o.OprtnId FROM SAM_tBusnsOprtnMst o WHERE o.OprtnId = p_OprtnId AND o.PrdID = p_PrdID $$;
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkCrPrdID(p_PrdID text) RETURNS TABLE (PrdID varchar)
  LANGUAGE sql STABLE AS $$ SELECT p.PrdId FROM SAM_tPrdMst p WHERE p.PrdId = p_PrdID $$;
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkCrBOID(p_PrdID text, p_OprtnId text) RETURNS TABLE (OprtnId varchar)
  LANGUAGE sql STABLE AS $$ SELECT o.OprtnId FROM SAM_tBusnsOprtnMst o WHERE o.OprtnId = p_OprtnId AND o.PrdID = p_PrdID $$;
