-- The setup rows the screen needs to start: one company, two branches, user ADMIN (type A,
-- allowed on branch 1), the current year, a setup row per branch, a few accounts and a project.

INSERT INTO adcompany (compcode, compid, compname) VALUES (1, 'NRN', 'Norrino Trading');

INSERT INTO adbranches (brancode, brandesc, iscancel) VALUES (1, 'Head Office', 0), (2, 'City Branch', 0);

INSERT INTO adusers (userid, userpwd, username, usertype, DefaultModule, ReportDays, edtdatealow, reportLimitDays, dashboardalow, restrictedaccts)
VALUES ('ADMIN', '', 'Administrator', 'A', 'GL', 0, 1, 0, 0, 0);

INSERT INTO aduserbrans (userid, brancode) VALUES ('ADMIN', 1);

-- The year runs from 1 January to 31 December.
INSERT INTO adyears (yearid, yearfrom, yearto, yeartag)
VALUES (YEAR(CURDATE()), MAKEDATE(YEAR(CURDATE()), 1), MAKEDATE(YEAR(CURDATE()) + 1, 1) - INTERVAL 1 DAY, '');

INSERT INTO adsetup (brancode, cashcode, bankcode, CommCode, docs_attachments, helpwindow_autorefr)
VALUES (1, '1001', '1002', '', 0, 1), (2, '', '', '', 0, 1);

INSERT INTO glaccts (brancode, acctcode, acctdesc, ctrldetl, accttype, iscancel, inactive) VALUES
  (1, '1000', 'Current Assets', 1, 'ASSETS', 0, 0),
  (1, '1001', 'Cash in Hand', 2, 'CASH', 0, 0),
  (1, '1002', 'Bank Account', 2, 'BANK', 0, 0),
  (1, '4001', 'Sales', 2, 'INCOME', 0, 0),
  (1, '5001', 'Office Expenses', 2, 'EXPENSES', 0, 0);

INSERT INTO glprojects (brancode, projcode, projdesc, iscancel) VALUES (1, 1, 'General Project', 0);
