-- The administration site's master data file Setting\Activity.cdb (SQLite), made from this file by
-- the build. frmNewdatabase copies its tables into a new company database: the four general
-- activities it names (Sick, Vacation, Holiday, Compensatory), the Report Center's system reports
-- (ReportList: one for each .rpt layout under WebSuite's Reports/, its folder as the group; ./start.sh
-- gives its company file the same rows) and the other lists below, here empty.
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
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0001-4000-8000-000000000001}', 'Chart of Accounts', 'Chart of Accounts.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0002-4000-8000-000000000002}', 'General Ledger - Summarized', 'General Ledger - Summarized.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0003-4000-8000-000000000003}', 'Journal - Summarized', 'Journal - Summarized.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0004-4000-8000-000000000004}', 'Purchase Order List', 'Purchase Order List.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0005-4000-8000-000000000005}', 'Purchase Order Time and Expense Details', 'Purchase Order Time and Expense Details.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0006-4000-8000-000000000006}', 'Purchase Orders History', 'Purchase Orders History.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0007-4000-8000-000000000007}', 'Purchase Orders Received Details', 'Purchase Orders Received Details.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0008-4000-8000-000000000008}', 'VendorBills', 'VendorBills.rpt', -1, 'Accounting');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0009-4000-8000-000000000009}', 'Activity Code Groups', 'Activity Code Groups.rpt', -1, 'Activity');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0010-4000-8000-000000000010}', 'Activity Codes Master File', 'Activity Codes Master File.rpt', -1, 'Activity');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0011-4000-8000-000000000011}', 'Account Transaction', 'Account Transaction.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0012-4000-8000-000000000012}', 'Aged WIP+AR by Master Project (Summary)', 'Aged WIP+AR by Master Project (Summary).rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0013-4000-8000-000000000013}', 'AR Reconciliation Summary (by Project)', 'AR Reconciliation Summary (by Project).rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0014-4000-8000-000000000014}', 'Bill By Activity', 'Bill By Activity.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0015-4000-8000-000000000015}', 'Bill Review Details with Memos', 'Bill Review Details with Memos.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0016-4000-8000-000000000016}', 'Billing Schedule', 'Billing Schedule.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0017-4000-8000-000000000017}', 'Billing Statement by Project Group', 'Billing Statement by Project Group.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0018-4000-8000-000000000018}', 'Expense Fee Schedule List', 'Expense Fee Schedule List.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0019-4000-8000-000000000019}', 'Fee Schedule List', 'Fee Schedule List.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0020-4000-8000-000000000020}', 'Graph Billed Vs UnBilled Amounts', 'Graph Billed Vs UnBilled Amounts.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0021-4000-8000-000000000021}', 'Graph Services By Client', 'Graph Services By Client.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0022-4000-8000-000000000022}', 'Invoice Register by Client-Master Project', 'Invoice Register by Client-Master Project.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0023-4000-8000-000000000023}', 'Statement(by client) Complete', 'Statement(by client) Complete.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0024-4000-8000-000000000024}', 'Statement(by client)', 'Statement(by client).rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0025-4000-8000-000000000025}', 'Statement(by project) Complete', 'Statement(by project) Complete.rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0026-4000-8000-000000000026}', 'Statement(by project)', 'Statement(by project).rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0027-4000-8000-000000000027}', 'Statement(detail)', 'Statement(detail).rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0028-4000-8000-000000000028}', 'Work In Hand By Client(dd)', 'Work In Hand By Client(dd).rpt', -1, 'Billing');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0029-4000-8000-000000000029}', 'Budget Details', 'Budget Details.rpt', -1, 'Budget');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0030-4000-8000-000000000030}', 'Budget_Comparison', 'Budget_Comparison.rpt', -1, 'Budget');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0031-4000-8000-000000000031}', 'Contract Comparison Report', 'Contract Comparison Report.rpt', -1, 'Budget');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0032-4000-8000-000000000032}', 'Estimate Details', 'Estimate Details.rpt', -1, 'Budget');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0033-4000-8000-000000000033}', 'Client Account Tab', 'Client Account Tab.rpt', -1, 'Client');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0034-4000-8000-000000000034}', 'Client Groups', 'Client Groups.rpt', -1, 'Client');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0035-4000-8000-000000000035}', 'Client List(detail)', 'Client List(detail).rpt', -1, 'Client');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0036-4000-8000-000000000036}', 'Client List', 'Client List.rpt', -1, 'Client');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0037-4000-8000-000000000037}', 'Client Retainer Summary', 'Client Retainer Summary.rpt', -1, 'Client');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0038-4000-8000-000000000038}', 'Client Transaction Details', 'Client Transaction Details.rpt', -1, 'Client');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0039-4000-8000-000000000039}', 'Currency', 'Currency.rpt', -1, 'Company');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0040-4000-8000-000000000040}', 'Custom Labels', 'Custom Labels.rpt', -1, 'Company');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0041-4000-8000-000000000041}', 'Terms', 'Terms.rpt', -1, 'Company');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0042-4000-8000-000000000042}', 'Work Flow detail with memo', 'Work Flow detail with memo.rpt', -1, 'Company');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0043-4000-8000-000000000043}', 'Work Flow detail', 'Work Flow detail.rpt', -1, 'Company');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0044-4000-8000-000000000044}', 'Emp Weekly Time by Department', 'Emp Weekly Time by Department.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0045-4000-8000-000000000045}', 'Employee Allocation Units Summary', 'Employee Allocation Units Summary.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0046-4000-8000-000000000046}', 'Employee Control', 'Employee Control.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0047-4000-8000-000000000047}', 'Employee Expenses (with memos) (foreign)', 'Employee Expenses (with memos) (foreign).rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0048-4000-8000-000000000048}', 'Employee Expenses', 'Employee Expenses.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0049-4000-8000-000000000049}', 'Employee Master File By Groups', 'Employee Master File By Groups.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0050-4000-8000-000000000050}', 'Employee Master File(detail)', 'Employee Master File(detail).rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0051-4000-8000-000000000051}', 'Employee Performance Tab', 'Employee Performance Tab.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0052-4000-8000-000000000052}', 'Employee Time Card Summary', 'Employee Time Card Summary.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0053-4000-8000-000000000053}', 'Employee Time Card(bi-weekly)', 'Employee Time Card(bi-weekly).rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0054-4000-8000-000000000054}', 'Employee Time Card(daily)', 'Employee Time Card(daily).rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0055-4000-8000-000000000055}', 'Employee Time Card(Monthly)', 'Employee Time Card(Monthly).rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0056-4000-8000-000000000056}', 'Employee Time Records with Start and Stop Time', 'Employee Time Records with Start and Stop Time.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0057-4000-8000-000000000057}', 'Employee Vac Sick Holiday Hours', 'Employee Vac Sick Holiday Hours.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0058-4000-8000-000000000058}', 'Employee Vac Sick Holiday(Comparison)', 'Employee Vac Sick Holiday(Comparison).rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0059-4000-8000-000000000059}', 'Personal Time Off By Approval Status', 'Personal Time Off By Approval Status.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0060-4000-8000-000000000060}', 'Personal Time Off By Employee', 'Personal Time Off By Employee.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0061-4000-8000-000000000061}', 'Vendor Account Tab', 'Vendor Account Tab.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0062-4000-8000-000000000062}', 'Vendor', 'Vendor.rpt', -1, 'Employee');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0063-4000-8000-000000000063}', 'Expense Code Groups', 'Expense Code Groups.rpt', -1, 'Expense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0064-4000-8000-000000000064}', 'Cash Receipt Journal', 'Cash Receipt Journal.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0065-4000-8000-000000000065}', 'Client Payment Details', 'Client Payment Details.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0066-4000-8000-000000000066}', 'Credit Memo with pay desc', 'Credit Memo with pay desc.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0067-4000-8000-000000000067}', 'Retainer Invoice (Template-2)', 'Retainer Invoice (Template-2).rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0068-4000-8000-000000000068}', 'Retainer Invoice with memo', 'Retainer Invoice with memo.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0069-4000-8000-000000000069}', 'Retainer Invoice', 'Retainer Invoice.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0070-4000-8000-000000000070}', 'Retainer status by client', 'Retainer status by client.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0071-4000-8000-000000000071}', 'Retainer_History', 'Retainer_History.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0072-4000-8000-000000000072}', 'Void Client Payment Details', 'Void Client Payment Details.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0073-4000-8000-000000000073}', 'Void Payment Details', 'Void Payment Details.rpt', -1, 'Payment');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0074-4000-8000-000000000074}', 'Gross Margin (by project)', 'Gross Margin (by project).rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0075-4000-8000-000000000075}', 'Gross Margin by Client-Project (Income Based)', 'Gross Margin by Client-Project (Income Based).rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0076-4000-8000-000000000076}', 'Gross Margin by Master Project (real time)', 'Gross Margin by Master Project (real time).rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0077-4000-8000-000000000077}', 'Project Account Details', 'Project Account Details.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0078-4000-8000-000000000078}', 'Project Account Tab', 'Project Account Tab.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0079-4000-8000-000000000079}', 'Project Allocation Units Summary', 'Project Allocation Units Summary.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0080-4000-8000-000000000080}', 'Project Control Hours Comparison', 'Project Control Hours Comparison.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0081-4000-8000-000000000081}', 'Project Control', 'Project Control.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0082-4000-8000-000000000082}', 'Project Due Date', 'Project Due Date.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0083-4000-8000-000000000083}', 'Project Expense By Expense Code', 'Project Expense By Expense Code.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0084-4000-8000-000000000084}', 'Project Expense(with memo)', 'Project Expense(with memo).rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0085-4000-8000-000000000085}', 'Project Expense', 'Project Expense.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0086-4000-8000-000000000086}', 'Project Groups', 'Project Groups.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0087-4000-8000-000000000087}', 'Project Journal By Employee', 'Project Journal By Employee.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0088-4000-8000-000000000088}', 'Project Journal By Project', 'Project Journal By Project.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0089-4000-8000-000000000089}', 'Project Journal By Type', 'Project Journal By Type.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0090-4000-8000-000000000090}', 'Project Journal Category', 'Project Journal Category.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0091-4000-8000-000000000091}', 'Project Manager Billing Analysis', 'Project Manager Billing Analysis.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0092-4000-8000-000000000092}', 'Project Master File By Group', 'Project Master File By Group.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0093-4000-8000-000000000093}', 'Project Master File(detail)', 'Project Master File(detail).rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0094-4000-8000-000000000094}', 'Project Time & Expense', 'Project Time & Expense.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0095-4000-8000-000000000095}', 'Project Time Records(by emp-activity)', 'Project Time Records(by emp-activity).rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0096-4000-8000-000000000096}', 'Project Time Records', 'Project Time Records.rpt', -1, 'Project');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0097-4000-8000-000000000097}', 'Approved TimeExpense', 'Approved TimeExpense.rpt', -1, 'TimeExpense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0098-4000-8000-000000000098}', 'Time & Expense details', 'Time & Expense details.rpt', -1, 'TimeExpense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0099-4000-8000-000000000099}', 'Time & Expense Summarized By Client(dd)', 'Time & Expense Summarized By Client(dd).rpt', -1, 'TimeExpense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0100-4000-8000-000000000100}', 'Time Verification(with memo)', 'Time Verification(with memo).rpt', -1, 'TimeExpense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0101-4000-8000-000000000101}', 'Time Verification', 'Time Verification.rpt', -1, 'TimeExpense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0102-4000-8000-000000000102}', 'Weekview Timecard', 'Weekview Timecard.rpt', -1, 'TimeExpense');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0103-4000-8000-000000000103}', 'To-Do Tasks By Entry Type', 'To-Do Tasks By Entry Type.rpt', -1, 'ToDo');
INSERT INTO ReportList (ReportID, ReportName, ReportFileName, isSystemReport, ReportGroup) VALUES ('{7E90A71D-0104-4000-8000-000000000104}', 'To-Do Tasks By Priority', 'To-Do Tasks By Priority.rpt', -1, 'ToDo');
