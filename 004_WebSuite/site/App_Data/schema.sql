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
  AccountDesc TEXT,
  AccountLevel INTEGER,
  AccountName TEXT,
  AccountTypeID INTEGER,
  DisplayOrder INTEGER,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0,
  IsInActive BOOLEAN DEFAULT 0,
  IsSystemType BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  OpenBalance REAL,
  OpenBalanceDate REAL,
  ParentAccountID TEXT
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
  ClassID TEXT,
  DefaultGroupID TEXT,
  ExpenseAccountID TEXT,
  IncomeAccountID TEXT,
  IsInactive BOOLEAN DEFAULT 0,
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
  Tax3_Rate REAL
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
  IsInActive BOOLEAN DEFAULT 0
);
CREATE TABLE ActivityGroupDetail (
  AGDetailID TEXT PRIMARY KEY,
  ActivityID TEXT,
  AGID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE APCreditUsed (
  BillCreditTransactionID TEXT
);
CREATE TABLE APTransactionDetails (
  APTransDetailID TEXT PRIMARY KEY,
  APTransactionID TEXT,
  CreatedOn DATETIME,
  CreditAccountID TEXT,
  CreditAmount REAL,
  DebitAccountID TEXT,
  DebitAmount REAL,
  DueDate DATETIME,
  isCleared BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LastUpdatedBy DATETIME,
  PayeeID TEXT,
  PayeeType INTEGER,
  Ref TEXT,
  ThisAccountID TEXT,
  TransactionDate DATETIME,
  TransactionMemo TEXT,
  TransactionType INTEGER,
  VendorBillID TEXT
);
CREATE TABLE APTransactionTable (
  APTransactionID TEXT PRIMARY KEY,
  CheckID TEXT,
  CreatedOn DATETIME,
  LastUpdated DATETIME,
  LastUpdatedBy DATETIME,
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
  ClassID TEXT,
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
  BSDCounter TEXT PRIMARY KEY,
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
  calc_BSDNetBill TEXT,
  FixedFeeAmtBilledtoDate REAL,
  InvSendStatementFlag BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  ProjectID TEXT,
  ProjID TEXT,
  TransactionID TEXT,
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
  BAID TEXT PRIMARY KEY,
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
  BEID TEXT PRIMARY KEY,
  BEAmt REAL,
  BEDescription TEXT,
  BEMarkup REAL,
  BEMemo TEXT,
  BETax1_Rate REAL,
  BETax2_Rate REAL,
  BETax3_Rate REAL,
  BEUnits REAL,
  BudgetID TEXT,
  ChargeAmount REAL,
  CostAmount REAL,
  EGID TEXT,
  ELUnits REAL,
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
  LastUpdated DATETIME,
  LastUpdatedBy DATETIME,
  NewID TEXT,
  OperationID TEXT,
  OriginalID TEXT
);
CREATE TABLE ChartOfAccounts (
  AccountTypeID TEXT,
  AccountTypeName TEXT,
  DisplayOrder INTEGER,
  ExcludeFromBalanceSheet BOOLEAN DEFAULT 0
);
CREATE TABLE CheckDetails (
  CheckNumber TEXT
);
CREATE TABLE ClassList (
  ClassID TEXT PRIMARY KEY,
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
  CurrencyID TEXT,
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
  MobileNumber INTEGER,
  MSTNoItemTax REAL,
  NoTax REAL,
  QBLinkID TEXT,
  Status TEXT,
  TermID TEXT
);
CREATE TABLE ClientContact (
  CliConID TEXT PRIMARY KEY,
  CliConCity TEXT,
  CliConCompany TEXT,
  CliConEmail TEXT,
  CliConFName TEXT,
  CliConLName TEXT,
  CliConMain INTEGER,
  CliConMI TEXT,
  CliConSalt TEXT,
  CliConState TEXT,
  CliConStreet TEXT,
  CliConStreet2 TEXT,
  CliConZip TEXT,
  ClientID TEXT
);
CREATE TABLE ClientGroup (
  CGID TEXT PRIMARY KEY,
  CGName TEXT,
  IncludesAll BOOLEAN DEFAULT 0,
  IsInActive BOOLEAN DEFAULT 0
);
CREATE TABLE ClientGroupDetail (
  CGDetailID TEXT PRIMARY KEY,
  CGID TEXT,
  ClientID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE Company (
  ClosingDate DATETIME,
  CoAddress TEXT,
  COAddress2 TEXT,
  CoCity TEXT,
  CoCountry TEXT,
  CoEmail TEXT,
  CoEmployerID TEXT,
  CoFax TEXT,
  CoFYBeginDate DATETIME,
  CoFYEndDate DATETIME,
  CompanyLogo TEXT,
  CoName TEXT,
  CoPhone TEXT,
  COState REAL,
  CoTaxID TEXT,
  CoURL TEXT,
  COZip TEXT,
  CurrencyID TEXT,
  LastUpdated DATETIME,
  MainExpenseTax REAL,
  MainServiceTax REAL,
  MessageOnInvoice TEXT
);
CREATE TABLE CountryTable (
  countryId TEXT PRIMARY KEY,
  CountryCode TEXT
);
CREATE TABLE CurrencyBank (
  Country TEXT,
  CountryCode TEXT,
  CurrencyID TEXT,
  CurrencySymbol TEXT,
  CurrentMultiplier REAL,
  DecimalChar TEXT,
  SeparatorChar TEXT
);
CREATE TABLE CurrencyMultiplier (
  CurrencyID TEXT PRIMARY KEY,
  Country TEXT,
  CountryCode TEXT,
  CurrencySymbol TEXT,
  CurrentMultiplier REAL,
  DecimalChar TEXT,
  LastUpdated DATETIME,
  Number INTEGER,
  SeparatorChar TEXT
);
CREATE TABLE CustomddList (
  ListID TEXT PRIMARY KEY,
  LastUpdated DATETIME,
  ListName TEXT
);
CREATE TABLE CustomddListDetail (
  ListDetailID TEXT PRIMARY KEY,
  description TEXT,
  LastUpdated DATETIME,
  ListID TEXT
);
CREATE TABLE CustomLabel (
  CustomLabelID TEXT PRIMARY KEY,
  cFieldCaption TEXT,
  cFieldMask TEXT,
  cFieldName TEXT,
  cFieldType TEXT,
  cTableName TEXT,
  FieldSize TEXT,
  ListID TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  UIType TEXT
);
CREATE TABLE Deposit (
  DepositToAccountID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE DepositDetails (
  DepositDetailTransactionID TEXT,
  DepositFromAccountID TEXT,
  DepositorID TEXT,
  DepositTransactionID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE Employee (
  EmployeeID TEXT PRIMARY KEY,
  APAccountID TEXT,
  AutoApproveExpense BOOLEAN DEFAULT 0,
  AutoApproveTime BOOLEAN DEFAULT 0,
  AutoOTCheck BOOLEAN DEFAULT 0,
  BQUser INTEGER,
  CompTimeFreq TEXT,
  CurrencyID TEXT,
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
  EPFedStatus INTEGER,
  EPFedTax REAL,
  EPFuta TEXT,
  EPLocalAllow TEXT,
  EPLocalStatus INTEGER,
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
  EPStateStatus INTEGER,
  EPStatesUI TEXT,
  EPStatesWH TEXT,
  EPStateW2ID TEXT,
  ID TEXT,
  IsEmployeeGroup BOOLEAN DEFAULT 0,
  IsItemGroup BOOLEAN DEFAULT 0,
  IsSub BOOLEAN DEFAULT 0,
  LastModifiedOn DATETIME,
  LastUpdated DATETIME,
  LoginID TEXT,
  OnlineActID TEXT,
  OverheadFactor REAL,
  QBLinkID TEXT,
  ReminderFor TEXT,
  StandardDayHours REAL,
  StandardHours REAL,
  Status TEXT,
  SubmitTo TEXT,
  TermID TEXT,
  VendorType INTEGER
);
CREATE TABLE EmployeeControl (
  EmployeeControlID TEXT PRIMARY KEY,
  ActivityID TEXT,
  Billable BOOLEAN DEFAULT 0,
  ControlID TEXT,
  ControlType INTEGER,
  EmployeeID TEXT,
  ExpID TEXT,
  IsInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  ProjectID TEXT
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
  ID TEXT PRIMARY KEY,
  Delay TEXT,
  Description TEXT,
  EmployeeID TEXT,
  EndDate DATETIME,
  GID TEXT,
  HasNotification BOOLEAN DEFAULT 0,
  IsEmployeeGroup BOOLEAN DEFAULT 0,
  IsExpense BOOLEAN DEFAULT 0,
  IsItemGroup BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LineID TEXT,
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
  PRIMARY KEY (SettingName, ModuleID)
);
CREATE TABLE Expense (
  ExpID TEXT PRIMARY KEY,
  ClassID TEXT,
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
  LastUpdated DATETIME,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  Other6 TEXT,
  QBLinkID TEXT,
  Reimbursable INTEGER,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL
);
CREATE TABLE ExpenseGroup (
  XGID TEXT PRIMARY KEY,
  IncludesAll BOOLEAN DEFAULT 0,
  IsInActive BOOLEAN DEFAULT 0,
  XGNAME TEXT
);
CREATE TABLE ExpenseGroupDetail (
  XGDetailID TEXT PRIMARY KEY,
  ExpID TEXT,
  LastUpdated DATETIME,
  XGID TEXT
);
CREATE TABLE ExpenseLog (
  ELID TEXT PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  APTransactionID TEXT,
  BRID TEXT,
  ClassID TEXT,
  Classification TEXT,
  CreatedOn DATETIME,
  CurrencyID TEXT,
  CurrencyMultiplier REAL,
  DatePaid TEXT,
  ELBillable BOOLEAN DEFAULT 0,
  ELBilled TEXT,
  ELChgAmt REAL,
  ELCost REAL,
  ELCostForeign REAL,
  ELDate DATETIME,
  ELDescription TEXT,
  ELFlag1 TEXT,
  ELFlag2 TEXT,
  ELFlag3 TEXT,
  ELMarkup REAL,
  ELMemo TEXT,
  ELMemoFlag BOOLEAN DEFAULT 0,
  ELPaid INTEGER,
  ELPosted BOOLEAN DEFAULT 0,
  ELTax1 REAL,
  ELTax2 REAL,
  ELTax3 REAL,
  ELTaxFlag BOOLEAN DEFAULT 0,
  ELUnits REAL,
  ELXtra BOOLEAN DEFAULT 0,
  EmployeeID TEXT,
  ExpenseAccountID TEXT,
  ExpID TEXT,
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
  Reimbursable INTEGER,
  TransactionID TEXT,
  TransNumOld TEXT,
  VendorBillID TEXT
);
CREATE TABLE FeeSchedule (
  FSID TEXT PRIMARY KEY,
  FSName TEXT,
  LastUpdated DATETIME,
  Status TEXT
);
CREATE TABLE FeeScheduleDetail (
  FSCounter TEXT PRIMARY KEY,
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
  Reimbursable TEXT,
  Tax1_Rate REAL,
  Tax2_Rate REAL,
  Tax3_Rate REAL,
  XGID TEXT
);
CREATE TABLE FeeScheduleExp (
  FSExpID TEXT PRIMARY KEY,
  FSName TEXT,
  LastUpDated DATETIME,
  Status TEXT
);
CREATE TABLE FeeScheduleRates (
  calcActivityID TEXT,
  calcEmployeeID TEXT,
  FSID TEXT,
  PriorityNumber INTEGER,
  ProjectID TEXT
);
CREATE TABLE LinkedFiles (
  LinkedFileID TEXT PRIMARY KEY,
  Description TEXT,
  EmployeeID TEXT,
  EntryType INTEGER,
  FileURL TEXT,
  LastUpdated DATETIME,
  LinkedRecordID TEXT
);
CREATE TABLE ManInvDetail (
  ManInvDetailID TEXT PRIMARY KEY,
  ClassID TEXT,
  ExpenseAccountID TEXT,
  ExpFlag BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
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
  TransactionID TEXT
);
CREATE TABLE MessageTable (
  MessageID TEXT PRIMARY KEY,
  DeleteStatus INTEGER,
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
  ReportID TEXT,
  PRIMARY KEY (EmployeeID, ReportID)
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
  PayID TEXT PRIMARY KEY,
  APTransactionID TEXT,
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
  PayRetainer REAL
);
CREATE TABLE PaymentArchive (
  PayID TEXT PRIMARY KEY,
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
  ID TEXT PRIMARY KEY,
  Amount REAL,
  EntryType INTEGER,
  PayID TEXT,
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
  AutoApproveEL BOOLEAN DEFAULT 0,
  AutoApproveTE BOOLEAN DEFAULT 0,
  BillSchedID TEXT,
  BudgetID TEXT,
  calc_RetainerPaid TEXT,
  calc_Total_aHours REAL,
  calc_Total_bHours REAL,
  calc_TotalAmtBillable BOOLEAN DEFAULT 0,
  calc_TotalAmtBilled REAL,
  calc_TotalAmtOwed REAL,
  calc_TotalAmtPaid TEXT,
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
  ClassID TEXT,
  CliConID TEXT,
  ClientID TEXT,
  ContractExpAmount REAL,
  ContractLaborAmount REAL,
  CurrencyID TEXT,
  DefaultGroupID TEXT,
  DelayFSTriggerType INTEGER,
  DelayFSTriggerValue REAL,
  DueDate DATETIME,
  ELMemoRequired INTEGER,
  Email_Invoice BOOLEAN DEFAULT 0,
  EmployeeID TEXT,
  EstimateID TEXT,
  ExpenseAccountID TEXT,
  ExpPartofContract TEXT,
  FixedFee REAL,
  FixedFeePercentage REAL,
  FSExpID TEXT,
  FSID TEXT,
  FSID2 TEXT,
  IncomeAccountID TEXT,
  InvNum TEXT,
  InvPostFix TEXT,
  InvPrefix TEXT,
  IsPeachtreeProject BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  LiabilityAccountID TEXT,
  LinkELToInvoices TEXT,
  LinkTEToInvoices TEXT,
  MainExpenseTax REAL,
  MainServiceTax REAL,
  MaxRetainageAmt REAL,
  MessageOnInvoice TEXT,
  METNoItemTax REAL,
  MinimumRetainer REAL,
  MSTNoItemTax REAL,
  NoTax REAL,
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
  ProjectPONum INTEGER,
  ProjectServAmt REAL,
  ProjectStartDate DATETIME,
  ProjectState TEXT,
  ProjectStatementFile TEXT,
  ProjectStatementType INTEGER,
  ProjectStatus TEXT,
  ProjectStreet TEXT,
  ProjectStreet2 TEXT,
  ProjectZip TEXT,
  QBLinkID TEXT,
  RetainagePercent REAL,
  SelectionFlag BOOLEAN DEFAULT 0,
  SendInvToContact BOOLEAN DEFAULT 0,
  SeparatePhaseInvoice REAL,
  ShowACTSummary BOOLEAN DEFAULT 0,
  ShowGST BOOLEAN DEFAULT 0,
  SkipELEval BOOLEAN DEFAULT 0,
  skipTEEval BOOLEAN DEFAULT 0,
  StopatCtrlExp INTEGER,
  StopatCtrlHrs REAL,
  StopatLimit REAL,
  TEMemoRequired INTEGER,
  TermID TEXT,
  Use_ACfromBudgetOnly BOOLEAN DEFAULT 0,
  Use_ECfromBudgetOnly BOOLEAN DEFAULT 0,
  Use_EmpfromBudgetOnly BOOLEAN DEFAULT 0,
  UseBudgetComparison BOOLEAN DEFAULT 0,
  UseCustomInvNum BOOLEAN DEFAULT 0,
  UseProjectMemoOnInv BOOLEAN DEFAULT 0
);
CREATE TABLE ProjectControl (
  ProjectControlID TEXT PRIMARY KEY,
  ActivityID TEXT,
  Billable BOOLEAN DEFAULT 0,
  Classification TEXT,
  ControlID TEXT,
  ControlType INTEGER,
  EmployeeID TEXT,
  ExpID TEXT,
  LastUpdated DATETIME,
  ProjectID TEXT
);
CREATE TABLE ProjectGroup (
  PGID TEXT PRIMARY KEY,
  IncludesAll BOOLEAN DEFAULT 0,
  isInactive BOOLEAN DEFAULT 0,
  PGName TEXT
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
  JDate DATETIME,
  jType TEXT,
  LastUpdated DATETIME,
  LinkID TEXT,
  Notes TEXT,
  ProjectID TEXT,
  Status INTEGER
);
CREATE TABLE ProjectJournaltype (
  JTypeID TEXT PRIMARY KEY,
  Description TEXT,
  isInActive BOOLEAN DEFAULT 0,
  IsSystemType BOOLEAN DEFAULT 0,
  JType INTEGER,
  LastUpdated DATETIME
);
CREATE TABLE ProjectNodelevel (
  NodeLevel INTEGER,
  ProjectID TEXT
);
CREATE TABLE PTORequests (
  PTOID TEXT PRIMARY KEY,
  AdminMemo TEXT,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  CompTimeHours REAL,
  DateRequested DATETIME,
  EmployeeID TEXT,
  EndDate DATETIME,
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
  POID TEXT PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  BILLEDAMT REAL,
  BILLEDCOST REAL,
  ClientID TEXT,
  CreatedBy TEXT,
  DueDate DATETIME,
  IsInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  PODate DATETIME,
  POMemo TEXT,
  PONumber TEXT,
  ProjectID TEXT,
  ShipToAddress TEXT,
  ShipToType INTEGER,
  SubmittedBy TEXT,
  UNBILLEDAMT REAL,
  UNBILLEDCOST REAL,
  VendorID TEXT
);
CREATE TABLE PurchaseOrderDetail (
  PODetailID TEXT PRIMARY KEY,
  ClientID TEXT,
  Description TEXT,
  ItemID TEXT,
  ItemType INTEGER,
  podmemo TEXT,
  POID TEXT,
  ProjectID TEXT,
  Rate REAL,
  Units REAL
);
CREATE TABLE PurchaseOrderReceived (
  POReceiveID TEXT PRIMARY KEY,
  DateReceived DATETIME,
  LastUpdated DATETIME,
  PODetailID TEXT,
  POReceiveRef TEXT,
  PORMemo TEXT,
  UnitsReceived REAL,
  VendorBillID TEXT
);
CREATE TABLE QBPayroll (
  EmployeeID TEXT,
  LastUpdated DATETIME
);
CREATE TABLE QBProjectAccounts (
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
  Q1DateRange DATETIME,
  Q1Field TEXT,
  Q1From TEXT,
  Q1Not TEXT,
  Q1On TEXT,
  Q1To TEXT,
  Q2And TEXT,
  Q2DateRange DATETIME,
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
  RecurringID TEXT PRIMARY KEY,
  CreatedBy TEXT,
  EmployeeID TEXT,
  isInActive BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  NextInvNo TEXT,
  ProcessCounter INTEGER,
  ProjectId TEXT,
  RecurOption INTEGER,
  RecurringName TEXT,
  RecurValue REAL,
  Startdate DATETIME,
  TransactionID TEXT
);
CREATE TABLE ReportControl (
  EmployeeID TEXT,
  LastUpdated DATETIME,
  ReportID TEXT,
  PRIMARY KEY (EmployeeID, ReportID)
);
CREATE TABLE ReportList (
  ReportID TEXT PRIMARY KEY,
  Description TEXT,
  Industry TEXT,
  isSystemReport BOOLEAN DEFAULT 0,
  LastUpdated DATETIME,
  ReportFileName TEXT,
  ReportGroup TEXT,
  ReportName TEXT
);
CREATE TABLE RetainerHistory (
  ClientID TEXT,
  EmployeeID TEXT,
  InvoiceDate DATETIME,
  LastUpdated DATETIME,
  PayID TEXT,
  ProjectID TEXT,
  TransactionDate DATETIME,
  TransactionID TEXT,
  TransactionInvBillAmt REAL,
  TransactionInvNum TEXT,
  TransactionMemo TEXT
);
CREATE TABLE SecurityTable (
  EmployeeID TEXT,
  LastUpdated DATETIME,
  ModuleID INTEGER,
  Settings TEXT,
  PRIMARY KEY (EmployeeID, ModuleID)
);
CREATE TABLE TermsTable (
  TermID TEXT PRIMARY KEY,
  GraceDays INTEGER,
  LastUpdated DATETIME,
  [Name] TEXT
);
CREATE TABLE TimeEntry (
  TEID TEXT PRIMARY KEY,
  ActivityID TEXT,
  aHours REAL,
  ApprovalStatus TEXT,
  Approvedby TEXT,
  APTransactionID TEXT,
  BRID TEXT,
  ClassID TEXT,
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
  qResult TEXT,
  SBAlinkID TEXT,
  ShowMemoOnInvoice BOOLEAN DEFAULT 0,
  ShowMemoOnJournal BOOLEAN DEFAULT 0,
  StartTime TEXT,
  StopTime TEXT,
  TEBill BOOLEAN DEFAULT 0,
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
  TEXtraWork INTEGER,
  TransactionID TEXT,
  TransNumOld TEXT,
  VendorBillID TEXT,
  WUD REAL
);
CREATE TABLE TimeExpense (
  Amount REAL,
  ApprovalStatus INTEGER,
  CreatedOn DATETIME,
  DataTbl TEXT,
  EmployeeID TEXT,
  IsSub BOOLEAN DEFAULT 0,
  ProjectID TEXT,
  TEBill BOOLEAN DEFAULT 0,
  TEBillRate REAL,
  TEBillStatus TEXT,
  TECostRate REAL,
  TEDate DATETIME,
  TEFlag1 INTEGER,
  TEFlag2 INTEGER,
  TEFlag3 INTEGER,
  TEHours REAL,
  TEOT INTEGER,
  TEPosted BOOLEAN DEFAULT 0,
  TEXtraWork INTEGER,
  TransactionID TEXT,
  VendorBillID TEXT
);
CREATE TABLE ToDoTable (
  ToDoID TEXT PRIMARY KEY,
  AssignedTo TEXT,
  DateCompleted DATETIME,
  EntryType INTEGER,
  LastUpdated DATETIME,
  LinkedRecordID TEXT,
  OwnerID TEXT,
  Priority INTEGER,
  RemindOn DATETIME,
  Status TEXT,
  Subject TEXT,
  TaskNumber INTEGER
);
CREATE TABLE TransactionArchive (
  TransactionID TEXT PRIMARY KEY,
  ClientID TEXT,
  EmployeeID TEXT,
  LastUpdated DATETIME,
  PayID TEXT,
  PaymentDate DATETIME,
  PaymentMethod TEXT,
  ProjectID TEXT,
  ReferenceNum TEXT,
  TransactionInvNum TEXT,
  TransactionPayAmtApplied REAL
);
CREATE TABLE TransactionTable (
  TransactionID TEXT PRIMARY KEY,
  ApprovalStatus INTEGER,
  ApprovedBy TEXT,
  ARAccountID TEXT,
  calcAmtBilledtoDate REAL,
  calcAmtPaidtoDate REAL,
  calcExpAmtBilledtoDate REAL,
  calcExpTaxAmtBilledtoDate REAL,
  calcExtraAmountBilledToDate REAL,
  calcExtraExpAmountBilledToDate REAL,
  calcExtraExpTaxAmtBilledToDate REAL,
  calcExtraTaxAmtBilledToDate REAL,
  calcMETBilledToDate DATETIME,
  calcMSTBilledToDate DATETIME,
  calcServiceAmtBilledtoDate REAL,
  calcServiceTaxAmtBilledtoDate REAL,
  ClassID TEXT,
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
  FixedFee REAL,
  HasLinkedFiles BOOLEAN DEFAULT 0,
  IncomeAccountID TEXT,
  InvoiceDate DATETIME,
  InvRetainerAmtApplied REAL,
  InvSendStatementFlag BOOLEAN DEFAULT 0,
  IsBBF BOOLEAN DEFAULT 0,
  IsDraft BOOLEAN DEFAULT 0,
  IsLateFeeInvoice BOOLEAN DEFAULT 0,
  LastEmailedOn TEXT,
  LastPrintedOn TEXT,
  LastUpdated DATETIME,
  linkedTransactionID TEXT,
  MainExpenseTaxAmt REAL,
  MainServiceTaxAmt REAL,
  MYOBLinkID TEXT,
  Other1 TEXT,
  Other2 TEXT,
  Other3 TEXT,
  Other4 TEXT,
  Other5 TEXT,
  PayID TEXT,
  PaymentDate DATETIME,
  PaymentMethod TEXT,
  PRA TEXT,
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
  TransactionDate DATETIME,
  TransactionInvBillAmt REAL,
  TransactionInvDateFrom DATETIME,
  TransactionInvDateTo DATETIME,
  TransactionInvDiscount REAL,
  TransactionInvNum TEXT,
  TransactionInvSendBillFlag TEXT,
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
  VendorBillID TEXT PRIMARY KEY,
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
  TermID TEXT,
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
  EmpID TEXT,
  EntryType INTEGER,
  EventDate DATETIME,
  LastUpdated DATETIME,
  LinkedRecordID TEXT,
  maxoflastupdated DATETIME,
  Notes TEXT,
  SentTo TEXT,
  WorkFlowAction INTEGER,
  WorkFlowType TEXT
);
INSERT INTO Miscellaneous (VersionNum) VALUES ('16.00');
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
