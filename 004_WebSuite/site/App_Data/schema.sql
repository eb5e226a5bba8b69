-- Company database (SQLite): the tables and columns that the code's SQL names, then the rows
-- needed to open a company. Administrator: SUPERVISOR, password supervisor.
CREATE TABLE AccountDetail (
  adID TEXT PRIMARY KEY,
  actID TEXT,
  adEmail TEXT,
  companyName TEXT,
  IsOwner BOOLEAN DEFAULT 0
);
CREATE TABLE AccountList (
  AccountID TEXT PRIMARY KEY,
  AccountTypeID INTEGER,
  AccountName TEXT,
  ParentAccountID TEXT,
  AccountDesc TEXT,
  OpenBalance REAL,
  OpenBalanceDate DATETIME,
  AccountLevel INTEGER,
  DisplayOrder INTEGER,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0,
  IsInactive BOOLEAN DEFAULT 0,
  IsSystemType INTEGER DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE AccountMapping (
  AccountID TEXT,
  AccountName TEXT,
  LastUpdated DATETIME,
  MapTypeID TEXT,
  SplitAccount INTEGER
);
CREATE TABLE AccountTable (
  ProfileId TEXT
);
CREATE TABLE AccountTypeList (
  AccountTypeID TEXT PRIMARY KEY,
  AccountTypeName TEXT,
  DisplayOrder INTEGER,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE AccrualExpense (
  AccountName TEXT,
  CostAmount REAL,
  ItemID TEXT,
  TEDate DATETIME
);
CREATE TABLE AccuralIncome (
  Amount REAL,
  InvoiceDate DATETIME
);
CREATE TABLE Activity (
  ActivityID TEXT PRIMARY KEY,
  AC_BillRate REAL,
  AC_CostRate REAL,
  AC_Memo TEXT,
  AC_MinHours REAL,
  ActivityBillable BOOLEAN DEFAULT 0,
  ActivityCode TEXT,
  ActivityDescription TEXT,
  ActivitySub TEXT,
  ClassID GUID,
  DefaultGroupID TEXT,
  ExpenseAccountID TEXT,
  IncomeAccountID TEXT,
  IsInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  OTBR TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  QBClassID TEXT,
  QBLinkID TEXT,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE ActivityBank (
  ActivityDescription TEXT,
  Billable BOOLEAN DEFAULT 0,
  Code TEXT,
  Sub TEXT
);
CREATE TABLE ActivityGroup (
  AGID TEXT PRIMARY KEY,
  AGDesc TEXT,
  IncludesAll BOOLEAN DEFAULT 0,
  IsInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE ActivityGroupDetail (
  AGDetailID TEXT PRIMARY KEY,
  ActivityID TEXT,
  AGID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE APCreditUsed (
  Amount REAL,
  BillCreditTransactionID TEXT,
  VendorBillID GUID
);
CREATE TABLE APTransactionDetails (
  APTransDetailID TEXT PRIMARY KEY,
  APTransactionID GUID,
  ClassID GUID,
  CreatedOn DATETIME,
  CreditAccountID TEXT,
  CreditAmount REAL,
  DebitAccountID TEXT,
  DebitAmount REAL,
  DueDate DATETIME,
  isCleared BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LastUpdatedBy TEXT,
  PayeeID TEXT,
  PayeeType INTEGER,
  Ref TEXT,
  ThisAccountID TEXT,
  TransactionDate DATETIME,
  TransactionMemo TEXT,
  TransactionType INTEGER,
  VendorBillID GUID
);
CREATE TABLE APTransactionTable (
  APTransactionID GUID PRIMARY KEY,
  CheckID TEXT,
  CreatedOn DATETIME,
  LastUpdated DATETIME,
  LastUpdatedBy TEXT,
  ParentAccountID TEXT,
  PayeeID TEXT,
  PayeeType INTEGER,
  Ref TEXT,
  TransactionAmount REAL,
  TransactionDate DATETIME,
  TransactionMemo TEXT,
  TransactionType INTEGER
);
CREATE TABLE ARTransactionDetails (
  TransactionDetailID TEXT PRIMARY KEY,
  CashRatio REAL,
  ClassID GUID,
  CreditAccountID TEXT,
  CreditAmount REAL,
  Debitaccountid TEXT,
  DebitAmount REAL,
  IsAdjustment BOOLEAN DEFAULT 0,
  isParent BOOLEAN DEFAULT 0,
  IsTopRow BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LinkedRecordID TEXT,
  MasterRecordID TEXT,
  ThisAccountID TEXT,
  TransactionDate DATETIME,
  TransactionType INTEGER
);
CREATE TABLE AutoComplete (
  ACompID TEXT PRIMARY KEY,
  ACompText TEXT,
  EmployeeID TEXT,
  IsShared BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE BillingScheduleDetail (
  BSDCounter GUID PRIMARY KEY,
  BSDAmount REAL,
  BSDBillNum INTEGER,
  BSDBillSchedAmtPerc REAL,
  BSDDate DATETIME,
  BSDInclExp TEXT,
  BSDInclExtra TEXT,
  BSDNotes TEXT,
  BSDPercent REAL,
  BSDRetainerAppliedAmt REAL,
  BSDRetainerAppliedPerc REAL,
  BSDStatus TEXT,
  BSShowNotesonInv TEXT,
  calc_BSDNetBill REAL,
  FixedFeeAmtBilledtoDate REAL,
  InvSendStatementFlag BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  ProjectID TEXT,
  ProjID TEXT,
  TransactionID GUID,
  TransNumOld TEXT
);
CREATE TABLE BQLicense (
  LastUpdated DATETIME,
  LicKey TEXT,
  NumofUsers TEXT,
  ProductCode TEXT
);
CREATE TABLE BQSTable (
  ParamName TEXT PRIMARY KEY,
  ParamValue TEXT
);
CREATE TABLE BQUsers (
  EmployeeID TEXT,
  LoginTime TEXT,
  Misc1 TEXT,
  Misc2 TEXT,
  UserID TEXT
);
CREATE TABLE Budget (
  BudgetID TEXT PRIMARY KEY,
  Active BOOLEAN DEFAULT 0,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  BudgetGroupDesc TEXT,
  BudgetMiscAmt REAL,
  CreatedOn DATETIME,
  EmployeeID TEXT,
  FSExpID TEXT,
  FSID TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IsEstimate BOOLEAN DEFAULT 0,
  isLocked BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  Status TEXT,
  SubmittedBy TEXT
);
CREATE TABLE BudgetActivity (
  BAID GUID PRIMARY KEY,
  ActivityID TEXT,
  AGID TEXT,
  BACostRate REAL,
  BADescription TEXT,
  BAHours REAL,
  BAMemo TEXT,
  BARate REAL,
  BATax1_Rate REAL,
  BATax2_Rate REAL,
  BATax3_Rate REAL,
  BudgetID TEXT,
  ChargeAmount REAL,
  CostAmount REAL,
  EGID TEXT,
  EmployeeID TEXT,
  LastUpdated DATETIME,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  PercentComplete REAL,
  ProjectID TEXT,
  QBLinkID TEXT,
  THours REAL
);
CREATE TABLE BudgetComparisonByActivity (
  BudgetedAmount REAL,
  ProjectID TEXT,
  SpentAmount REAL
);
CREATE TABLE BudgetComparisonByExpense (
  BudgetedAmount REAL,
  ProjectID TEXT,
  SpentAmount REAL
);
CREATE TABLE BudgetExpense (
  BEID GUID PRIMARY KEY,
  BEAmt REAL,
  BEDescription TEXT,
  BEMarkup REAL,
  BEMemo TEXT,
  BETax1_Rate REAL,
  BETax2_Rate REAL,
  BETax3_Rate REAL,
  BEUnits REAL,
  BudgetID TEXT,
  EGID TEXT,
  EmployeeID TEXT,
  ExpID TEXT,
  LastUpdated DATETIME,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  PercentComplete REAL,
  ProjectID TEXT,
  QBLinkID TEXT,
  XGID TEXT
);
CREATE TABLE cashexpensepayments (
  Payamount REAL,
  tedate DATETIME
);
CREATE TABLE CashIncomePayments (
  Payamount REAL,
  Paydate DATETIME
);
CREATE TABLE ChangeIDHistory (
  BQTableName TEXT,
  OriginalID TEXT,
  NewID TEXT,
  LastUpdatedBy TEXT,
  LastUpdated DATETIME,
  OperationID INTEGER
);
CREATE TABLE ChartOfAccounts (
  AccountTypeID TEXT,
  AccountTypeName TEXT,
  DisplayOrder INTEGER,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0
);
CREATE TABLE CheckDetails (
  CheckNumber TEXT,
  PrintStatus BOOLEAN DEFAULT 0
);
CREATE TABLE ClassList (
  ClassID GUID PRIMARY KEY,
  ClassName TEXT,
  InActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE Client (
  ClientID TEXT PRIMARY KEY,
  ClientCity TEXT,
  ClientCompany TEXT,
  ClientCountry TEXT,
  ClientEmail TEXT,
  ClientFax TEXT,
  ClientFedID TEXT,
  ClientFName TEXT,
  ClientLName TEXT,
  ClientMainExt TEXT,
  ClientMainFax TEXT,
  ClientMainPhone TEXT,
  ClientMainSalt TEXT,
  ClientMemo TEXT,
  ClientMI TEXT,
  ClientOther1 TEXT,
  ClientOther2 TEXT,
  ClientOther3 TEXT,
  ClientOther4 TEXT,
  ClientOther5 TEXT,
  ClientPhone TEXT,
  ClientSince DATETIME,
  ClientState TEXT,
  ClientStreet TEXT,
  ClientStreet2 TEXT,
  ClientURL TEXT,
  ClientZip TEXT,
  CurrencyID GUID,
  DefaultGroupID TEXT,
  Email_Invoice BOOLEAN DEFAULT 0,
  EmployeeID TEXT,
  FSExpID TEXT,
  FSID TEXT,
  Joint_Invoice TEXT,
  LastUpdated DATETIME,
  MainExpenseTax REAL,
  MainServiceTax REAL,
  MessageOnInvoice TEXT,
  METNoItemTax REAL,
  MobileNumber TEXT,
  MSTNoItemTax REAL,
  MYOBLinkID TEXT,
  NoTax BOOLEAN DEFAULT 0,
  PTLinkID TEXT,
  QBLinkID TEXT,
  SBALinkID TEXT,
  Status TEXT,
  TermID GUID,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE ClientContact (
  CliConID TEXT PRIMARY KEY,
  CliConCity TEXT,
  CliConCompany TEXT,
  CliConCountry TEXT,
  CliConDept TEXT,
  CliConEmail TEXT,
  CliConExt TEXT,
  CliConFName TEXT,
  CliConHFax TEXT,
  CliConHPhone TEXT,
  CliConLName TEXT,
  CliConMain INTEGER,
  CliConMI TEXT,
  CliConMobile TEXT,
  CliConPager TEXT,
  CliConSalt TEXT,
  CliConState TEXT,
  CliConStreet TEXT,
  CliConStreet2 TEXT,
  CliConTitle TEXT,
  CliConWFax TEXT,
  CliConWPhone TEXT,
  CliConZip TEXT,
  ClientID TEXT,
  LastUpdated DATETIME,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE ClientGroup (
  CGID TEXT PRIMARY KEY,
  CGName TEXT,
  IncludesAll BOOLEAN DEFAULT 0,
  IsInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE ClientGroupDetail (
  CGDetailID TEXT PRIMARY KEY,
  CGID TEXT,
  ClientID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE Company (
  CoName TEXT PRIMARY KEY,
  ClosingDate DATETIME,
  CoAddress TEXT,
  CoAddress2 TEXT,
  CoCity TEXT,
  CoCountry TEXT,
  CoEmail TEXT,
  CoEmployerID TEXT,
  CoFax TEXT,
  CoFYBeginDate DATETIME,
  CoFYEndDate DATETIME,
  CompanyLogo BLOB,
  CoPhone TEXT,
  CoState TEXT,
  CoTaxID TEXT,
  CoURL TEXT,
  CoZip TEXT,
  CurrencyID GUID,
  LastUpdated DATETIME,
  MainExpenseTax REAL,
  MainServiceTax REAL,
  MessageOnInvoice TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT
);
CREATE TABLE CountryTable (
  countryId TEXT PRIMARY KEY,
  CountryCode TEXT
);
CREATE TABLE CurrencyBank (
  Country TEXT,
  CountryCode TEXT,
  CurrencyID GUID,
  CurrencySymbol TEXT,
  CurrentMultiplier REAL,
  DecimalChar TEXT,
  SeparatorChar TEXT
);
CREATE TABLE CurrencyMultiplier (
  CurrencyID GUID PRIMARY KEY,
  Country TEXT,
  CountryCode TEXT,
  CurrencySymbol TEXT,
  CurrentMultiplier REAL,
  DecimalChar TEXT,
  LastUpdated DATETIME,
  MainExpenseTax REAL,
  MainServiceTax REAL,
  MessageOnInvoice TEXT,
  Number INTEGER,
  SeparatorChar TEXT,
  TermID GUID
);
CREATE TABLE CustomddList (
  ListID GUID PRIMARY KEY,
  LastUpdated DATETIME,
  ListName TEXT
);
CREATE TABLE CustomddListDetail (
  ListDetailID GUID PRIMARY KEY,
  description TEXT,
  LastUpdated DATETIME,
  ListID GUID
);
CREATE TABLE CustomLabel (
  CustomLabelID GUID PRIMARY KEY,
  cFieldCaption TEXT,
  cFieldMask TEXT,
  cFieldName TEXT,
  cFieldType TEXT,
  cTableName TEXT,
  FieldSize TEXT,
  LastUpdated DATETIME,
  ListID GUID,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  UIType TEXT
);
CREATE TABLE Deposit (
  APTransactionID GUID,
  CreatedOn DATETIME,
  DepositToAccountID TEXT,
  DepositTotal REAL,
  DepositTransactionID TEXT,
  LastUpdated DATETIME,
  LastUpdatedBy TEXT,
  TransactionDate DATETIME
);
CREATE TABLE DepositDetails (
  DepositDetailTransactionID TEXT,
  DepositFromAccountID TEXT,
  DepositorID TEXT,
  DepositorType INTEGER,
  DepositTransactionID TEXT,
  LastUpdated DATETIME,
  TransactionDate DATETIME,
  Amount REAL,
  CreatedOn DATETIME,
  LastUpdatedBy TEXT,
  APTransDetailID GUID
);
CREATE TABLE Employee (
  EmployeeID TEXT PRIMARY KEY,
  APAccountID TEXT,
  AutoApproveExpense INTEGER DEFAULT 0,
  AutoApproveTime INTEGER DEFAULT 0,
  AutoOTCheck BOOLEAN DEFAULT 0,
  BQUser INTEGER,
  CompTimeFreq TEXT,
  CompTimeHours REAL,
  CurrencyID GUID,
  DefaultGroupID TEXT,
  EmpAutoDeposit INTEGER,
  EmpBankAcct TEXT,
  EmpBankRtng TEXT,
  EmpBillRate REAL,
  EmpCafeteriaAmt REAL,
  EmpCafeteriaPerc REAL,
  EmpCity TEXT,
  EmpCompany TEXT,
  EmpContact TEXT,
  EmpContactPhone TEXT,
  EmpContactRelation TEXT,
  EmpCostRate REAL,
  EmpCountry TEXT,
  EmpDateHired DATETIME,
  EmpDateReleased DATETIME,
  EmpDefPymt TEXT,
  EmpDefPymtPerc REAL,
  EmpDentAmt REAL,
  EmpDentPerc REAL,
  EmpDepartment TEXT,
  EmpEmail TEXT,
  EmpExtension TEXT,
  EmpFName TEXT,
  EmpHFax TEXT,
  EmpHol TEXT,
  EmpHPhone TEXT,
  EmpLName TEXT,
  EmpLoadReminder INTEGER,
  EmpManager TEXT,
  EmpMedAmt REAL,
  EmpMedPerc REAL,
  EmpMemo TEXT,
  EmpMI TEXT,
  EmpNextImpDate DATETIME,
  EMPNSS TEXT,
  EmpOTBillRate REAL,
  EmpOTCostRate REAL,
  EmpOther1 TEXT,
  EmpOther2 TEXT,
  EmpOther3 TEXT,
  EmpOther4 TEXT,
  EmpOther5 TEXT,
  EmpOtherDeduct1Amt REAL,
  EmpOtherDeduct1Perc REAL,
  EmpOtherDeduct2Amt REAL,
  EmpOtherDeduct2Perc REAL,
  EmpOtherHrs1 REAL,
  EmpOtherHrs2 REAL,
  EmpPensionAmt REAL,
  EmpPensionPerc REAL,
  EmpReminderDate DATETIME,
  EmpReminderMessage TEXT,
  EmpReminderOnOff INTEGER,
  EmpRole TEXT,
  EmpSalt TEXT,
  EmpSick TEXT,
  EmpSSN TEXT,
  EmpState TEXT,
  EmpStreet TEXT,
  EmpStreet2 TEXT,
  EmpTitle TEXT,
  EmpVac TEXT,
  EmpVisAmt REAL,
  EmpVisPerc REAL,
  EmpZip TEXT,
  EPDateLastRaise DATETIME,
  EPDeferred TEXT,
  EPFedAllow TEXT,
  EPFedExtra TEXT,
  EPFedStatus TEXT,
  EPFedTax REAL,
  EPFuta TEXT,
  EPLocalAllow TEXT,
  EPLocalStatus TEXT,
  EPLocalW2ID TEXT,
  EPMCare TEXT,
  EPPayItemsStateDI TEXT,
  EPPayItemsSUI TEXT,
  EPPayItemsWH TEXT,
  EPPayPeriod TEXT,
  EPPension TEXT,
  EPSalary REAL,
  EPSSec TEXT,
  EPStateAllow TEXT,
  EPStateDI TEXT,
  EPStateExtra TEXT,
  EPStateMisc TEXT,
  EPStateStatus TEXT,
  EPStatesUI TEXT,
  EPStatesWH TEXT,
  EPStateW2ID TEXT,
  ExpType INTEGER,
  IsSub INTEGER DEFAULT 0,
  LastModifiedOn TEXT,
  LastUpdated DATETIME,
  LoginID TEXT,
  MobileNumber TEXT,
  MYOBLinkID TEXT,
  Number INTEGER,
  OnlineActID TEXT,
  OverheadFactor REAL,
  PTLinkID TEXT,
  QBLinkID TEXT,
  ReminderFor TEXT,
  SBALinkID TEXT,
  StandardDayHours REAL,
  StandardHours REAL,
  Status TEXT,
  SubmitTo TEXT,
  TermID GUID,
  VendorType INTEGER,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE EmployeeControl (
  EmployeeControlID TEXT PRIMARY KEY,
  Billable INTEGER DEFAULT 0,
  ControlID TEXT,
  ControlType INTEGER,
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE EmployeeGroup (
  EGID TEXT PRIMARY KEY,
  EGName TEXT,
  IncludesAll BOOLEAN DEFAULT 0,
  isInactive BOOLEAN DEFAULT 0,
  IsVendorGroup BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE EmployeeGroupDetail (
  EGDetailID TEXT PRIMARY KEY,
  EGID TEXT,
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE EmployeeProjectData (
  LineID TEXT PRIMARY KEY,
  CreatedOn DATETIME,
  Delay TEXT,
  Description TEXT,
  EmployeeID TEXT,
  EndDate DATETIME,
  GID TEXT,
  HasNotification BOOLEAN DEFAULT 0,
  ID TEXT,
  IsEmployeeGroup BOOLEAN DEFAULT 0,
  IsExpense BOOLEAN DEFAULT 0,
  IsItemGroup BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  PercentComplete REAL,
  PredecessorTask TEXT,
  Priority INTEGER,
  ProjectID TEXT,
  StartDate DATETIME,
  TextMemo TEXT,
  Units REAL
);
CREATE TABLE EmpSecurityTemplate (
  ModuleID INTEGER,
  SettingName TEXT,
  Settings TEXT,
  LastUpdated DATETIME,
  PRIMARY KEY (SettingName, ModuleID)
);
CREATE TABLE Expense (
  ExpID TEXT PRIMARY KEY,
  ClassID GUID,
  CurrencyID GUID,
  DefaultGroupID TEXT,
  Exp_Memo TEXT,
  ExpBillable BOOLEAN DEFAULT 0,
  ExpCode TEXT,
  ExpCost REAL,
  ExpDescription TEXT,
  ExpenseAccountID TEXT,
  ExpMarkup REAL,
  ExpSub TEXT,
  ExpType INTEGER,
  IncomeAccountID TEXT,
  IsInActive BOOLEAN DEFAULT 0,
  IsProduct BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  PurchaseTaxRate REAL,
  QBLinkID TEXT,
  Reimbursable BOOLEAN DEFAULT 0,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE ExpenseGroup (
  XGID TEXT PRIMARY KEY,
  XGName TEXT,
  IncludesAll BOOLEAN DEFAULT 0,
  IsInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE ExpenseGroupDetail (
  XGDetailID TEXT PRIMARY KEY,
  ExpID TEXT,
  LastUpdated DATETIME,
  XGID TEXT
);
CREATE TABLE ExpenseLog (
  ELID GUID PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  APTransactionID GUID,
  BRID TEXT,
  calc_TotalExpBillAmt REAL,
  calc_TotNonReimbExpCost REAL,
  calc_TotReimbExpCost REAL,
  ClassID GUID,
  Classification TEXT,
  CreatedOn DATETIME,
  CurrencyID GUID,
  CurrencyMultiplier REAL,
  DatePaid DATETIME,
  ELBillable BOOLEAN DEFAULT 0,
  ELBilled TEXT,
  ELChgAmt REAL,
  ELCost REAL,
  ELCostForeign REAL,
  ELDate DATETIME,
  ELDescription TEXT,
  ELFlag1 INTEGER,
  ELFlag2 INTEGER,
  ELFlag3 INTEGER,
  ELMarkup REAL,
  ELMemo TEXT,
  ELMemoFlag BOOLEAN DEFAULT 0,
  ELPaid INTEGER,
  ELPosted BOOLEAN DEFAULT 0,
  ELTax1 REAL,
  ELTax2 REAL,
  ELTax3 REAL,
  ELTaxFlag BOOLEAN DEFAULT 0,
  ELUnits TEXT,
  ELxtra BOOLEAN DEFAULT 0,
  EmployeeID TEXT,
  ExpenseAccountID TEXT,
  ExpID TEXT,
  ExpType INTEGER,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  IsProduct BOOLEAN DEFAULT 0,
  isSub BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LineNumber INTEGER,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  ProjectID TEXT,
  PurchaseTaxRate REAL,
  Reimbursable BOOLEAN DEFAULT 0,
  ShowMemoOnInvoice TEXT,
  ShowMemoOnJournal TEXT,
  TransactionID GUID,
  TransNumOld TEXT,
  VendorBillID GUID,
  WUD REAL
);
CREATE TABLE FeeSchedule (
  FSID TEXT PRIMARY KEY,
  FSName TEXT,
  LastUpdated DATETIME,
  Status TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE FeeScheduleDetail (
  FSCounter GUID PRIMARY KEY,
  ActivityID TEXT,
  AGID TEXT,
  Classification TEXT,
  EGID TEXT,
  EmployeeID TEXT,
  FSBillRate REAL,
  FSBRMarkup REAL,
  FSCostRate REAL,
  FSDirectMulti TEXT,
  FSID TEXT,
  FSMemo TEXT,
  FSMinHours REAL,
  FSOTMulti TEXT,
  LastUpdated DATETIME,
  PriorityNumber INTEGER,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL
);
CREATE TABLE FeeScheduleDetailExp (
  FSCounter TEXT PRIMARY KEY,
  Amount REAL,
  Classification TEXT,
  EGID TEXT,
  EmployeeID TEXT,
  ExpCost REAL,
  ExpID TEXT,
  FSExpID TEXT,
  FSExpMarkup REAL,
  LastUpdated DATETIME,
  PriorityNumber INTEGER,
  Reimbursable INTEGER DEFAULT 0,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL,
  XGID TEXT
);
CREATE TABLE FeeScheduleExp (
  FSExpID TEXT PRIMARY KEY,
  FSName TEXT,
  LastUpdated DATETIME,
  Status TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE FeeScheduleRates (
  BillRate REAL,
  calcActivityID REAL,
  calcEmployeeID REAL,
  FSID TEXT,
  PriorityNumber INTEGER,
  ProjectID TEXT
);
CREATE TABLE LinkedFiles (
  LinkedFileID GUID PRIMARY KEY,
  LinkedRecordID TEXT,
  EntryType INTEGER,
  FileURL TEXT,
  Description TEXT,
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE ManInvDetail (
  ManInvDetailID TEXT PRIMARY KEY,
  ClassID GUID,
  ExpenseAccountID TEXT,
  ExpFlag BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  IsVoid TEXT,
  ItemRate REAL,
  ItemUnits REAL,
  LastUpdated DATETIME,
  ManInvDetailAmt REAL,
  ManInvDetailDesc TEXT,
  ManInvDetailTaxAmt REAL,
  ManInvDetailTaxPerc REAL,
  ManInvDetailTot TEXT,
  ManInvItemID TEXT,
  ManInvItemType INTEGER,
  ManInvLineNum INTEGER,
  PercentComplete REAL,
  TransactionID GUID
);
CREATE TABLE MessageTable (
  MessageID TEXT PRIMARY KEY,
  DeleteStatus INTEGER DEFAULT 0,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  Message TEXT,
  MessageAction TEXT,
  MessageDate DATETIME,
  MessageFrom TEXT,
  MessageReaded INTEGER,
  MessageTo TEXT
);
CREATE TABLE Miscellaneous (
  LastInvNum TEXT,
  VersionNum TEXT
);
CREATE TABLE MyReports (
  EmployeeID TEXT,
  ReportID TEXT
);
CREATE TABLE NotificationMembers (
  NotificationID TEXT PRIMARY KEY,
  EmployeeID TEXT,
  EntryType INTEGER,
  IsGroup BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LinkedRecordID TEXT,
  NotificationMethod TEXT,
  NotifyUpon INTEGER
);
CREATE TABLE ol_client (
  license TEXT,
  license_count INTEGER,
  ProductCode TEXT
);
CREATE TABLE Payment (
  PayID GUID PRIMARY KEY,
  APTransactionID GUID,
  ClientID TEXT,
  IsLegacy BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  PayAmt REAL,
  PayDate DATETIME,
  PayEnteredBy TEXT,
  PayLastModifiedOn DATETIME,
  PayMemo TEXT,
  PayMethod TEXT,
  PayModifiedBy TEXT,
  PayNotes TEXT,
  PayRef TEXT,
  PayRetainer REAL,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IsBBF BOOLEAN DEFAULT 0
);
CREATE TABLE PaymentArchive (
  PayID GUID PRIMARY KEY,
  ClientID TEXT,
  LastUpdated DATETIME,
  PayAmt REAL,
  PayDate DATETIME,
  PayEnteredBy TEXT,
  PayMemo TEXT,
  PayMethod TEXT,
  PayModifiedBy TEXT,
  PayRef TEXT,
  PayRetainer REAL
);
CREATE TABLE PaymentDisbursement (
  PaymentDisbursementID TEXT PRIMARY KEY,
  Amount REAL,
  EntryType INTEGER,
  ID TEXT,
  LastUpdated DATETIME,
  PayID GUID,
  TEELID TEXT
);
CREATE TABLE ProfileTable (
  ProfileId TEXT
);
CREATE TABLE Project (
  ProjectID TEXT PRIMARY KEY,
  ACRateSwitch REAL,
  AlwaysInBR BOOLEAN DEFAULT 0,
  ARAccountID TEXT,
  AutoApproveEL INTEGER DEFAULT 0,
  AutoApproveTE INTEGER DEFAULT 0,
  BillSchedID TEXT,
  BudgetID TEXT,
  calc_RetainerPaid REAL,
  calc_Total_aHours REAL,
  calc_Total_bHours REAL,
  calc_TotalAmtBillable REAL,
  calc_TotalAmtBilled REAL,
  calc_TotalAmtOwed REAL,
  calc_TotalAmtPaid REAL,
  calc_TotalExpBillAmt REAL,
  calc_TotalExpCostAmt REAL,
  calc_TotalExtraLaborBillAmt REAL,
  calc_TotalLaborBillAmt REAL,
  calc_TotalLaborBillAmtWOExtra REAL,
  calc_TotalLaborCostAmt REAL,
  calc_TotLaborCostExtra REAL,
  calc_TotLaborCostWOExtra REAL,
  calc_TotNonReimbExpCost REAL,
  calc_TotReimbExpCost REAL,
  ClassID GUID,
  CliConID TEXT,
  ClientID TEXT,
  ContractExpAmount REAL,
  ContractLaborAmount REAL,
  CurrencyID GUID,
  Custom TEXT,
  DefaultGroupID TEXT,
  DelayFSTriggerType INTEGER,
  DelayFSTriggerValue REAL,
  DueDate DATETIME,
  ELMemoRequired INTEGER,
  Email_Invoice TEXT,
  EmployeeID TEXT,
  EstimateID TEXT,
  ExpenseAccountID TEXT,
  ExpPartofContract TEXT,
  FixedFee REAL,
  FixedFeePercentage TEXT,
  FSExpID TEXT,
  FSID TEXT,
  FSID2 TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  InvNum TEXT,
  InvPostFix TEXT,
  InvPrefix TEXT,
  IsPeachtreeProject BOOLEAN DEFAULT 0,
  Joint_Invoice TEXT,
  LastUpdated DATETIME,
  LiabilityAccountID TEXT,
  LinkELToInvoices TEXT,
  LinkTEToInvoices TEXT,
  MainExpenseTax REAL,
  MainServiceTax REAL,
  MaxRetainageAmt REAL,
  MessageOnInvoice TEXT,
  METNoItemTax TEXT,
  MinimumRetainer REAL,
  MSTNoItemTax TEXT,
  MYOBLinkID TEXT,
  NoTax REAL,
  Number INTEGER,
  ParentProjectID TEXT,
  PercentComplete REAL,
  PhaseDescription TEXT,
  PhasePercent REAL,
  PreventEL BOOLEAN DEFAULT 0,
  PreventTEEL BOOLEAN DEFAULT 0,
  ProfileCode TEXT,
  ProjectBillSchedFreq TEXT,
  ProjectBillSchedRecurrAmt REAL,
  ProjectCity TEXT,
  ProjectCode TEXT,
  ProjectConAmt REAL,
  ProjectconRetainer REAL,
  ProjectRetainApply REAL,
  ProjectConSettlementPercent REAL,
  ProjectControlOff INTEGER,
  ProjectConType TEXT,
  ProjectCost REAL,
  ProjectCountry TEXT,
  ProjectExpAmt REAL,
  ProjectInvoiceFile TEXT,
  ProjectInvoiceType TEXT,
  ProjectIRate REAL,
  ProjectIRateDays REAL,
  ProjectIsPhase INTEGER,
  ProjectJointInvFile TEXT,
  ProjectJointInvType TEXT,
  ProjectMemo TEXT,
  ProjectMIFile TEXT,
  ProjectMIType TEXT,
  ProjectName TEXT,
  ProjectOther1 TEXT,
  ProjectOther2 TEXT,
  ProjectOther3 TEXT,
  ProjectOther4 TEXT,
  ProjectOther5 TEXT,
  ProjectOther6 TEXT,
  ProjectOther7 TEXT,
  ProjectPhase TEXT,
  ProjectPONum TEXT,
  ProjectRecurrExpFlag INTEGER,
  ProjectServAmt REAL,
  ProjectStartDate DATETIME,
  ProjectState TEXT,
  ProjectStatementFile TEXT,
  ProjectStatementType TEXT,
  ProjectStatus TEXT,
  ProjectStreet TEXT,
  ProjectStreet2 TEXT,
  ProjectZip TEXT,
  PTLinkID TEXT,
  QBClassID TEXT,
  QBLinkID TEXT,
  RetainagePercent REAL,
  SBALinkID TEXT,
  SelectionFlag BOOLEAN DEFAULT 0,
  SendInvToContact TEXT,
  SeparatePhaseInvoice REAL,
  ShowACTSummary BOOLEAN DEFAULT 0,
  ShowGST BOOLEAN DEFAULT 0,
  SkipELEval BOOLEAN DEFAULT 0,
  SkipTEEval BOOLEAN DEFAULT 0,
  Standard TEXT,
  StopatCtrlExp INTEGER,
  StopatCtrlHrs REAL,
  StopatLimit REAL,
  TEMemoRequired INTEGER,
  TermID GUID,
  Use_ACfromBudgetOnly BOOLEAN DEFAULT 0,
  Use_ECfromBudgetOnly BOOLEAN DEFAULT 0,
  Use_EmpfromBudgetOnly INTEGER DEFAULT 0,
  UseBudgetComparison BOOLEAN DEFAULT 0,
  UseCustomInvNum BOOLEAN DEFAULT 0,
  UseProjectMemoOnInv BOOLEAN DEFAULT 0
);
CREATE TABLE ProjectControl (
  ProjectControlID TEXT PRIMARY KEY,
  Billable INTEGER DEFAULT 0,
  Classification TEXT,
  ControlID TEXT,
  ControlType INTEGER,
  LastUpdated DATETIME,
  ProjectID TEXT
);
CREATE TABLE ProjectGroup (
  PGID TEXT PRIMARY KEY,
  PGName TEXT,
  IncludesAll BOOLEAN DEFAULT 0,
  isInactive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME
);
CREATE TABLE ProjectGroupDetail (
  PGDetailID TEXT PRIMARY KEY,
  LastUpdated DATETIME,
  PGID TEXT,
  ProjectID TEXT
);
CREATE TABLE ProjectJournal (
  JournalID TEXT PRIMARY KEY,
  EmployeeID TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  jDate DATETIME,
  jTYPE INTEGER,
  LastUpdated DATETIME,
  LinkID TEXT,
  Notes TEXT,
  ProjectID TEXT,
  Status INTEGER
);
CREATE TABLE ProjectJournaltype (
  JTypeID GUID PRIMARY KEY,
  Description TEXT,
  isInActive INTEGER DEFAULT 0,
  IsSystemType INTEGER DEFAULT 0,
  JType INTEGER,
  LastUpdated DATETIME
);
CREATE TABLE PTORequests (
  PTOID GUID PRIMARY KEY,
  AdminMemo TEXT,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  CompTimeHours REAL,
  DateRequested DATETIME,
  EmployeeID TEXT,
  EndDate DATETIME,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  PaidHours REAL,
  RequestMemo TEXT,
  StartDate DATETIME,
  TotalHours REAL,
  UnPaidHours REAL
);
CREATE TABLE PTPayroll (
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE PurchaseOrder (
  POID GUID PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  BILLEDAMT REAL,
  BILLEDCOST REAL,
  CliConID TEXT,
  ClientID TEXT,
  CreatedBy TEXT,
  CreatedOn DATETIME,
  DueDate DATETIME,
  IsInActive INTEGER DEFAULT 0,
  LastUpdated DATETIME,
  PODate DATETIME,
  POMemo TEXT,
  PONumber TEXT,
  ProjectID TEXT,
  ShipToAddress TEXT,
  ShipToType TEXT,
  SubmittedBy TEXT,
  TermID GUID,
  UNBILLEDAMT REAL,
  UNBILLEDCOST REAL,
  VendorID TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0
);
CREATE TABLE PurchaseOrderDetail (
  PODetailID GUID PRIMARY KEY,
  ClientID TEXT,
  CreatedOn DATETIME,
  Description TEXT,
  ItemID TEXT,
  ItemType INTEGER,
  LastUpdated DATETIME,
  PODMemo TEXT,
  POID GUID,
  ProjectID TEXT,
  Rate REAL,
  Units REAL
);
CREATE TABLE PurchaseOrderReceived (
  POReceiveID GUID PRIMARY KEY,
  DateReceived DATETIME,
  LastUpdated DATETIME,
  PODetailID GUID,
  POReceiveRef TEXT,
  PORMemo TEXT,
  UnitsReceived REAL,
  VendorBillID GUID
);
CREATE TABLE QBPayroll (
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE QBProjectAccounts (
  LastUpdated DATETIME,
  ProjectID TEXT
);
CREATE TABLE [Query] (
  QueryID TEXT PRIMARY KEY,
  CreatedOn DATETIME,
  EmployeeID TEXT,
  IsLegacy BOOLEAN DEFAULT 0,
  IsPrivate BOOLEAN DEFAULT 0,
  IsSystemFilter BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  MemorizedGroup TEXT,
  Q1And TEXT,
  Q1DateRange TEXT,
  Q1Field TEXT,
  Q1From TEXT,
  Q1Not TEXT,
  Q1On TEXT,
  Q1To TEXT,
  Q2And TEXT,
  Q2DateRange TEXT,
  Q2Field TEXT,
  Q2From TEXT,
  Q2Not TEXT,
  Q2On TEXT,
  Q2To TEXT,
  Q3And TEXT,
  Q3Field TEXT,
  Q3From TEXT,
  Q3Not TEXT,
  Q3On TEXT,
  Q3To TEXT,
  Q4And TEXT,
  Q4Field TEXT,
  Q4From TEXT,
  Q4Not TEXT,
  Q4On TEXT,
  Q4To TEXT,
  Q5And TEXT,
  Q5Field TEXT,
  Q5From TEXT,
  Q5Not TEXT,
  Q5On TEXT,
  Q5To TEXT,
  Q6And TEXT,
  Q6Field TEXT,
  Q6From TEXT,
  Q6Not TEXT,
  Q6On TEXT,
  Q6To TEXT,
  Q7And TEXT,
  Q7Field TEXT,
  Q7From TEXT,
  Q7Not TEXT,
  Q7On TEXT,
  Q7To TEXT,
  Q8And TEXT,
  Q8Field TEXT,
  Q8From TEXT,
  Q8Not TEXT,
  Q8On TEXT,
  Q8To TEXT,
  QSand TEXT,
  QSOn TEXT,
  QueryAppend TEXT,
  QueryName TEXT,
  QueryReport TEXT,
  QueryString TEXT,
  ReportID TEXT
);
CREATE TABLE Reconciliation (
  AccountID TEXT,
  FCAccountID TEXT,
  InterestAccountID TEXT,
  ServiceAccountID TEXT
);
CREATE TABLE RecurringSchedules (
  RecurringID GUID PRIMARY KEY,
  AlertType INTEGER,
  BQTableID INTEGER,
  CreatedBy TEXT,
  Description TEXT,
  EmployeeID TEXT,
  Frequency TEXT,
  isInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  NextInvNo TEXT,
  ProcessAsDraft BOOLEAN DEFAULT 0,
  ProcessCounter INTEGER,
  ProjectID TEXT,
  RecMemo TEXT,
  RecurOption INTEGER,
  RecurringName TEXT,
  RecurValue REAL,
  StartDate DATETIME,
  TransactionID GUID,
  TransactionOption TEXT,
  UseMemoOnInvoice BOOLEAN DEFAULT 0
);
CREATE TABLE ReportControl (
  ReportControlID TEXT PRIMARY KEY,
  EmployeeID TEXT,
  LastUpdated DATETIME,
  ReportID GUID,
  SettingName TEXT
);
CREATE TABLE ReportList (
  ReportID GUID PRIMARY KEY,
  Description TEXT,
  Industry TEXT,
  isSystemReport BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  ReportFileName TEXT,
  ReportGroup TEXT,
  ReportName TEXT
);
CREATE TABLE RetainerHistory (
  TransactionID GUID PRIMARY KEY,
  ClientID TEXT,
  EmployeeID TEXT,
  InvoiceDate DATETIME,
  LastUpdated DATETIME,
  PayID GUID,
  ProjectID TEXT,
  TransactionDate DATETIME,
  TransactionInvBillAmt REAL,
  TransactionInvNum TEXT,
  TransactionMemo TEXT
);
CREATE TABLE SecurityTable (
  ModuleID INTEGER,
  EmployeeID TEXT,
  Settings TEXT,
  LastUpdated DATETIME,
  PRIMARY KEY (EmployeeID, ModuleID)
);
CREATE TABLE TermsTable (
  TermID GUID PRIMARY KEY,
  GraceDays INTEGER,
  LastUpdated DATETIME,
  [Name] TEXT
);
CREATE TABLE TimeEntry (
  TEID GUID PRIMARY KEY,
  ActivityID TEXT,
  aHours TEXT,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  APTransactionID GUID,
  BRID TEXT,
  Calc_Total_AHours REAL,
  Calc_Total_BHours REAL,
  calc_TotalExtraLaborBillAmt REAL,
  calc_TotalLaborBillAmtWOExtra REAL,
  calc_TotLaborCostExtra REAL,
  ClassID GUID,
  Classification TEXT,
  CreatedOn DATETIME,
  EmployeeID TEXT,
  ExpenseAccountID TEXT,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  isSub BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LineNumber INTEGER,
  MYOBLinkID TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  ProjectID TEXT,
  ProjectName TEXT,
  ptlinkid TEXT,
  QBLinkID TEXT,
  SBAlinkID TEXT,
  ShowMemoOnInvoice BOOLEAN DEFAULT 0,
  ShowMemoOnJournal BOOLEAN DEFAULT 0,
  StartTime TEXT,
  StopTime TEXT,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL,
  TEBill INTEGER DEFAULT 0,
  TEBillRate REAL,
  TEBillStatus TEXT,
  TECompTime INTEGER,
  TECostRate REAL,
  TEDate DATETIME,
  TEDescription TEXT,
  TEFlag1 INTEGER,
  TEFlag2 INTEGER,
  TEFlag3 INTEGER,
  TEHours REAL,
  TEMemo TEXT,
  TEMemoExists INTEGER,
  TEOT INTEGER,
  TEOther1 TEXT,
  TEPosted BOOLEAN DEFAULT 0,
  TETax1 REAL,
  TETax2 REAL,
  TETax3 REAL,
  TETaxFlag BOOLEAN DEFAULT 0,
  TEXtraWork INTEGER DEFAULT 0,
  TransactionID GUID,
  TransNumOld TEXT,
  VendorBillID GUID,
  WUD REAL
);
CREATE TABLE ToDoTable (
  ToDoID TEXT PRIMARY KEY,
  AssignedTo TEXT,
  DateCompleted DATETIME,
  EndDate DATETIME,
  EntryType INTEGER,
  LastUpdated DATETIME,
  LinkedRecordID TEXT,
  Notes TEXT,
  OwnerID TEXT,
  PercentComplete REAL,
  Priority INTEGER,
  RemindOn DATETIME,
  StartDate DATETIME,
  Status TEXT,
  Subject TEXT,
  TaskNumber INTEGER
);
CREATE TABLE TransactionArchive (
  TransactionID GUID PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  ARAccountID TEXT,
  calc_TotalAmtBillable REAL,
  calc_TotalAmtBilled REAL,
  calc_TotalAmtPaid REAL,
  calc_TotalExpCostAmt REAL,
  calc_TotalLaborBillAmt REAL,
  calc_TotalLaborCostAmt REAL,
  calcAmtBilledtoDate REAL,
  calcAmtCreditedtoDate REAL,
  calcAmtOwedToDate REAL,
  calcAmtPaidtoDate REAL,
  calcAmtWriteOfftoDate REAL,
  calcExpAmtBilledtoDate REAL,
  calcExpTaxAmtBilledtoDate REAL,
  calcExtraAmountBilledToDate REAL,
  calcExtraExpAmountBilledToDate REAL,
  calcExtraExpTaxAmtBilledToDate REAL,
  calcExtraTaxAmtBilledToDate REAL,
  calcHoursWorked REAL,
  calcLastBillAmt REAL,
  calcLastBillDate DATETIME,
  calcLastBillInvNum TEXT,
  calcLastBillPayAmt REAL,
  calcMETBilledToDate REAL,
  calcMSTBilledToDate REAL,
  CalcRetainageAmtToDate REAL,
  CalcRetainagePayAmtToDate REAL,
  calcServiceAmtBilledtoDate REAL,
  calcServiceTaxAmtBilledtoDate REAL,
  calcTotRetAmtApplied REAL,
  ClassID GUID,
  CliConID TEXT,
  ClientID TEXT,
  CRA INTEGER,
  CurrencyDataFormat TEXT,
  CurrentMultiplier REAL,
  CustomInvoiceNumber INTEGER,
  EmployeeID TEXT,
  ExpAmt REAL,
  ExpTaxAmt REAL,
  ExtraAmount REAL,
  ExtraExpAmount REAL,
  ExtraExpTaxAmount REAL,
  ExtraTaxAmount REAL,
  fixedfee REAL,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  InvoiceDate DATETIME,
  InvRetainerAmtApplied REAL,
  InvSendStatementFlag TEXT,
  IsBBF BOOLEAN DEFAULT 0,
  IsDraft BOOLEAN DEFAULT 0,
  IsLateFeeInvoice BOOLEAN DEFAULT 0,
  LastEmailedOn TEXT,
  LastPrintedOn DATETIME,
  LastUpdated DATETIME,
  LateFeeAmt REAL,
  linkedTransactionID TEXT,
  MainExpenseTaxAmt REAL,
  MainServiceTaxAmt REAL,
  MessageOnInvoice TEXT,
  MYOBLinkID TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  PayID GUID,
  PaymentDate DATETIME,
  PaymentMethod TEXT,
  PRA TEXT,
  ProjectConAmt REAL,
  ProjectCost REAL,
  ProjectID TEXT,
  ProjectPO TEXT,
  ptlinkid TEXT,
  QBLinkID TEXT,
  ReferenceNum TEXT,
  RetainageAmount REAL,
  RetainagePayAmt REAL,
  RFNumber TEXT,
  SBAlinkID TEXT,
  ServiceAmt REAL,
  ServiceTaxAmt REAL,
  SubmittedBy TEXT,
  TermID TEXT,
  TransactionDate DATETIME,
  TransactionInvBillAmt REAL,
  TransactionInvDateFrom DATETIME,
  TransactionInvDateTo DATETIME,
  TransactionInvDiscount REAL,
  TransactionInvNum TEXT,
  TransactionInvSendBillFlag TEXT,
  TransactionInvStatus INTEGER,
  TransactionJointInv INTEGER,
  TransactionManInv INTEGER,
  TransactionManInvMiscAmt REAL,
  TransactionManInvPaidToday TEXT,
  TransactionMemo TEXT,
  TransactionMemo2 TEXT,
  TransactionPayAmtApplied REAL,
  TransactionPayLateFeeRecd TEXT,
  UsedWUD BOOLEAN DEFAULT 0
);
CREATE TABLE TransactionTable (
  TransactionID GUID PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  ARAccountID TEXT,
  calc_TotalAmtBillable REAL,
  calc_TotalAmtBilled REAL,
  calc_TotalAmtPaid REAL,
  calc_TotalExpCostAmt REAL,
  calc_TotalLaborBillAmt REAL,
  calc_TotalLaborCostAmt REAL,
  calcAmtBilledtoDate REAL,
  calcAmtCreditedtoDate REAL,
  calcAmtOwedToDate REAL,
  calcAmtPaidtoDate REAL,
  calcAmtWriteOfftoDate REAL,
  calcExpAmtBilledtoDate REAL,
  calcExpTaxAmtBilledtoDate REAL,
  calcExtraAmountBilledToDate REAL,
  calcExtraExpAmountBilledToDate REAL,
  calcExtraExpTaxAmtBilledToDate REAL,
  calcExtraTaxAmtBilledToDate REAL,
  calcHoursWorked REAL,
  calcLastBillAmt REAL,
  calcLastBillDate DATETIME,
  calcLastBillInvNum TEXT,
  calcLastBillPayAmt REAL,
  calcMETBilledToDate REAL,
  calcMSTBilledToDate REAL,
  CalcRetainageAmtToDate REAL,
  CalcRetainagePayAmtToDate REAL,
  calcServiceAmtBilledtoDate REAL,
  calcServiceTaxAmtBilledtoDate REAL,
  calcTotRetAmtApplied REAL,
  ClassID GUID,
  CliConID TEXT,
  ClientID TEXT,
  CRA INTEGER,
  CurrencyDataFormat TEXT,
  CurrentMultiplier REAL,
  CustomInvoiceNumber INTEGER,
  EmployeeID TEXT,
  ExpAmt REAL,
  ExpTaxAmt REAL,
  ExtraAmount REAL,
  ExtraExpAmount REAL,
  ExtraExpTaxAmount REAL,
  ExtraTaxAmount REAL,
  fixedfee REAL,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  InvoiceDate DATETIME,
  InvRetainerAmtApplied REAL,
  InvSendStatementFlag TEXT,
  IsBBF BOOLEAN DEFAULT 0,
  IsDraft BOOLEAN DEFAULT 0,
  IsLateFeeInvoice BOOLEAN DEFAULT 0,
  LastEmailedOn TEXT,
  LastPrintedOn DATETIME,
  LastUpdated DATETIME,
  LateFeeAmt REAL,
  linkedTransactionID TEXT,
  MainExpenseTaxAmt REAL,
  MainServiceTaxAmt REAL,
  MessageOnInvoice TEXT,
  MYOBLinkID TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  PayID GUID,
  PaymentDate DATETIME,
  PaymentMethod TEXT,
  PRA TEXT,
  ProjectConAmt REAL,
  ProjectCost REAL,
  ProjectID TEXT,
  ProjectPO TEXT,
  ptlinkid TEXT,
  QBLinkID TEXT,
  ReferenceNum TEXT,
  RetainageAmount REAL,
  RetainagePayAmt REAL,
  RFNumber TEXT,
  SBAlinkID TEXT,
  ServiceAmt REAL,
  ServiceTaxAmt REAL,
  SubmittedBy TEXT,
  TermID TEXT,
  TransactionDate DATETIME,
  TransactionInvBillAmt REAL,
  TransactionInvDateFrom DATETIME,
  TransactionInvDateTo DATETIME,
  TransactionInvDiscount REAL,
  TransactionInvNum TEXT,
  TransactionInvSendBillFlag TEXT,
  TransactionInvStatus INTEGER,
  TransactionJointInv INTEGER,
  TransactionManInv INTEGER,
  TransactionManInvMiscAmt REAL,
  TransactionManInvPaidToday TEXT,
  TransactionMemo TEXT,
  TransactionMemo2 TEXT,
  TransactionPayAmtApplied REAL,
  TransactionPayLateFeeRecd TEXT,
  UsedWUD BOOLEAN DEFAULT 0
);
CREATE TABLE TransactionTypeList (
  TransactionType INTEGER PRIMARY KEY,
  LastUpdated DATETIME,
  TransactionTypeName TEXT
);
CREATE TABLE UserRegistry (
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE VendorBill (
  VendorBillID GUID PRIMARY KEY,
  APAccountID TEXT,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  BillDate DATETIME,
  BillDueDate DATETIME,
  BillMemo TEXT,
  BillNumber TEXT,
  BillRef TEXT,
  CreatedOn DATETIME,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IsSystem BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  MYOBLinkID TEXT,
  PTLinkID TEXT,
  QBLinkID TEXT,
  SBALinkID TEXT,
  SubmittedBy TEXT,
  TermID GUID,
  VendorID TEXT
);
CREATE TABLE WebUser (
  ProductID TEXT
);
CREATE TABLE WebUsers (
  EmployeeID TEXT,
  LastUpdated DATETIME,
  Misc1 TEXT,
  Misc2 TEXT,
  ProductID TEXT,
  PRIMARY KEY (EmployeeID, ProductID)
);
CREATE TABLE WorkFlow (
  WorkFlowId TEXT PRIMARY KEY,
  ActionBy TEXT,
  EntryType INTEGER,
  EventDate DATETIME,
  LastUpdated DATETIME,
  LinkedRecordID TEXT,
  Notes TEXT,
  SentTo TEXT,
  WorkFlowAction INTEGER,
  WorkFlowType TEXT
);
CREATE VIEW ProjectNodelevel AS
WITH RECURSIVE lv(NodeLevel, ProjectID, ParentProjectID) AS (
  SELECT 0, ProjectID, ParentProjectID FROM Project WHERE ParentProjectID IS NULL OR ParentProjectID = ''
  UNION ALL
  SELECT lv.NodeLevel + 1, Project.ProjectID, Project.ParentProjectID FROM Project INNER JOIN lv ON Project.ParentProjectID = lv.ProjectID WHERE lv.NodeLevel < 3)
SELECT NodeLevel, ProjectID, ParentProjectID FROM lv;
CREATE VIEW TimeExpense AS
SELECT 'TE' AS DataTbl, TEID AS ID, ProjectID, EmployeeID, TransactionID, VendorBillID, ApprovalStatus, CreatedOn, isSub AS IsSub,
  TEDate, TEHours, aHours, TEBillRate, TECostRate, TEBill, TEBillStatus, TEPosted, TEXtraWork, TEOT, TEFlag1, TEFlag2, TEFlag3,
  WUD, NULL AS ELMarkUp, TEHours * TEBillRate AS Amount, ActivityID, TEMemo AS TEELMemo, TEMemoExists, BRID
FROM TimeEntry
UNION ALL
SELECT 'EL', ELID, ProjectID, EmployeeID, TransactionID, VendorBillID, ApprovalStatus, CreatedOn, isSub,
  ELDate, ELUnits, ELUnits, NULL, ELCost, ELBillable, ELBilled, ELPosted, ELXtra, 0, ELFlag1, ELFlag2, ELFlag3,
  1, ELMarkup, ELChgAmt, ExpID, ELMemo, ELMemoFlag, BRID
FROM ExpenseLog;
-- The saved queries of a working week of Monday to Friday, as mdlOptimize.gp_RebuildEPDViews writes them (GlobalSettings' Save drops and writes them again),
-- with Access's date arithmetic (a date plus or minus days, a date minus a date) written as SQLite's datetime() and julianday().
CREATE VIEW EPDWeekDetails AS SELECT EPD6.*,  (Units - HoursWeek1 - HoursWeek2) AS HoursWeek3  FROM ( SELECT EPD5.*,  acc('IIF',  Week1EndDate=EndDate , Units , ROUND(DAYSWeek1*HoursPerDay,0) ) AS HoursWeek1,  acc('IIF',  Week2StartDate=datetime(Week1EndDate,'+1 day') , ROUND((DaysWeek2*HoursPerDay)/WeeksWeek2,0)*WeeksWeek2 , 0 ) As HoursWeek2  FROM  ( SELECT EPD4.*,  ((acc('DATEDIFF', 'd',datetime(Week1StartDate,'-1 day'),Week1EndDate))  -(acc('DATEDIFF', 'ww',datetime(Week1StartDate,'-1 day'),Week1EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(Week1StartDate,'-1 day'),Week1EndDate,7))  ) AS DaysWeek1,  acc('IIF', julianday(EndDate)-julianday(Week1EndDate)>7, ((acc('DATEDIFF', 'd',datetime(Week2StartDate,'-1 day'),Week2EndDate))  -(acc('DATEDIFF', 'ww',datetime(Week2StartDate,'-1 day'),Week2EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(Week2StartDate,'-1 day'),Week2EndDate,7))  ),0) AS DaysWeek2,  acc('IIF', julianday(EndDate)-julianday(Week1EndDate)>7 , acc('DATEDIFF', 'd',datetime(Week2StartDate,'-1 day'), Week2EndDate)/7 , 0 ) AS WeeksWeek2,  acc('IIF', Week1EndDate<EndDate, ((acc('DATEDIFF', 'd',datetime(Week3StartDate,'-1 day'),Week3EndDate))  -(acc('DATEDIFF', 'ww',datetime(Week3StartDate,'-1 day'),Week3EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(Week3StartDate,'-1 day'),Week3EndDate,7))  ),0) AS DaysWeek3  FROM( SELECT EPD3.*,  acc('IIF', julianday(EndDate)-julianday(Week1EndDate)>7,datetime(Week1EndDate,'+1 day'),NULL) AS Week2StartDate,  acc('IIF', julianday(EndDate)-julianday(Week1EndDate)>7 , datetime(Week3StartDate,'-1 day') , NULL ) AS Week2EndDate  FROM(  SELECT EPD2.*,  acc('IIF', Week1EndDate<EndDate,datetime(EndDate, (1-acc('DATEPART', 'w',EndDate,1)) || ' days'),NULL) as Week3StartDate,  acc('IIF', Week1EndDate<EndDate,EndDate,NULL) AS Week3EndDate  FROM(  SELECT EPD.*, StartDate as Week1StartDate,  (acc('IIF', datetime(StartDate, (7-acc('DATEPART', 'w',StartDate,1)) || ' days')>EndDate,EndDate,datetime(StartDate, (7-acc('DATEPART', 'w',StartDate,1)) || ' days'))) AS Week1EndDate  FROM( SELECT EmployeeProjectData.*,  ((acc('DATEDIFF', 'd',datetime(StartDate,'-1 day'),EndDate))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,7))  ) AS WorkDays,  (Units/((acc('DATEDIFF', 'd',datetime(StartDate,'-1 day'),EndDate))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,7))  )) as HoursPerDay   FROM EmployeeProjectData  WHERE (StartDate IS NOT NULL) AND (EndDate IS NOT NULL)   ) EPD ) EPD2 ) EPD3 ) EPD4 ) EPD5 ) AS EPD6;
CREATE VIEW EPDMonthDetails AS SELECT EPD6.*,  (Units - HoursMonth1 - HoursMonth2) AS HoursMonth3  FROM ( SELECT EPD5.*,  (acc('IIF',  Month1EndDate=EndDate OR Units<ROUND(DAYSMonth1*HoursPerDay,0) , Units , ROUND(DAYSMonth1*HoursPerDay,0) )) AS HoursMonth1,  (acc('IIF',  Month2StartDate=datetime(Month1EndDate,'+1 day') , ROUND((DaysMonth2*HoursPerDay)/MonthsMonth2,0)*MonthsMonth2 , 0 )) As HoursMonth2      FROM  ( SELECT EPD4.*,   ((acc('DATEDIFF', 'd',datetime(Month1StartDate,'-1 day'),Month1EndDate))  -(acc('DATEDIFF', 'ww',datetime(Month1StartDate,'-1 day'),Month1EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(Month1StartDate,'-1 day'),Month1EndDate,7))  ) AS DaysMonth1,     acc('IIF', acc('DATEDIFF', 'm',Month1EndDate,Month3StartDate) > 1,  ((acc('DATEDIFF', 'd',datetime(Month2StartDate,'-1 day'),Month2EndDate))  -(acc('DATEDIFF', 'ww',datetime(Month2StartDate,'-1 day'),Month2EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(Month2StartDate,'-1 day'),Month2EndDate,7))  ),0) AS DaysMonth2,      acc('IIF', acc('DATEDIFF', 'm',Month1EndDate,Month3StartDate) > 1 , acc('DATEDIFF', 'm',Month2StartDate, Month2EndDate)+1 , 0 ) AS MonthsMonth2,   acc('IIF', Month1EndDate<EndDate,  ((acc('DATEDIFF', 'd',datetime(Month3StartDate,'-1 day'),Month3EndDate))  -(acc('DATEDIFF', 'ww',datetime(Month3StartDate,'-1 day'),Month3EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(Month3StartDate,'-1 day'),Month3EndDate,7))  ),0) AS DaysMonth3   	   FROM ( 	 SELECT EPD3.*, 	  acc('IIF',  acc('DATEDIFF', 'm',Month1EndDate,Month3StartDate) > 1 , datetime(Month1EndDate,'+1 day') , NULL ) As Month2StartDate,  acc('IIF',  acc('DATEDIFF', 'm',Month1EndDate,Month3StartDate) > 1 , datetime(Month3StartDate,'-1 day') , NULL )  As Month2EndDate 	  FROM ( 		 SELECT EPD2.*, 		  (acc('IIF',  Month1EndDate<EndDate , datetime(EndDate, (1-acc('DATEPART', 'd',EndDate,1)) || ' days') , NULL )) As Month3StartDate, 	 (acc('IIF',  Month1EndDate<EndDate , EndDate , NULL )) AS Month3EndDate  	 FROM ( 	 SELECT EPD.*, StartDate as Month1StartDate,  (acc('IIF',  datetime(acc('DATEADD', 'm',1,StartDate), (-acc('DATEPART', 'd',acc('DATEADD', 'm',1,StartDate),1)) || ' days')>EndDate , EndDate ,  datetime(acc('DATEADD', 'm',1,StartDate), (-acc('DATEPART', 'd',acc('DATEADD', 'm',1,StartDate),1)) || ' days') )) as Month1EndDate  FROM (  SELECT EmployeeProjectData.*,    ((acc('DATEDIFF', 'd',datetime(StartDate,'-1 day'),EndDate))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,7))  ) AS WorkDays,   (Units/((acc('DATEDIFF', 'd',datetime(StartDate,'-1 day'),EndDate))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,1))  -(acc('DATEDIFF', 'ww',datetime(StartDate,'-1 day'),EndDate,7))  ) ) as HoursPerDay    FROM EmployeeProjectData  WHERE (StartDate IS NOT NULL) AND (EndDate IS NOT NULL) 	 ) EPD 				 ) EPD2 		 ) EPD3 	 ) EPD4  ) EPD5  ) AS EPD6;
INSERT INTO Miscellaneous (VersionNum) VALUES ('16.00');
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('2', 'Bank', 0, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('1', 'Accounts Receivable', 10, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('11', 'Other Current Asset', 30, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('12', 'Fixed Asset', 40, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('7', 'Other Asset', 20, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('0', 'Accounts Payable', 100, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('4', 'Credit Card', 110, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('13', 'Other Current Liability', 120, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('9', 'Long Term Liability', 130, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('5', 'Equity', 300, 0);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('8', 'Income', 500, -1);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('15', 'Other Income', 510, -1);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('3', 'Cost of Goods Sold', 520, -1);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('6', 'Expense', 600, -1);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('14', 'Other Expense', 700, -1);
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, DisplayOrder, ExcludeFromBalanceSheet) VALUES ('10', 'Non-Posting', 1000, -1);
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('CHANGE_TRANSACTIONTABLE', 'TRUE');
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('GENERAL_MPCS', '0');
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('MISC_DECIMAL_PLACES', '2');
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('ACTIVITY_VAC', 'GEN:VAC');
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('ACTIVITY_SICK', 'GEN:SICK');
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('ACTIVITY_HOL', 'GEN:HOL');
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('ACTIVITY_COMP', 'GEN:COMP');
INSERT INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub, LastUpdated) VALUES ('SUPERVISOR', 'SUPERVISOR', 'Supervisor', '', 'Active', 0, '2026-01-01 00:00:00');
INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings, LastUpdated) VALUES (0, 'SUPERVISOR', '1BCC10C9619C5E82AD5F83|0|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|', '2026-01-01 00:00:00');
INSERT INTO WebUsers (EmployeeID, Misc1, Misc2, LastUpdated, ProductID) VALUES ('SUPERVISOR', 'WS2015E', '127.0.0.1', '2026-01-01 00:00:00', 'WS2015E');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0001-4000-8000-000000000001}', 1, 'Billing Review', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0002-4000-8000-000000000002}', 2, 'Invoice', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0003-4000-8000-000000000003}', 3, 'Payment', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0004-4000-8000-000000000004}', 4, 'Project', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0005-4000-8000-000000000005}', 5, 'Manual Invoice', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0006-4000-8000-000000000006}', 6, 'Refund', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0007-4000-8000-000000000007}', 7, 'Time Entry', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0008-4000-8000-000000000008}', 8, 'Expense Log', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0009-4000-8000-000000000009}', 9, 'Vendor Bill', 0, -1, '2026-01-01 00:00:00');
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType, LastUpdated) VALUES ('{6A0E1C01-0010-4000-8000-000000000010}', 10, 'Purchase Order', 0, -1, '2026-01-01 00:00:00');
