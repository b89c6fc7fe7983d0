-- Business operations, charges, rules, products, reports, sequences, branch profiles and payout types.
-- ApprvSts 'A' marks an approved record.

-- Operations carry their product; products carry their category ('D' deposit, 'L' loan).
ALTER TABLE SAM_tBusnsOprtnMst ADD COLUMN IF NOT EXISTS PrdID varchar(20);
ALTER TABLE SAM_tPrdMst ADD COLUMN IF NOT EXISTS PrdCategory char(1);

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
CREATE TABLE IF NOT EXISTS SAM_tAcctPayOutTypeEnt (PayOutTypeID varchar(20) PRIMARY KEY);

CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkDrPrdID(p_PrdID text) RETURNS TABLE (PrdID varchar)
  LANGUAGE sql STABLE AS $$ SELECT p.PrdId FROM SAM_tPrdMst p WHERE p.PrdId = p_PrdID AND p.PrdCategory = 'D' $$;
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkDrBOID(p_PrdID text, p_OprtnId text) RETURNS TABLE (OprtnId varchar)
  LANGUAGE sql STABLE AS $$ SELECT o.OprtnId FROM SAM_tBusnsOprtnMst o WHERE o.OprtnId = p_OprtnId AND o.PrdID = p_PrdID $$;
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkCrPrdID(p_PrdID text) RETURNS TABLE (PrdID varchar)
  LANGUAGE sql STABLE AS $$ SELECT p.PrdId FROM SAM_tPrdMst p WHERE p.PrdId = p_PrdID $$;
CREATE OR REPLACE FUNCTION SAM_sSelPAYENT_ChkCrBOID(p_PrdID text, p_OprtnId text) RETURNS TABLE (OprtnId varchar)
  LANGUAGE sql STABLE AS $$ SELECT o.OprtnId FROM SAM_tBusnsOprtnMst o WHERE o.OprtnId = p_OprtnId AND o.PrdID = p_PrdID $$;
