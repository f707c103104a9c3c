-- Seed database (Setting/Activity.cdb) that a new data file imports its default activities, currencies, account types, security templates and report list from.
CREATE TABLE ActivityBank (Code TEXT COLLATE NOCASE, Sub TEXT COLLATE NOCASE, ActivityDescription TEXT COLLATE NOCASE, Billable YESNO DEFAULT 0, PRIMARY KEY (Code, Sub));
CREATE TABLE ChartOfAccounts (AccountTypeID INT PRIMARY KEY, AccountTypeName TEXT COLLATE NOCASE);
CREATE TABLE CurrencyBank (Country TEXT COLLATE NOCASE PRIMARY KEY, CurrentMultiplier DOUBLE DEFAULT 0, CurrencySymbol TEXT COLLATE NOCASE, DecimalChar TEXT COLLATE NOCASE, SeparatorChar TEXT COLLATE NOCASE);
CREATE TABLE EmpSecurityTemplate (ModuleID INT DEFAULT 0, SettingName TEXT COLLATE NOCASE, Settings TEXT COLLATE NOCASE, PRIMARY KEY (ModuleID, SettingName));
CREATE TABLE ReportList (ReportID TEXT COLLATE NOCASE PRIMARY KEY, isSystemReport YESNO DEFAULT 0, LastUpdated DATETIME, ReportFileName TEXT COLLATE NOCASE, ReportGroup TEXT COLLATE NOCASE, ReportName TEXT COLLATE NOCASE);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'COMP', 'Comp Time', 0);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'HOL', 'Holiday', 0);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'SICK', 'Sick Leave', 0);
INSERT INTO ActivityBank (Code, Sub, ActivityDescription, Billable) VALUES ('GEN', 'VAC', 'Vacation', 0);
INSERT INTO ChartOfAccounts (AccountTypeID, AccountTypeName) VALUES (0, 'Bank');
INSERT INTO ChartOfAccounts (AccountTypeID, AccountTypeName) VALUES (1, 'Accounts Receivable');
INSERT INTO ChartOfAccounts (AccountTypeID, AccountTypeName) VALUES (2, 'Income');
INSERT INTO ChartOfAccounts (AccountTypeID, AccountTypeName) VALUES (3, 'Expense');
INSERT INTO CurrencyBank (Country, CurrentMultiplier, CurrencySymbol, DecimalChar, SeparatorChar) VALUES ('United States', 1, '$', '.', ',');
INSERT INTO ReportList (ReportID, isSystemReport, ReportFileName, ReportGroup, ReportName) VALUES ('1', -1, 'Fixed Invoices\Fixed Invoice.rpc', 'Invoices', 'Fixed Invoice');
