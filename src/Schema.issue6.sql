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
