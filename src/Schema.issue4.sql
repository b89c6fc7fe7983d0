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
