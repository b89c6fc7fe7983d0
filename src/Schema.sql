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
