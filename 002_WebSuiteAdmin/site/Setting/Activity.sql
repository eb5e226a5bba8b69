-- The administration site's master data file Setting\Activity.cdb (SQLite), made from this file by
-- the build. frmNewdatabase copies its tables into a new company database: the four general
-- activities it names (Sick, Vacation, Holiday, Compensatory) and the lists below, here empty.
CREATE TABLE ActivityBank (
  Code TEXT,
  Sub TEXT,
  ActivityDescription TEXT,
  Billable BOOLEAN DEFAULT 0,
  PRIMARY KEY (Code, Sub)
);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'SICK', 'Sick', 0);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'VAC', 'Vacation', 0);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'HOL', 'Holiday', 0);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'COMP', 'Compensatory', 0);
CREATE TABLE CurrencyBank (
  CurrencyID TEXT PRIMARY KEY,
  Country TEXT,
  CurrentMultiplier REAL,
  CurrencySymbol TEXT,
  DecimalChar TEXT,
  SeparatorChar TEXT,
  CountryCode TEXT
);
CREATE TABLE ChartOfAccounts (
  AccountTypeID TEXT PRIMARY KEY,
  AccountTypeName TEXT,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0,
  DisplayOrder INTEGER
);
CREATE TABLE AccountList (
  AccountID TEXT PRIMARY KEY,
  AccountTypeID INTEGER,
  AccountName TEXT,
  ParentAccountID TEXT,
  AccountDesc TEXT,
  isSystemType BOOLEAN DEFAULT 0,
  AccountLevel INTEGER,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0,
  DisplayOrder INTEGER
);
CREATE TABLE AccountMapping (
  MapTypeID TEXT,
  AccountID TEXT,
  AccountName TEXT,
  SplitAccount INTEGER
);
CREATE TABLE TransactionTypeList (
  TransactionType INTEGER PRIMARY KEY,
  TransactionTypeName TEXT,
  LastUpdated DATETIME
);
CREATE TABLE EmpSecurityTemplate (
  ModuleID INTEGER,
  SettingName TEXT,
  Settings TEXT,
  PRIMARY KEY (SettingName, ModuleID)
);
CREATE TABLE ReportList (
  ReportID TEXT PRIMARY KEY,
  ReportName TEXT,
  ReportFileName TEXT,
  isSystemReport BOOLEAN DEFAULT 0,
  ReportGroup TEXT,
  Industry TEXT,
  Description TEXT
);
