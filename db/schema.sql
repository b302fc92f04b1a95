-- The tables and columns the Journal Voucher screen reads and writes. Dates and times that the
-- code writes as text (cheqdate, cancdttm, entrdttm, updtdttm, adposting.postdate as yyyyMMdd)
-- are text columns. Running this file again drops and recreates every table.

DROP TABLE IF EXISTS adcompany, adbranches, aduserbrans, adusers, adyears, adposting, adsetup,
  glmast, gltran, glaccts, glprojects;

CREATE TABLE adcompany (
  compcode INT NOT NULL PRIMARY KEY,
  compid VARCHAR(20),
  compname VARCHAR(100)
);

CREATE TABLE adbranches (
  brancode INT NOT NULL PRIMARY KEY,
  brandesc VARCHAR(100),
  iscancel INT
);

CREATE TABLE adusers (
  userid VARCHAR(20) NOT NULL PRIMARY KEY,
  userpwd VARCHAR(50),
  username VARCHAR(100),
  usertype VARCHAR(1),
  DefaultModule VARCHAR(20),
  ReportDays INT,
  edtdatealow INT,
  reportLimitDays INT,
  dashboardalow INT,
  restrictedaccts INT
);

CREATE TABLE aduserbrans (
  userid VARCHAR(20) NOT NULL,
  brancode INT NOT NULL,
  PRIMARY KEY (userid, brancode)
);

CREATE TABLE adyears (
  yearid VARCHAR(10) NOT NULL PRIMARY KEY,
  yearfrom DATE,
  yearto DATE,
  yeartag VARCHAR(10)
);

CREATE TABLE adposting (
  brancode INT NOT NULL PRIMARY KEY,
  postdate VARCHAR(8)
);

CREATE TABLE adsetup (
  brancode INT NOT NULL PRIMARY KEY,
  cashcode VARCHAR(20),
  bankcode VARCHAR(20),
  CommCode VARCHAR(20),
  FTP_HostName_Docs VARCHAR(200),
  FTP_UserName_Docs VARCHAR(50),
  FTP_Password_Docs VARCHAR(50),
  Web_URL_Docs VARCHAR(200),
  FTP_HostName_items VARCHAR(200),
  FTP_UserName_items VARCHAR(50),
  FTP_Password_items VARCHAR(50),
  Web_URL_Items VARCHAR(200),
  docs_attachments INT,
  helpwindow_autorefr INT,
  componentpath VARCHAR(200)
);

CREATE TABLE glaccts (
  brancode INT NOT NULL,
  acctcode VARCHAR(20) NOT NULL,
  acctdesc VARCHAR(100),
  ctrldetl INT,
  accttype VARCHAR(30),
  iscancel INT,
  inactive INT,
  PRIMARY KEY (brancode, acctcode)
);

CREATE TABLE glprojects (
  brancode INT NOT NULL,
  projcode INT NOT NULL,
  projdesc VARCHAR(100),
  iscancel INT,
  PRIMARY KEY (brancode, projcode)
);

CREATE TABLE glmast (
  brancode INT NOT NULL,
  vochtype VARCHAR(10) NOT NULL,
  vochno VARCHAR(20) NOT NULL,
  vochdate DATE,
  corrcode VARCHAR(20),
  cheqno VARCHAR(30),
  cheqdate VARCHAR(20),
  cheqdrwn VARCHAR(100),
  docname VARCHAR(200),
  iscancel INT,
  islocked INT,
  entruser VARCHAR(20),
  entrdttm VARCHAR(20),
  updtuser VARCHAR(20),
  updtdttm VARCHAR(20),
  cancuser VARCHAR(20),
  cancdttm VARCHAR(20),
  PRIMARY KEY (brancode, vochtype, vochno)
);

-- A save flags a voucher's old lines before it writes the new ones with the same tranno, so
-- tranno is not unique here.
CREATE TABLE gltran (
  brancode INT NOT NULL,
  vochtype VARCHAR(10) NOT NULL,
  vochno VARCHAR(20) NOT NULL,
  tranno INT NOT NULL,
  vochdate DATE,
  acctcode VARCHAR(20),
  refno VARCHAR(50),
  refdate VARCHAR(8),
  remarks VARCHAR(200),
  acctcorr VARCHAR(20),
  projcode INT,
  projdesc VARCHAR(100),
  amount DECIMAL(18,2),
  drcrtype CHAR(1),
  drcrsign INT,
  dramount DECIMAL(18,2),
  cramount DECIMAL(18,2),
  iscancel INT,
  KEY (brancode, vochtype, vochno, tranno)
);
