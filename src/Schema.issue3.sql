-- User, role, rights and menu administration: the users' roles and the menu rights of users
-- and roles, each with its approval state (ApprvSts 'A' = approved).
CREATE TABLE IF NOT EXISTS SAM_tUsrRole (UsrId varchar(30), RoleId varchar(20), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (UsrId, RoleId));
CREATE TABLE IF NOT EXISTS SAM_tUsrPrvlg (UsrId varchar(30), MnuId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (UsrId, MnuId));
CREATE TABLE IF NOT EXISTS SAM_tRolePrvlg (RoleId varchar(20), MnuId varchar(30), ApprvSts char(1) NOT NULL DEFAULT 'P', PRIMARY KEY (RoleId, MnuId));
