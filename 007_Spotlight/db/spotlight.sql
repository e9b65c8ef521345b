-- Spotlight's database on MariaDB, the replacement for the SQL Server the code was written for.
-- scripts/servers.sh loads it as root on every start, so it is re-runnable: it drops and recreates
-- only the database spotlight and its login spot. The server runs with sql_mode MSSQL (brackets),
-- lower_case_table_names=1 and utf8mb4_general_ci, so the given SQL runs as written.
-- Layout: 1 database and login, 2 SQL Server compatibility objects, 3 tables, 4 lookup tables,
-- 5 rows for the test login, 6 procedures, 7 the QuotaII connector, 8 lookup mappings, table
-- editor, log events, XMLife and security, 9 documents, notes, duplicate/archive, leads and
-- activities. Sections 8 and 9 hold their tables and rows, then their procedures between
-- DELIMITER // and DELIMITER ;, each declaring its parameters in the order the callers pass them.

-- ==== 1. Database and login ======================================================================
DROP DATABASE IF EXISTS spotlight;
CREATE DATABASE spotlight;
DROP USER IF EXISTS spot;
CREATE USER spot IDENTIFIED BY 'spotpass';
GRANT SELECT, INSERT, UPDATE, DELETE, EXECUTE ON spotlight.* TO spot;
USE spotlight;

-- ==== 2. SQL Server compatibility objects ========================================================
-- SUSER_SNAME(): the login name of the session. sysobjects/syscolumns (ids pair tables with their
-- columns) and sysusers (the database's users) answer the given SQL's catalogue probes; names
-- compare without case, as on SQL Server.
CREATE FUNCTION SUser_SName() RETURNS VARCHAR(128) RETURN SUBSTRING_INDEX(SESSION_USER(), '@', 1);
CREATE VIEW sysobjects AS SELECT TABLE_NAME AS name, CRC32(LOWER(TABLE_NAME)) AS id
    FROM information_schema.TABLES WHERE TABLE_SCHEMA = 'spotlight';
CREATE VIEW syscolumns AS SELECT COLUMN_NAME AS name, CRC32(LOWER(TABLE_NAME)) AS id
    FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = 'spotlight';
CREATE VIEW sysusers AS SELECT DISTINCT CONVERT(User USING utf8mb4) COLLATE utf8mb4_general_ci AS name
    FROM mysql.db WHERE Db = 'spotlight';
-- sp_helplogins: the server's logins matching a LIKE pattern (all of them for NULL).
CREATE PROCEDURE sp_helplogins(LoginNamePattern VARCHAR(255))
    SELECT DISTINCT User AS LoginName FROM mysql.user WHERE User <> ''
    AND (LoginNamePattern IS NULL OR CONVERT(User USING utf8mb4) COLLATE utf8mb4_general_ci LIKE LoginNamePattern) ORDER BY User;

-- ==== 3. Tables ==================================================================================
-- Keys are GUIDs as text (CHAR(36)); flags are BIT(1), which come back as Boolean.
CREATE TABLE T_Client (
    CLID CHAR(36) NOT NULL PRIMARY KEY, Name VARCHAR(50), DisplayName VARCHAR(255), RefNum VARCHAR(50),
    RecordType_ID INT, ClientType_ID INT, fCompany BIT(1) DEFAULT 0, fDelete BIT(1) DEFAULT 0,
    fPrimaryRecord BIT(1) DEFAULT 0, ClientCode VARCHAR(50), fCommRecipient BIT(1) DEFAULT 0,
    UserGroup_CLID CHAR(36), ClientCurrency VARCHAR(3), WebEnabled BIT(1) DEFAULT 0, Rem_CLID VARCHAR(20));
CREATE TABLE T_Contact (
    CLID CHAR(36) NOT NULL PRIMARY KEY, Initials VARCHAR(6), First1 VARCHAR(25), First2 VARCHAR(25),
    First3 VARCHAR(25), KnownAs VARCHAR(30), MaidenName VARCHAR(30), DOB DATETIME, ID VARCHAR(20),
    SexType_ID INT, Language_ID INT, ReportName VARCHAR(50), PreferredMail_ID INT, Salutation VARCHAR(100),
    Nationality_ID INT, Religion_ID INT, SmokerType_ID INT, SmokerDateStopped DATETIME, TobaccoType_ID INT,
    TobaccoCount INT, Title_ID INT, RetAge TINYINT UNSIGNED, LastContact DATETIME, NextContact DATETIME,
    ReviewDate DATETIME, ReasonContact TEXT, ReasonReview TEXT, LastUpdateDate DATETIME, LeadSource_ID INT,
    Race_ID INT, TelephoneBanking BIT(1) DEFAULT 0, InternetBanking BIT(1) DEFAULT 0,
    OffshoreBanking BIT(1) DEFAULT 0, Avocation1 VARCHAR(100), Avocation2 VARCHAR(100),
    Avocation3 VARCHAR(100), Avocation4 VARCHAR(100), Married BIT(1) DEFAULT 0, Marital_ID INT,
    WeddingDate DATETIME, Separated BIT(1) DEFAULT 0, VerifedHomeAffairsIDError DATETIME);
CREATE TABLE T_ClientCo (
    CLID CHAR(36) NOT NULL PRIMARY KEY, CoYrs TINYINT UNSIGNED, Division VARCHAR(50), Department VARCHAR(50),
    Pos_ID VARCHAR(50), Training VARCHAR(50), Grade VARCHAR(10), SalaryRev DATETIME, TaxNo VARCHAR(20),
    TaxOffice VARCHAR(30), Occupation VARCHAR(100), Education_ID INT, fStateEmployee BIT(1) DEFAULT 0,
    WorkgroupNo VARCHAR(50), MarketSegment_ID INT, WorksiteName VARCHAR(50), Suburb VARCHAR(50),
    NicheDescription VARCHAR(50));
CREATE TABLE T_CO (
    CLID CHAR(36) NOT NULL PRIMARY KEY, Established DATETIME, CoType_ID INT, TradeName VARCHAR(50),
    RegistrationNo VARCHAR(50), VatNo VARCHAR(25), Nature TEXT, AssociateCo VARCHAR(50), CloseRet INT,
    AbbrevName VARCHAR(25), Competitor TEXT, FYE VARCHAR(6), Payroll DECIMAL(19,4), Employees INT,
    TradeUnion INT);
CREATE TABLE T_UsersGroups (
    UserGroup_CLID CHAR(36) NOT NULL PRIMARY KEY, Parent_CLID CHAR(36), IsUser BIT(1) DEFAULT 0,
    LoginName VARCHAR(128), CreationDate DATETIME, LastContractNo VARCHAR(50), BrokerNo VARCHAR(50),
    BrokerStatus VARCHAR(50), CommencementDate DATETIME, TerminationDate DATETIME,
    TerminationReason VARCHAR(255), DisplayName VARCHAR(255), UserGroupType_ID INT,
    CommissionPerc DECIMAL(9,4), TrailCommissionPerc DECIMAL(9,4), LapsePercent DECIMAL(9,4),
    MainFrameLogin VARCHAR(50), userrate DECIMAL(19,4), MileageRate DECIMAL(19,4));
-- Values per record type that cs3_GetMasterData reads by column name.
CREATE TABLE T_MasterData (RecordType_ID INT NOT NULL PRIMARY KEY, ClientType_ID INT, ClientCurrency VARCHAR(3));
-- Both directions of a relationship are rows: CLID relates to Related_CLID as Relationship_ID.
CREATE TABLE T_ClientRelationship (
    ClientRelationship_ID INT AUTO_INCREMENT PRIMARY KEY, CLID CHAR(36) NOT NULL,
    Related_CLID CHAR(36) NOT NULL, Relationship_ID INT NOT NULL);
CREATE TABLE T_ClientDefaults (CLID CHAR(36) NOT NULL PRIMARY KEY, RiskPreference_ID INT);
-- Assumptions: rows with CLID NULL are the global set that a new client gets a copy of; PlanType
-- NULL holds the general ones, 0 to 6 those of each plan type.
CREATE TABLE T_ClientAssumptions (
    ClientAssumption_ID INT AUTO_INCREMENT PRIMARY KEY, CLID CHAR(36), PlanType TINYINT,
    AssumptionType VARCHAR(50) NOT NULL, Value DECIMAL(19,4));
CREATE TABLE T_Address (
    Address_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, AddType_ID INT, szLine_1 VARCHAR(30),
    szLine_2 VARCHAR(30), szLine_3 VARCHAR(30), szSuburb VARCHAR(25), szPostalCode VARCHAR(25),
    fMailMerge BIT(1) DEFAULT 0, OccupationDate DATETIME, Country_ID VARCHAR(36), State VARCHAR(255));
CREATE TABLE T_ClientPhone (
    ClientPhone_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, PhoneType_ID INT,
    szPhoneCode VARCHAR(30), szPhoneNo VARCHAR(100), szExt VARCHAR(30), Country_ID VARCHAR(36));
CREATE TABLE T_PhoneLog (
    PhoneLog_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, Activity_ID VARCHAR(36),
    LogType_ID TINYINT, User_ID VARCHAR(36), dtDate DATETIME, Phone VARCHAR(100), Duration DATETIME,
    Subject VARCHAR(255), Note TEXT, Result VARCHAR(255), DataChanged BIT(1) DEFAULT 0, LeadStatus_ID INT);
CREATE TABLE T_Bank (
    PKBank_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, Bank_ID INT, Branch VARCHAR(30),
    BranchCode VARCHAR(20), AccountNo VARCHAR(20), Type VARCHAR(30), Description TEXT,
    SubProductCode VARCHAR(50), Balance DECIMAL(19,4), AvailBalance DECIMAL(19,4), ODLimit DECIMAL(19,4),
    MinBalance DECIMAL(19,4), AccruedIntrest DECIMAL(19,4), DRIntrestRate DECIMAL(19,4),
    CRIntrestRate DECIMAL(19,4), CardType_ID INT, MinPayDue DECIMAL(19,4), ExtCRBalance DECIMAL(19,4),
    AvailExtCR DECIMAL(19,4), PayDueDate DATETIME, PaymentType_ID VARCHAR(36));
-- Third-party (OLife) codes for rows of local lookup tables; a local table TL_Name keys the row by
-- NameGUID_ID.
CREATE TABLE LUM_LookupMapping (
    Lookup_ID INT AUTO_INCREMENT PRIMARY KEY, ThirdParty VARCHAR(50), ThirdPartyLookupTable VARCHAR(50),
    ThirdPartyLookupID VARCHAR(50), ThirdPartyLookupDescription VARCHAR(100), LocalLookupTable VARCHAR(50),
    LocalLookupTableGUID VARCHAR(50));

-- ==== 4. Lookup tables (LookUp.GetLookup): key, F0 the text ======================================
CREATE TABLE TL_AssetTransactionType (TransactionType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_AssetTransactionType VALUES (1, 'Purchase'), (2, 'Sale');
CREATE TABLE TL_AssetType (AssetType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_AssetType VALUES (1, 'Property'), (2, 'Shares'), (3, 'Cash');
CREATE TABLE TL_Sector (Sector_ID VARCHAR(10) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Sector VALUES ('BNK', 'Banks'), ('MIN', 'Mining');
CREATE TABLE TL_MajorSector (MajorSector_ID VARCHAR(10) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_MajorSector VALUES ('FIN', 'Financials'), ('RES', 'Resources');
CREATE TABLE TL_Currency (CurrencyCode CHAR(3) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Currency VALUES ('ZAR', 'South African rand'), ('GBP', 'Pound sterling'), ('USD', 'US dollar');
CREATE TABLE TL_AccountStatus (AccountStatus_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_AccountStatus VALUES (1, 'Open'), (2, 'Closed');
CREATE TABLE TL_TermType (TermType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_TermType VALUES (1, 'Short term'), (2, 'Long term');
CREATE TABLE TL_CardType (CardType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_CardType VALUES (1, 'Visa'), (2, 'MasterCard');
CREATE TABLE TL_PhoneType (PhoneType_ID INT PRIMARY KEY, PhoneTypeGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_PhoneType VALUES (1, 'b1000000-0000-4000-8000-000000000001', 'E-mail'),
    (2, 'b1000000-0000-4000-8000-000000000002', 'Home'), (3, 'b1000000-0000-4000-8000-000000000003', 'Work'),
    (4, 'b1000000-0000-4000-8000-000000000004', 'Mobile');
CREATE TABLE TL_TobaccoType (TobaccoType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_TobaccoType VALUES (1, 'Cigarettes'), (2, 'Cigars'), (3, 'Pipe');
CREATE TABLE TL_Occ (Occ_ID CHAR(36) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Occ VALUES ('b2000000-0000-4000-8000-000000000001', 'Accountant'), ('b2000000-0000-4000-8000-000000000002', 'Teacher');
CREATE TABLE T_Instrument (Instrument_ID CHAR(36) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO T_Instrument VALUES ('b3000000-0000-4000-8000-000000000001', 'Unit trust'), ('b3000000-0000-4000-8000-000000000002', 'Endowment');
CREATE TABLE TL_NotesType (NotesType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_NotesType VALUES (1, 'General'), (2, 'Meeting');
CREATE TABLE TL_DocType (DocumentType_ID CHAR(36) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_DocType VALUES ('b4000000-0000-4000-8000-000000000001', 'Letter'), ('b4000000-0000-4000-8000-000000000002', 'Contract');
CREATE TABLE TL_Race (Race_ID INT PRIMARY KEY, RaceGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_Race VALUES (1, 'b5000000-0000-4000-8000-000000000001', 'Not stated'), (2, 'b5000000-0000-4000-8000-000000000002', 'Other');
CREATE TABLE TL_PreferredMail (PreferredMail_Id INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_PreferredMail VALUES (1, 'Post'), (2, 'E-mail');
CREATE TABLE TL_Marital (Marital_ID INT PRIMARY KEY, MaritalGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_Marital VALUES (1, 'b6000000-0000-4000-8000-000000000001', 'Single'),
    (2, 'b6000000-0000-4000-8000-000000000002', 'Married'), (3, 'b6000000-0000-4000-8000-000000000003', 'Divorced');
CREATE TABLE TL_Religion (Religion_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Religion VALUES (1, 'Not stated'), (2, 'Other');
CREATE TABLE TL_Institution (Institution_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Institution VALUES (1, 'Life office'), (2, 'Asset manager');
CREATE TABLE TL_ContribFreq (ContribFreq_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_ContribFreq VALUES (1, 'Monthly'), (2, 'Quarterly'), (3, 'Annually');
CREATE TABLE TL_Bank (Bank_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Bank VALUES (1, 'First Bank'), (2, 'Second Bank');
CREATE TABLE TL_PolicyStatus (PolicyStatus_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_PolicyStatus VALUES (1, 'In force'), (2, 'Lapsed');
CREATE TABLE TL_CommissionType (CommissionType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_CommissionType VALUES (1, 'Initial'), (2, 'Trail');
CREATE TABLE TL_BudgetType (BudgetType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_BudgetType VALUES (1, 'Income'), (2, 'Expense');
CREATE TABLE TL_PersonalityType (PersonalityType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_PersonalityType VALUES (1, 'Analytical'), (2, 'Driver');
CREATE TABLE TL_SexType (SexType_ID INT PRIMARY KEY, SexTypeGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_SexType VALUES (1, 'b7000000-0000-4000-8000-000000000001', 'Male'), (2, 'b7000000-0000-4000-8000-000000000002', 'Female');
CREATE TABLE TL_LeadSource (LeadSource_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_LeadSource VALUES (1, 'Referral'), (2, 'Advertisement');
CREATE TABLE TL_Title (Title_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Title VALUES (1, 'Mr'), (2, 'Mrs'), (3, 'Ms'), (4, 'Dr');
CREATE TABLE TL_ActivityType (ActivityType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_ActivityType VALUES (1, 'Call'), (2, 'Meeting');
CREATE TABLE TL_SmokerType (SmokerType_ID INT PRIMARY KEY, SmokerTypeGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_SmokerType VALUES (1, 'b8000000-0000-4000-8000-000000000001', 'Non-smoker'), (2, 'b8000000-0000-4000-8000-000000000002', 'Smoker');
CREATE TABLE TL_Nationality (Nationality_ID INT PRIMARY KEY, NationalityGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_Nationality VALUES (1, 'b9000000-0000-4000-8000-000000000001', 'South African'), (2, 'b9000000-0000-4000-8000-000000000002', 'British');
CREATE TABLE TL_Language (Language_ID INT PRIMARY KEY, LanguageGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_Language VALUES (1, 'ba000000-0000-4000-8000-000000000001', 'English'), (2, 'ba000000-0000-4000-8000-000000000002', 'Afrikaans');
CREATE TABLE TL_BenefitType (BenefitType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_BenefitType VALUES (1, 'Death'), (2, 'Disability');
CREATE TABLE TL_BankAccountTypes (BankAccountType_ID CHAR(36) PRIMARY KEY, F0 VARCHAR(100), Rem_BankAccountType_ID VARCHAR(20));
INSERT INTO TL_BankAccountTypes VALUES ('bb000000-0000-4000-8000-000000000001', 'Cheque', 'CHQ'), ('bb000000-0000-4000-8000-000000000002', 'Savings', 'SAV');
CREATE TABLE TL_AddType (AddType_ID INT PRIMARY KEY, AddTypeGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_AddType VALUES (1, 'bc000000-0000-4000-8000-000000000001', 'Residential'),
    (2, 'bc000000-0000-4000-8000-000000000002', 'Postal'), (3, 'bc000000-0000-4000-8000-000000000003', 'Business');
CREATE TABLE TL_ClientType (ClientType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_ClientType VALUES (1, 'CLIENT'), (2, 'PROSPECT');
CREATE TABLE TL_RecordType (RecordType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_RecordType VALUES (1, 'Client'), (7, 'Practice'), (11, 'Archive'), (15, 'User'), (16, 'Group');
CREATE TABLE TL_UserDefCat (UserDefCat VARCHAR(50) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_UserDefCat VALUES ('A', 'Category A'), ('B', 'Category B');
CREATE TABLE TL_CoType (CoType_ID INT PRIMARY KEY, CoTypeGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_CoType VALUES (1, 'bd000000-0000-4000-8000-000000000001', 'Private company'),
    (2, 'bd000000-0000-4000-8000-000000000002', 'Close corporation'), (3, 'bd000000-0000-4000-8000-000000000003', 'Trust');
CREATE TABLE TL_Pos (Pos_ID CHAR(36) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Pos VALUES ('be000000-0000-4000-8000-000000000001', 'Manager'), ('be000000-0000-4000-8000-000000000002', 'Clerk');
CREATE TABLE TL_Country (Country_ID CHAR(36) PRIMARY KEY, TelephoneCode VARCHAR(10), F0 VARCHAR(100));
INSERT INTO TL_Country VALUES ('bf000000-0000-4000-8000-000000000001', '27', 'South Africa'),
    ('bf000000-0000-4000-8000-000000000002', '44', 'United Kingdom');
CREATE TABLE TL_PaymentType (PaymentType_ID CHAR(36) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_PaymentType VALUES ('c1000000-0000-4000-8000-000000000001', 'Debit order'), ('c1000000-0000-4000-8000-000000000002', 'Cash');
CREATE TABLE TL_CoverType (CoverType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_CoverType VALUES (1, 'Life'), (2, 'Dread disease');
CREATE TABLE TL_AnnuitySource (AnnuitySource_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_AnnuitySource VALUES (1, 'Pension fund'), (2, 'Retirement annuity');
CREATE TABLE LD_LType (LEAD_TYP_CD VARCHAR(2) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO LD_LType VALUES ('1', 'Maturity'), ('2', 'Claim');
CREATE TABLE LD_LStatus (ACTIVITY_CD VARCHAR(2) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO LD_LStatus VALUES ('1', 'Open'), ('2', 'Completed');
CREATE TABLE LD_LBusinessUnit (BUS_UNT_CD VARCHAR(2) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO LD_LBusinessUnit VALUES ('1', 'Retail'), ('2', 'Corporate');
CREATE TABLE LD_LNewBusinessUnit (NUB_BUS_UNT_CD VARCHAR(2) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO LD_LNewBusinessUnit VALUES ('1', 'Retail'), ('2', 'Corporate');
CREATE TABLE LD_LNewBusinessType (NUB_TYP_CD VARCHAR(2) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO LD_LNewBusinessType VALUES ('1', 'New'), ('2', 'Replacement');
CREATE TABLE LD_LPolicyType (POL_TYP_CD VARCHAR(2) PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO LD_LPolicyType VALUES ('1', 'Life'), ('2', 'Investment');
CREATE TABLE TL_RiskPreference (RiskPreference_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_RiskPreference VALUES (1, 'Conservative'), (2, 'Moderate'), (3, 'Aggressive');
CREATE TABLE TL_Education (Education_ID INT PRIMARY KEY, EducationGUID_ID CHAR(36), F0 VARCHAR(100));
INSERT INTO TL_Education VALUES (1, 'c2000000-0000-4000-8000-000000000001', 'School'), (2, 'c2000000-0000-4000-8000-000000000002', 'Degree');
CREATE TABLE TL_Avocations (Avocation_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_Avocations VALUES (1, 'Diving'), (2, 'Flying');
-- Relationship types pair up, odd with the even one above it (Client.GetSecondRelationship).
CREATE TABLE TL_RelationshipType (RelationshipType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_RelationshipType VALUES (1, 'Spouse of'), (2, 'Spouse of'), (3, 'Parent of'), (4, 'Child of');
CREATE TABLE TL_LogEventType (LogEventType_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_LogEventType VALUES (1, 'Login'), (2, 'Logout');
CREATE TABLE TL_FeeYear (FeeYear_ID INT PRIMARY KEY, F0 VARCHAR(100));
INSERT INTO TL_FeeYear VALUES (1, '2023'), (2, '2024');
INSERT INTO LUM_LookupMapping (ThirdParty, ThirdPartyLookupTable, ThirdPartyLookupID, ThirdPartyLookupDescription, LocalLookupTable, LocalLookupTableGUID) VALUES
    ('OLife', 'Gender Type', '1', 'Male', 'TL_SexType', 'b7000000-0000-4000-8000-000000000001'),
    ('OLife', 'Gender Type', '2', 'Female', 'TL_SexType', 'b7000000-0000-4000-8000-000000000002'),
    ('OLife', 'Marital Status', '1', 'Married', 'TL_Marital', 'b6000000-0000-4000-8000-000000000002'),
    ('OLife', 'Marital Status', '2', 'Single', 'TL_Marital', 'b6000000-0000-4000-8000-000000000001'),
    ('OLife', 'Nation', '27', 'South Africa', 'TL_Nationality', 'b9000000-0000-4000-8000-000000000001'),
    ('OLife', 'Client Languages', '1', 'English', 'TL_Language', 'ba000000-0000-4000-8000-000000000001'),
    ('OLife', 'Educational Level', '5', 'Degree', 'TL_Education', 'c2000000-0000-4000-8000-000000000002'),
    ('OLife', 'Ethnic Type', '0', 'Unknown', 'TL_Race', 'b5000000-0000-4000-8000-000000000001'),
    ('OLife', 'Smoker Status', '1', 'Never smoked', 'TL_SmokerType', 'b8000000-0000-4000-8000-000000000001'),
    ('OLife', 'Organization Form', '2', 'Private company', 'TL_CoType', 'bd000000-0000-4000-8000-000000000001'),
    ('OLife', 'Address Type', '1', 'Residence', 'TL_AddType', 'bc000000-0000-4000-8000-000000000001'),
    ('OLife', 'Address Type', '2', 'Mailing', 'TL_AddType', 'bc000000-0000-4000-8000-000000000002'),
    ('OLife', 'Email Type', '1', 'Business', 'TL_PhoneType', 'b1000000-0000-4000-8000-000000000001'),
    ('OLife', 'Phone Type', '1', 'Home', 'TL_PhoneType', 'b1000000-0000-4000-8000-000000000002'),
    ('OLife', 'Phone Type', '12', 'Mobile', 'TL_PhoneType', 'b1000000-0000-4000-8000-000000000004'),
    ('OLife', 'Bank Account Type', '1', 'Checking', 'TL_BankAccountTypes', 'bb000000-0000-4000-8000-000000000001'),
    ('Olife', 'NicheMarket', '3', 'Public sector', NULL, NULL),
    ('Olife', 'MarketSegment', '2', 'Middle market', NULL, NULL);

-- ==== 5. The test login: user spot in group Head Office ==========================================
INSERT INTO T_UsersGroups (UserGroup_CLID, Parent_CLID, IsUser, LoginName, CreationDate, BrokerNo, DisplayName, UserGroupType_ID, MainFrameLogin) VALUES
    ('a0000000-0000-4000-8000-000000000001', NULL, 0, NULL, '2024-01-01', NULL, 'Head Office', 2, NULL),
    ('a0000000-0000-4000-8000-000000000002', 'a0000000-0000-4000-8000-000000000001', 1, 'spot', '2024-01-01', 'B001', 'Sam Spot', 1, 'SPOT01');
INSERT INTO T_Client (CLID, Name, DisplayName, RecordType_ID, UserGroup_CLID) VALUES
    ('a0000000-0000-4000-8000-000000000001', 'Head Office', 'Head Office', 16, 'a0000000-0000-4000-8000-000000000001'),
    ('a0000000-0000-4000-8000-000000000002', 'Spot', 'Sam Spot', 15, 'a0000000-0000-4000-8000-000000000001');
INSERT INTO T_Contact (CLID, First1, ReportName) VALUES
    ('a0000000-0000-4000-8000-000000000001', NULL, 'Head Office'), ('a0000000-0000-4000-8000-000000000002', 'Sam', 'Sam Spot');
INSERT INTO T_MasterData VALUES (1, 1, 'ZAR'), (2, 2, 'GBP');
INSERT INTO T_ClientAssumptions (CLID, PlanType, AssumptionType, Value) VALUES
    (NULL, NULL, 'Inflation', 6), (NULL, NULL, 'RetirementAge', 65), (NULL, 0, 'Growth', 10), (NULL, 1, 'Growth', 9),
    (NULL, 2, 'Growth', 8), (NULL, 3, 'Growth', 8), (NULL, 4, 'Growth', 7), (NULL, 5, 'Growth', 6), (NULL, 6, 'Growth', 5);

-- ==== 6. Procedures ==============================================================================
-- Inside a procedure a parameter hides a column of the same name, so such columns are qualified.
-- Inserts SELECT the new key; updates and deletes must touch a row, as UpdateData counts rows.
DELIMITER //

-- SQLFunctions.GetMasterFieldValue sends EXEC cs3_GetMasterData 'Column', 'RecordType'; the
-- value is bound as a parameter.
CREATE PROCEDURE cs3_GetMasterData(FieldType VARCHAR(255), RecordType VARCHAR(255))
BEGIN
    SET @cs3_Sql = CONCAT('SELECT `', REPLACE(FieldType, '`', '``'), '` FROM T_MasterData WHERE RecordType_ID = ?');
    PREPARE cs3_Stmt FROM @cs3_Sql;
    EXECUTE cs3_Stmt USING RecordType;
    DEALLOCATE PREPARE cs3_Stmt;
END //

-- Find and list clients. NULL filters are left out; a NULL group is the login's group.
CREATE PROCEDURE cs4_GetSpecifiedClients(RecordTypes VARCHAR(255), Include BOOLEAN, GroupID VARCHAR(255),
    CLID VARCHAR(255), DisplayName VARCHAR(255), RefNumber VARCHAR(50), ClientCode VARCHAR(50))
    SELECT c.Name, c.DisplayName, c.RefNum AS ReferenceNumber, c.RecordType_ID AS RecordType,
        c.ClientType_ID AS ClientType, t.F0 AS ClientTypeDesc, c.fCompany, c.fDelete, c.fPrimaryRecord,
        c.ClientCode, c.fCommRecipient, c.UserGroup_CLID, c.ClientCurrency, c.WebEnabled, c.CLID, c.Rem_CLID
    FROM T_Client c LEFT JOIN TL_ClientType t ON c.ClientType_ID = t.ClientType_ID
    WHERE c.fDelete <> 1
        AND c.UserGroup_CLID = COALESCE(GroupID, (SELECT Parent_CLID FROM T_UsersGroups WHERE LoginName = SUser_SName()))
        AND (RecordTypes IS NULL OR (INSTR(RecordTypes, CONCAT('~', c.RecordType_ID, '~')) > 0) = (Include <> 0))
        AND (CLID IS NULL OR c.CLID = CLID)
        AND (DisplayName IS NULL OR c.DisplayName LIKE CONCAT('%', DisplayName, '%'))
        AND (RefNumber IS NULL OR c.RefNum LIKE RefNumber) AND (ClientCode IS NULL OR c.ClientCode LIKE ClientCode)
    ORDER BY c.Name //
-- Navigation (Client.HierarchyClients): the clients of a user group and of the groups below it,
-- with the columns of Client.GetClients.
CREATE PROCEDURE cs4_ClientFilter(prmUserGroup_CLID VARCHAR(50))
    WITH RECURSIVE g (UserGroup_CLID) AS (SELECT prmUserGroup_CLID
        UNION SELECT u.UserGroup_CLID FROM T_UsersGroups u INNER JOIN g ON u.Parent_CLID = g.UserGroup_CLID)
    SELECT c.Name, c.DisplayName, c.RefNum AS ReferenceNumber, c.RecordType_ID AS RecordType,
        c.ClientType_ID AS ClientType, t.F0 AS ClientTypeDesc, c.fCompany, c.fDelete, c.fPrimaryRecord,
        c.ClientCode, c.fCommRecipient, c.UserGroup_CLID, c.ClientCurrency, c.WebEnabled, c.CLID, c.Rem_CLID, u.IsUser
    FROM T_Client c LEFT JOIN TL_ClientType t ON c.ClientType_ID = t.ClientType_ID
        LEFT JOIN T_UsersGroups u ON c.CLID = u.UserGroup_CLID
    WHERE c.fDelete <> 1 AND NOT c.RecordType_ID IN (7, 15, 16) AND c.UserGroup_CLID IN (SELECT UserGroup_CLID FROM g)
    ORDER BY c.Name //
CREATE PROCEDURE cs4_SearchIndividual(UserGroupCLID VARCHAR(255), FirstName VARCHAR(255), Surname VARCHAR(255),
    DOBStart DATETIME, DOBEnd DATETIME)
    SELECT c.*, k.First1, k.Initials, k.DOB FROM T_Client c INNER JOIN T_Contact k ON c.CLID = k.CLID
    WHERE c.fCompany = 0 AND c.fDelete <> 1 AND NOT c.RecordType_ID IN (7, 15, 16) AND c.UserGroup_CLID = UserGroupCLID
        AND (FirstName IS NULL OR k.First1 LIKE CONCAT(FirstName, '%'))
        AND (Surname IS NULL OR c.Name LIKE CONCAT(Surname, '%'))
        AND (DOBStart IS NULL OR k.DOB >= DOBStart) AND (DOBEnd IS NULL OR k.DOB < DOBEnd + INTERVAL 1 DAY)
    ORDER BY c.Name, k.First1 //
CREATE PROCEDURE cs4_SearchCompany(UserGroupCLID VARCHAR(255), Name VARCHAR(255))
    SELECT c.* FROM T_Client c
    WHERE c.fCompany = 1 AND c.fDelete <> 1 AND c.UserGroup_CLID = UserGroupCLID
        AND (Name IS NULL OR c.Name LIKE CONCAT(Name, '%'))
    ORDER BY c.Name //

-- Maintain individuals and companies. A given key is used; without one a GUID is made.
CREATE PROCEDURE cs4_ValidateUsergroupCLID(Usergroup_CLID VARCHAR(255))
    SELECT UserGroup_CLID FROM T_UsersGroups WHERE T_UsersGroups.UserGroup_CLID = Usergroup_CLID //
CREATE PROCEDURE cs4_InsertIndividual(CLID VARCHAR(50), Surname VARCHAR(50), Initials VARCHAR(6), First1 VARCHAR(25),
    KnownAs VARCHAR(30), Title INT, Gender INT, Language INT, PrefferedMail INT, DateOfBirth DATETIME,
    RetirementAge TINYINT UNSIGNED, RecordType INT, ClientType INT, PrimaryRecord BOOLEAN, UserGroupCLID VARCHAR(255),
    First2 VARCHAR(25), First3 VARCHAR(25), MaidenName VARCHAR(30), ReferenceNumber VARCHAR(50), ClientCode VARCHAR(50),
    CommRecipient BOOLEAN, ClientCurrency VARCHAR(3), IDDocumentNumber VARCHAR(20), ReportName VARCHAR(50),
    Salutation VARCHAR(100), SmokerType INT, SmokerDateStopped DATETIME, TobaccoType_ID INT, TobaccoCount INT,
    LastContact DATETIME, NextContact DATETIME, ReviewDate DATETIME, ReasonContact TEXT, ReasonReview TEXT,
    LastUpdateDate DATETIME, Nationality INT, Religion INT, LeadSource_ID INT, Race_ID INT, TelephoneBanking BOOLEAN,
    InternetBanking BOOLEAN, OffshoreBanking BOOLEAN, Rem_CLID VARCHAR(20), VerHmAffIDErr DATETIME)
BEGIN
    DECLARE NewCLID CHAR(36) DEFAULT COALESCE(NULLIF(CLID, ''), UUID());
    INSERT INTO T_Client (CLID, Name, DisplayName, RefNum, RecordType_ID, ClientType_ID, fCompany, fPrimaryRecord,
        ClientCode, fCommRecipient, UserGroup_CLID, ClientCurrency, Rem_CLID)
    VALUES (NewCLID, Surname, CONCAT_WS(' ', First1, Surname), ReferenceNumber, RecordType, ClientType, 0, PrimaryRecord,
        ClientCode, CommRecipient, UserGroupCLID, ClientCurrency, Rem_CLID);
    INSERT INTO T_Contact (CLID, Initials, First1, First2, First3, KnownAs, MaidenName, DOB, ID, SexType_ID, Language_ID,
        ReportName, PreferredMail_ID, Salutation, Nationality_ID, Religion_ID, SmokerType_ID, SmokerDateStopped,
        TobaccoType_ID, TobaccoCount, Title_ID, RetAge, LastContact, NextContact, ReviewDate, ReasonContact, ReasonReview,
        LastUpdateDate, LeadSource_ID, Race_ID, TelephoneBanking, InternetBanking, OffshoreBanking, VerifedHomeAffairsIDError)
    VALUES (NewCLID, Initials, First1, First2, First3, KnownAs, MaidenName, DateOfBirth, IDDocumentNumber, Gender, Language,
        ReportName, PrefferedMail, Salutation, Nationality, Religion, SmokerType, SmokerDateStopped, TobaccoType_ID,
        TobaccoCount, Title, RetirementAge, LastContact, NextContact, ReviewDate, ReasonContact, ReasonReview, NOW(),
        LeadSource_ID, Race_ID, TelephoneBanking, InternetBanking, OffshoreBanking, VerHmAffIDErr);
    SELECT NewCLID AS CLID;
END //
CREATE PROCEDURE cs4_UpdateIndividual(CLID VARCHAR(255), Surname VARCHAR(50), Initials VARCHAR(6), First1 VARCHAR(25),
    KnownAs VARCHAR(30), Title INT, Gender INT, Language INT, PrefferedMail INT, DateOfBirth DATETIME,
    RetirementAge TINYINT UNSIGNED, RecordType_ID INT, ClientType INT, PrimaryRecord BOOLEAN, First2 VARCHAR(25),
    First3 VARCHAR(25), MaidenName VARCHAR(30), ReferenceNumber VARCHAR(50), ClientCode VARCHAR(50), CommRecipient BOOLEAN,
    ClientCurrency VARCHAR(3), IDDocumentNumber VARCHAR(20), ReportName VARCHAR(50), Salutation VARCHAR(100),
    SmokerType INT, SmokerDateStopped DATETIME, TobaccoType_ID INT, TobaccoCount INT, LastContact DATETIME,
    NextContact DATETIME, ReviewDate DATETIME, ReasonContact TEXT, ReasonReview TEXT, LastUpdateDate DATETIME,
    Nationality INT, Religion INT, LeadSource_ID INT, Race_ID INT, TelephoneBanking BOOLEAN, InternetBanking BOOLEAN,
    OffshoreBanking BOOLEAN, Rem_CLID VARCHAR(20), VerHmAffIDErr DATETIME)
    UPDATE T_Client c INNER JOIN T_Contact k ON c.CLID = k.CLID
    SET c.Name = Surname, c.DisplayName = CONCAT_WS(' ', First1, Surname), c.RefNum = ReferenceNumber,
        c.RecordType_ID = RecordType_ID, c.ClientType_ID = ClientType, c.fPrimaryRecord = PrimaryRecord,
        c.ClientCode = ClientCode, c.fCommRecipient = CommRecipient, c.ClientCurrency = ClientCurrency, c.Rem_CLID = Rem_CLID,
        k.Initials = Initials, k.First1 = First1, k.First2 = First2, k.First3 = First3, k.KnownAs = KnownAs,
        k.MaidenName = MaidenName, k.DOB = DateOfBirth, k.ID = IDDocumentNumber, k.SexType_ID = Gender,
        k.Language_ID = Language, k.ReportName = ReportName, k.PreferredMail_ID = PrefferedMail, k.Salutation = Salutation,
        k.Nationality_ID = Nationality, k.Religion_ID = Religion, k.SmokerType_ID = SmokerType,
        k.SmokerDateStopped = SmokerDateStopped, k.TobaccoType_ID = TobaccoType_ID, k.TobaccoCount = TobaccoCount,
        k.Title_ID = Title, k.RetAge = RetirementAge, k.LastContact = LastContact, k.NextContact = NextContact,
        k.ReviewDate = ReviewDate, k.ReasonContact = ReasonContact, k.ReasonReview = ReasonReview, k.LastUpdateDate = NOW(),
        k.LeadSource_ID = LeadSource_ID, k.Race_ID = Race_ID, k.TelephoneBanking = TelephoneBanking,
        k.InternetBanking = InternetBanking, k.OffshoreBanking = OffshoreBanking, k.VerifedHomeAffairsIDError = VerHmAffIDErr
    WHERE c.CLID = CLID //
CREATE PROCEDURE cs4_UpdateIndividualMartitalStatus(CLID VARCHAR(255), Married BOOLEAN, MaritalType INT,
    WeddingDate DATETIME, Separated BOOLEAN)
    UPDATE T_Contact k SET k.Married = Married, k.Marital_ID = MaritalType, k.WeddingDate = WeddingDate,
        k.Separated = Separated WHERE k.CLID = CLID //
CREATE PROCEDURE cs4_UpdateIndividualPartTimeActivities(CLID VARCHAR(255), Avocation1 VARCHAR(100),
    Avocation2 VARCHAR(100), Avocation3 VARCHAR(100), Avocation4 VARCHAR(100))
    UPDATE T_Contact k SET k.Avocation1 = Avocation1, k.Avocation2 = Avocation2, k.Avocation3 = Avocation3,
        k.Avocation4 = Avocation4 WHERE k.CLID = CLID //
CREATE PROCEDURE cs4_UpdateIndividualEmploymentDetails(CLID VARCHAR(255), CoYrs TINYINT UNSIGNED, Division VARCHAR(50),
    Department VARCHAR(50), Pos_ID VARCHAR(50), Training VARCHAR(50), Grade VARCHAR(10), SalaryRev DATETIME,
    TaxNo VARCHAR(20), TaxOffice VARCHAR(30), Occupation VARCHAR(100), Education_ID INT, fStateEmployee BOOLEAN,
    WorkgroupNo VARCHAR(50), WorkSiteName VARCHAR(50), Suburb VARCHAR(50), NicheDescription VARCHAR(50), MarketSegment INT)
    INSERT INTO T_ClientCo (CLID, CoYrs, Division, Department, Pos_ID, Training, Grade, SalaryRev, TaxNo, TaxOffice,
        Occupation, Education_ID, fStateEmployee, WorkgroupNo, MarketSegment_ID, WorksiteName, Suburb, NicheDescription)
    VALUES (CLID, CoYrs, Division, Department, Pos_ID, Training, Grade, SalaryRev, TaxNo, TaxOffice, Occupation,
        Education_ID, fStateEmployee, WorkgroupNo, MarketSegment, WorkSiteName, Suburb, NicheDescription)
    ON DUPLICATE KEY UPDATE CoYrs = VALUES(CoYrs), Division = VALUES(Division), Department = VALUES(Department),
        Pos_ID = VALUES(Pos_ID), Training = VALUES(Training), Grade = VALUES(Grade), SalaryRev = VALUES(SalaryRev),
        TaxNo = VALUES(TaxNo), TaxOffice = VALUES(TaxOffice), Occupation = VALUES(Occupation),
        Education_ID = VALUES(Education_ID), fStateEmployee = VALUES(fStateEmployee), WorkgroupNo = VALUES(WorkgroupNo),
        MarketSegment_ID = VALUES(MarketSegment_ID), WorksiteName = VALUES(WorksiteName), Suburb = VALUES(Suburb),
        NicheDescription = VALUES(NicheDescription) //
-- Client.Update sends Exec cs4_UpdateClient with its values in this order.
CREATE PROCEDURE cs4_UpdateClient(CLID VARCHAR(255), Name VARCHAR(50), DisplayName VARCHAR(255), RefNum VARCHAR(50),
    ClientType INT, PrimaryRecord BOOLEAN, ClientCode VARCHAR(50), CommRecipient BOOLEAN, ClientCurrency VARCHAR(3),
    Rem_CLID VARCHAR(20), RecordType INT)
    UPDATE T_Client c SET c.Name = Name, c.DisplayName = DisplayName, c.RefNum = RefNum, c.ClientType_ID = ClientType,
        c.fPrimaryRecord = PrimaryRecord, c.ClientCode = ClientCode, c.fCommRecipient = CommRecipient,
        c.ClientCurrency = ClientCurrency, c.Rem_CLID = Rem_CLID, c.RecordType_ID = RecordType WHERE c.CLID = CLID //
-- A deleted client stays as a row flagged fDelete, which every list leaves out.
CREATE PROCEDURE cs4_DeleteClient(CLID VARCHAR(255))
    UPDATE T_Client c SET c.fDelete = 1 WHERE c.CLID = CLID //
CREATE PROCEDURE cs4_InsertCompany(COID VARCHAR(50), CompanyName VARCHAR(50), EstablishedDate DATETIME, Language INT,
    PrefferedMail INT, CompanyType INT, RecordType INT, ClientType INT, PrimaryRecord BOOLEAN, UserGroupCLID VARCHAR(255),
    TradeName VARCHAR(50), RegistrationNumber VARCHAR(50), VATNumber VARCHAR(25), Nature TEXT, AssociateCo VARCHAR(50),
    CloseRet INT, AbbrevName VARCHAR(25), Competitor TEXT, ReferenceNumber VARCHAR(50), ClientCode VARCHAR(50),
    CommRecipient BOOLEAN, ClientCurrency VARCHAR(3), FinancialYearEnd VARCHAR(6), TotalPayroll DECIMAL(19,4),
    NumberEmployees INT, NumberTradeUnion INT, LastContact DATETIME, NextContact DATETIME, ReviewDate DATETIME,
    ReasonContact TEXT, ReasonReview TEXT, LastUpdateDate DATETIME, TelephoneBanking BOOLEAN, InternetBanking BOOLEAN,
    OffshoreBanking BOOLEAN, Rem_CLID VARCHAR(20))
BEGIN
    DECLARE NewCLID CHAR(36) DEFAULT COALESCE(NULLIF(COID, ''), UUID());
    INSERT INTO T_Client (CLID, Name, DisplayName, RefNum, RecordType_ID, ClientType_ID, fCompany, fPrimaryRecord,
        ClientCode, fCommRecipient, UserGroup_CLID, ClientCurrency, Rem_CLID)
    VALUES (NewCLID, CompanyName, CompanyName, ReferenceNumber, RecordType, ClientType, 1, PrimaryRecord, ClientCode,
        CommRecipient, UserGroupCLID, ClientCurrency, Rem_CLID);
    INSERT INTO T_CO (CLID, Established, CoType_ID, TradeName, RegistrationNo, VatNo, Nature, AssociateCo, CloseRet,
        AbbrevName, Competitor, FYE, Payroll, Employees, TradeUnion)
    VALUES (NewCLID, EstablishedDate, CompanyType, TradeName, RegistrationNumber, VATNumber, Nature, AssociateCo, CloseRet,
        AbbrevName, Competitor, FinancialYearEnd, TotalPayroll, NumberEmployees, NumberTradeUnion);
    INSERT INTO T_Contact (CLID, Language_ID, PreferredMail_ID, LastContact, NextContact, ReviewDate, ReasonContact,
        ReasonReview, LastUpdateDate, TelephoneBanking, InternetBanking, OffshoreBanking)
    VALUES (NewCLID, Language, PrefferedMail, LastContact, NextContact, ReviewDate, ReasonContact, ReasonReview, NOW(),
        TelephoneBanking, InternetBanking, OffshoreBanking);
    SELECT NewCLID AS CLID;
END //
CREATE PROCEDURE cs4_UpdateCompany(CLID VARCHAR(255), CompanyName VARCHAR(50), EstablishedDate DATETIME, Language INT,
    PrefferedMail INT, CompanyType INT, ClientType INT, PrimaryRecord BOOLEAN, TradeName VARCHAR(50),
    RegistrationNumber VARCHAR(50), VATNumber VARCHAR(25), Nature TEXT, AssociateCo VARCHAR(50), CloseRet INT,
    AbbrevName VARCHAR(25), Competitor TEXT, ReferenceNumber VARCHAR(50), ClientCode VARCHAR(50), CommRecipient BOOLEAN,
    ClientCurrency VARCHAR(3), FinancialYearEnd VARCHAR(6), TotalPayroll DECIMAL(19,4), NumberEmployees INT,
    NumberTradeUnion INT, LastContact DATETIME, NextContact DATETIME, ReviewDate DATETIME, ReasonContact TEXT,
    ReasonReview TEXT, LastUpdateDate DATETIME, TelephoneBanking BOOLEAN, InternetBanking BOOLEAN, OffshoreBanking BOOLEAN,
    Rem_CLID VARCHAR(20), RecordType_ID INT)
    UPDATE T_Client c INNER JOIN T_CO o ON c.CLID = o.CLID INNER JOIN T_Contact k ON c.CLID = k.CLID
    SET c.Name = CompanyName, c.DisplayName = CompanyName, c.RefNum = ReferenceNumber, c.RecordType_ID = RecordType_ID,
        c.ClientType_ID = ClientType, c.fPrimaryRecord = PrimaryRecord, c.ClientCode = ClientCode,
        c.fCommRecipient = CommRecipient, c.ClientCurrency = ClientCurrency, c.Rem_CLID = Rem_CLID,
        o.Established = EstablishedDate, o.CoType_ID = CompanyType, o.TradeName = TradeName,
        o.RegistrationNo = RegistrationNumber, o.VatNo = VATNumber, o.Nature = Nature, o.AssociateCo = AssociateCo,
        o.CloseRet = CloseRet, o.AbbrevName = AbbrevName, o.Competitor = Competitor, o.FYE = FinancialYearEnd,
        o.Payroll = TotalPayroll, o.Employees = NumberEmployees, o.TradeUnion = NumberTradeUnion,
        k.Language_ID = Language, k.PreferredMail_ID = PrefferedMail, k.LastContact = LastContact,
        k.NextContact = NextContact, k.ReviewDate = ReviewDate, k.ReasonContact = ReasonContact,
        k.ReasonReview = ReasonReview, k.LastUpdateDate = NOW(), k.TelephoneBanking = TelephoneBanking,
        k.InternetBanking = InternetBanking, k.OffshoreBanking = OffshoreBanking
    WHERE c.CLID = CLID //

-- Relationships (both directions), client defaults, assumptions.
CREATE PROCEDURE cs4_InsertClientRelationship(Related_CLID_1 VARCHAR(255), CLID_2 VARCHAR(255),
    Relationship_ID_3 INT, Relationship_ID_4 INT)
    INSERT INTO T_ClientRelationship (CLID, Related_CLID, Relationship_ID)
    VALUES (CLID_2, Related_CLID_1, Relationship_ID_3), (Related_CLID_1, CLID_2, Relationship_ID_4) //
CREATE PROCEDURE cs4_DeleteClientRelationships(Related_CLID VARCHAR(255), CLID VARCHAR(255), Relationship1 INT,
    Relationship2 INT)
    DELETE FROM T_ClientRelationship
    WHERE (T_ClientRelationship.CLID = CLID AND T_ClientRelationship.Related_CLID = Related_CLID AND Relationship_ID = Relationship1)
        OR (T_ClientRelationship.CLID = Related_CLID AND T_ClientRelationship.Related_CLID = CLID AND Relationship_ID = Relationship2) //
CREATE PROCEDURE cs4_CheckIfRelationshipExists(CLID1 VARCHAR(255), CLID2 VARCHAR(255), RelationshipIDA INT)
    SELECT EXISTS (SELECT * FROM T_ClientRelationship
        WHERE CLID = CLID1 AND Related_CLID = CLID2 AND Relationship_ID = RelationshipIDA) AS "Exists" //
-- The clients CLID is related to, or with RelativesOf those related to CLID; deleted ones only
-- with ShowDeleted.
CREATE PROCEDURE cs4_GetRelationships(CLID VARCHAR(255), RelativesOf BOOLEAN, ShowDeleted BOOLEAN)
    SELECT r.CLID, r.Related_CLID, r.Relationship_ID, t.F0 AS Relationship, c.DisplayName, c.fDelete
    FROM T_ClientRelationship r LEFT JOIN TL_RelationshipType t ON r.Relationship_ID = t.RelationshipType_ID
        INNER JOIN T_Client c ON c.CLID = IF(RelativesOf, r.CLID, r.Related_CLID)
    WHERE IF(RelativesOf, r.Related_CLID, r.CLID) = CLID AND (ShowDeleted OR c.fDelete <> 1)
    ORDER BY c.DisplayName //
CREATE PROCEDURE cs4_InsertClientDefaults(CLID VARCHAR(255), RiskPreferenceID INT)
    INSERT INTO T_ClientDefaults (CLID, RiskPreference_ID) VALUES (CLID, RiskPreferenceID)
    ON DUPLICATE KEY UPDATE RiskPreference_ID = VALUES(RiskPreference_ID) //
-- The client gets a copy of the global general assumptions, then of each plan type's.
CREATE PROCEDURE SP_CheckClientAssumptions(CLID VARCHAR(255))
    INSERT INTO T_ClientAssumptions (CLID, PlanType, AssumptionType, Value)
    SELECT CLID, NULL, g.AssumptionType, g.Value FROM T_ClientAssumptions g
    WHERE g.CLID IS NULL AND g.PlanType IS NULL AND NOT EXISTS (SELECT * FROM T_ClientAssumptions a
        WHERE a.CLID = CLID AND a.PlanType IS NULL AND a.AssumptionType = g.AssumptionType) //
CREATE PROCEDURE SP_CheckClientAssumptionsPlan(CLID VARCHAR(255), PlanType TINYINT)
    INSERT INTO T_ClientAssumptions (CLID, PlanType, AssumptionType, Value)
    SELECT CLID, PlanType, g.AssumptionType, g.Value FROM T_ClientAssumptions g
    WHERE g.CLID IS NULL AND g.PlanType = PlanType AND NOT EXISTS (SELECT * FROM T_ClientAssumptions a
        WHERE a.CLID = CLID AND a.PlanType = PlanType AND a.AssumptionType = g.AssumptionType) //

-- Addresses. The getters take the client and one key, or '0' for all of the client's.
CREATE PROCEDURE cs4_InsertAddress(PKID VARCHAR(255), CLID VARCHAR(255), AddType_ID INT, szLine_1 VARCHAR(30),
    szLine_2 VARCHAR(30), szLine_3 VARCHAR(30), szSuburb VARCHAR(25), szPostalCode VARCHAR(25), fMailMerge INT,
    OccupationDate DATETIME, CountryID VARCHAR(255), State VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT COALESCE(NULLIF(PKID, ''), UUID());
    INSERT INTO T_Address VALUES (NewID, CLID, AddType_ID, szLine_1, szLine_2, szLine_3, szSuburb, szPostalCode,
        fMailMerge, OccupationDate, CountryID, State);
    SELECT NewID AS Address_ID;
END //
CREATE PROCEDURE cs4_UpdateAddress(Address_ID VARCHAR(255), CLID VARCHAR(255), AddType_ID INT, szLine_1 VARCHAR(30),
    szLine_2 VARCHAR(30), szLine_3 VARCHAR(30), szSuburb VARCHAR(25), szPostalCode VARCHAR(25), fMailMerge BOOLEAN,
    OccupationDate DATETIME, CountryID VARCHAR(255), State VARCHAR(255))
    UPDATE T_Address a SET a.CLID = CLID, a.AddType_ID = AddType_ID, a.szLine_1 = szLine_1, a.szLine_2 = szLine_2,
        a.szLine_3 = szLine_3, a.szSuburb = szSuburb, a.szPostalCode = szPostalCode, a.fMailMerge = fMailMerge,
        a.OccupationDate = OccupationDate, a.Country_ID = CountryID, a.State = State
    WHERE a.Address_ID = Address_ID //
CREATE PROCEDURE cs4_DeleteAddress(Address_ID VARCHAR(255))
    DELETE FROM T_Address WHERE T_Address.Address_ID = Address_ID //
CREATE PROCEDURE cs4_GetAddresses(ID VARCHAR(255), AddressID VARCHAR(255))
    SELECT Address_ID, AddType_ID, szLine_1, szLine_2, szLine_3, szSuburb, szPostalCode, fMailMerge, OccupationDate,
        Country_ID, State
    FROM T_Address WHERE CLID = ID AND (AddressID = '0' OR Address_ID = AddressID) ORDER BY AddType_ID //

-- Phones and e-mail addresses (PhoneType_ID 1), and the call log.
CREATE PROCEDURE cs4_InsertClientPhone(PKID VARCHAR(255), CLID VARCHAR(255), PhoneType_ID INT, szPhoneCode VARCHAR(30),
    szPhoneNo VARCHAR(100), szExt VARCHAR(30), CountryID VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT COALESCE(NULLIF(PKID, ''), UUID());
    INSERT INTO T_ClientPhone VALUES (NewID, CLID, PhoneType_ID, szPhoneCode, szPhoneNo, szExt, CountryID);
    SELECT NewID AS ClientPhone_ID;
END //
CREATE PROCEDURE cs4_UpdateClientPhone(ClientPhone_ID VARCHAR(255), CLID VARCHAR(255), PhoneType_ID INT,
    szPhoneCode VARCHAR(30), szPhoneNo VARCHAR(100), szExt VARCHAR(30), CountryID VARCHAR(255))
    UPDATE T_ClientPhone p SET p.CLID = CLID, p.PhoneType_ID = PhoneType_ID, p.szPhoneCode = szPhoneCode,
        p.szPhoneNo = szPhoneNo, p.szExt = szExt, p.Country_ID = CountryID
    WHERE p.ClientPhone_ID = ClientPhone_ID //
CREATE PROCEDURE cs4_DeleteClientPhone(ClientPhone_ID VARCHAR(255))
    DELETE FROM T_ClientPhone WHERE T_ClientPhone.ClientPhone_ID = ClientPhone_ID //
CREATE PROCEDURE cs4_GetPhones(ID VARCHAR(255), ClientPhoneID VARCHAR(255))
    SELECT ClientPhone_ID, PhoneType_ID, szPhoneCode, szPhoneNo, szExt, Country_ID
    FROM T_ClientPhone WHERE CLID = ID AND (ClientPhoneID = '0' OR ClientPhone_ID = ClientPhoneID) ORDER BY PhoneType_ID //
CREATE PROCEDURE cs4_InsertClientPhoneLog(CLID VARCHAR(255), ActivityID VARCHAR(255), LogTypeID TINYINT,
    UserID VARCHAR(255), dtDate DATETIME, Phone VARCHAR(100), Duration DATETIME, Subject VARCHAR(255), Note TEXT,
    Result VARCHAR(255), DataChanged BOOLEAN, LeadStatus_ID INT)
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    INSERT INTO T_PhoneLog VALUES (NewID, CLID, ActivityID, LogTypeID, UserID, dtDate, Phone, Duration, Subject, Note,
        Result, DataChanged, LeadStatus_ID);
    SELECT NewID AS PhoneLog_ID;
END //
-- The log entries of one call: by its own key or by the activity it belongs to.
CREATE PROCEDURE cs4_GetPhoneLog(ID VARCHAR(255))
    SELECT * FROM T_PhoneLog WHERE PhoneLog_ID = ID OR Activity_ID = ID ORDER BY dtDate //

-- Bank accounts.
CREATE PROCEDURE cs4_InsertBank(PKID VARCHAR(255), CLID VARCHAR(255), Bank_ID INT, Branch VARCHAR(30),
    BranchCode VARCHAR(20), No VARCHAR(20), Type VARCHAR(30), Description TEXT, SubProductCode VARCHAR(50),
    Balance DECIMAL(19,4), AvailBalance DECIMAL(19,4), ODLimit DECIMAL(19,4), MinBalance DECIMAL(19,4),
    AccruedIntrest DECIMAL(19,4), DRIntrestRate DECIMAL(19,4), CRIntrestRate DECIMAL(19,4), CardType_ID VARCHAR(255),
    MinPayDue DECIMAL(19,4), ExtCRBalance DECIMAL(19,4), AvailExtCR DECIMAL(19,4), PayDueDate DATETIME,
    PaymentType VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT COALESCE(NULLIF(PKID, ''), UUID());
    INSERT INTO T_Bank VALUES (NewID, CLID, Bank_ID, Branch, BranchCode, No, Type, Description, SubProductCode, Balance,
        AvailBalance, ODLimit, MinBalance, AccruedIntrest, DRIntrestRate, CRIntrestRate, CardType_ID, MinPayDue,
        ExtCRBalance, AvailExtCR, PayDueDate, PaymentType);
    SELECT NewID AS PKBank_ID;
END //
CREATE PROCEDURE cs4_UpdateBank(PKBank_ID VARCHAR(255), CLID VARCHAR(255), Bank_ID INT, Branch VARCHAR(30),
    BranchCode VARCHAR(20), No VARCHAR(20), Type VARCHAR(30), Description TEXT, SubProductCode VARCHAR(50),
    Balance DECIMAL(19,4), AvailBalance DECIMAL(19,4), ODLimit DECIMAL(19,4), MinBalance DECIMAL(19,4),
    AccruedIntrest DECIMAL(19,4), DRIntrestRate DECIMAL(19,4), CRIntrestRate DECIMAL(19,4), CardType_ID INT,
    MinPayDue DECIMAL(19,4), ExtCRBalance DECIMAL(19,4), AvailExtCR DECIMAL(19,4), PayDueDate DATETIME,
    PaymentTypeID VARCHAR(255))
    UPDATE T_Bank b SET b.CLID = CLID, b.Bank_ID = Bank_ID, b.Branch = Branch, b.BranchCode = BranchCode,
        b.AccountNo = No, b.Type = Type, b.Description = Description, b.SubProductCode = SubProductCode,
        b.Balance = Balance, b.AvailBalance = AvailBalance, b.ODLimit = ODLimit, b.MinBalance = MinBalance,
        b.AccruedIntrest = AccruedIntrest, b.DRIntrestRate = DRIntrestRate, b.CRIntrestRate = CRIntrestRate,
        b.CardType_ID = CardType_ID, b.MinPayDue = MinPayDue, b.ExtCRBalance = ExtCRBalance, b.AvailExtCR = AvailExtCR,
        b.PayDueDate = PayDueDate, b.PaymentType_ID = PaymentTypeID
    WHERE b.PKBank_ID = PKBank_ID //
CREATE PROCEDURE cs4_DeleteBank(PKBank_ID VARCHAR(255))
    DELETE FROM T_Bank WHERE T_Bank.PKBank_ID = PKBank_ID //
CREATE PROCEDURE cs4_GetBanks(ID VARCHAR(255), BankID VARCHAR(255))
    SELECT PKBank_ID, Bank_ID, Branch, BranchCode, AccountNo, Type, Description, SubProductCode, Balance, AvailBalance,
        ODLimit, MinBalance, AccruedIntrest, DRIntrestRate, CRIntrestRate, CardType_ID, MinPayDue, ExtCRBalance,
        AvailExtCR, PayDueDate, PaymentType_ID
    FROM T_Bank WHERE CLID = ID AND (BankID = '0' OR PKBank_ID = BankID) ORDER BY AccountNo //

DELIMITER ;

-- ==== 7. QuotaII connector =======================================================================
-- 006 CustomerQuery.IsDatabaseUpgraded counts the database as upgraded once this procedure exists.
-- It returns one client's details: its T_Client row with its contact's particulars.
DELIMITER //
CREATE PROCEDURE cs4_GetClientDetails(CLID VARCHAR(255))
    SELECT c.CLID, c.Name, c.DisplayName, c.RefNum, c.RecordType_ID, c.ClientType_ID, c.fCompany, c.fDelete,
        c.ClientCode, c.UserGroup_CLID, c.ClientCurrency, k.Initials, k.First1, k.KnownAs, k.DOB, k.ID,
        k.SexType_ID, k.Title_ID
    FROM T_Client c LEFT JOIN T_Contact k ON k.CLID = c.CLID WHERE c.CLID = CLID //

DELIMITER ;

-- ==== 8. Lookup mappings, table editor, log events, XMLife, security ====
-- Third-party code mappings keep their rows in LUM_LookupMapping (section 3). The external
-- systems (LUSys_ID) and their code mappings, a local Lookup/Lookup_Key against the system's
-- Foreign_Lookup/Foreign_LU_Key;
-- T_OlifeMapping maps the descriptions Astute gives (a lookup name and one or two texts, for a plan)
-- to an OLife code tc; a row without tc is a description still to be mapped.
CREATE TABLE T_LookupSystem (LUSys_ID INT PRIMARY KEY, LUSys_Desc VARCHAR(255) NOT NULL);
INSERT INTO T_LookupSystem VALUES (1, 'Astute'), (2, 'Mainframe');
CREATE TABLE T_LookupMappings (
    LookupMapping_ID INT AUTO_INCREMENT PRIMARY KEY, LUSys_ID INT NOT NULL, Lookup VARCHAR(50), Lookup_Key VARCHAR(50),
    Foreign_Lookup VARCHAR(50), Foreign_LU_Key VARCHAR(50));
INSERT INTO T_LookupMappings (LUSys_ID, Lookup, Lookup_Key, Foreign_Lookup, Foreign_LU_Key) VALUES
    (1, 'TL_Title', '1', 'TITLE', 'MR'), (1, 'TL_Title', '2', 'TITLE', 'MRS'), (1, 'TL_SexType', '1', 'GENDER', 'M');
CREATE TABLE T_OlifeMapping (
    OlifeMapping_ID INT AUTO_INCREMENT PRIMARY KEY, LookupName VARCHAR(100) NOT NULL, AstuteDesc1 VARCHAR(255),
    AstuteDesc2 VARCHAR(255), tc VARCHAR(30), PlanName VARCHAR(255), ContribAmount DECIMAL(19,4));
INSERT INTO T_OlifeMapping (LookupName, AstuteDesc1, AstuteDesc2, tc) VALUES
    ('PolicyProductType', 'ENDOWMENT', NULL, '3'), ('PolicyProductType', 'RETIREMENT ANNUITY', NULL, '9'),
    ('PaymentMode', 'MONTHLY', NULL, '4'), ('PaymentMode', 'ANNUAL', NULL, '1');
-- The tables the generic editor may edit and the fields it shows of each (TableFilter: the rows
-- of the table an entry is for). An editable table has strDelete: NULL for a live row, READONLY for a
-- row that may not be changed, any other text for a deleted one.
CREATE TABLE T_EditTables (
    EditTables_ID INT AUTO_INCREMENT PRIMARY KEY, TableName VARCHAR(50) NOT NULL, TableFilter VARCHAR(255),
    Description VARCHAR(100));
CREATE TABLE T_EditFields (
    EditFields_ID INT AUTO_INCREMENT PRIMARY KEY, EditTables_ID INT NOT NULL, FieldName VARCHAR(50) NOT NULL,
    Caption VARCHAR(100), FieldType VARCHAR(20), FieldLength INT, fRequired BIT(1) DEFAULT 0);
INSERT INTO T_EditTables VALUES (1, 'TL_Avocations', NULL, 'Pastimes'), (2, 'TL_Title', 'Title_ID < 100', 'Titles');
INSERT INTO T_EditFields (EditTables_ID, FieldName, Caption, FieldType, FieldLength, fRequired) VALUES
    (1, 'Avocation_ID', 'Number', 'Integer', 4, 1), (1, 'F0', 'Pastime', 'Text', 100, 1), (2, 'F0', 'Title', 'Text', 100, 1);
ALTER TABLE TL_Avocations MODIFY Avocation_ID INT NOT NULL AUTO_INCREMENT, ADD COLUMN strDelete VARCHAR(10);
UPDATE TL_Avocations SET strDelete = 'READONLY' WHERE Avocation_ID = 1;
-- Usage log, one row per event type, user group, application and day, with a count.
CREATE TABLE T_LogEvents (
    LogEvents_ID CHAR(36) NOT NULL PRIMARY KEY, LogEventType_ID INT, UserGroup_CLID CHAR(36), AppName VARCHAR(100),
    LogEventDate DATETIME, LogEventDayCount DECIMAL(18,2));
-- Security groups, components (Functions and Rights hold RC4+hex text written by the code)
-- and the users in each group.
CREATE TABLE SEC_Group (SecGroupID CHAR(36) NOT NULL PRIMARY KEY, SecGroupDesc VARCHAR(255));
CREATE TABLE SEC_Component (
    ComponentID CHAR(36) NOT NULL DEFAULT (UUID()) PRIMARY KEY, NameKey VARCHAR(255), Description VARCHAR(255),
    Functions TEXT);
CREATE TABLE SEC_GroupRights (
    GroupRightsID CHAR(36) NOT NULL DEFAULT (UUID()) PRIMARY KEY, SecGroupID CHAR(36) NOT NULL,
    ComponentID CHAR(36) NOT NULL, Rights VARCHAR(255));
CREATE TABLE SEC_GroupUsers (SecGroupID CHAR(36) NOT NULL, UserGroup_CLID CHAR(36) NOT NULL, PRIMARY KEY (SecGroupID, UserGroup_CLID));
INSERT INTO SEC_Group VALUES ('c3000000-0000-4000-8000-000000000001', 'Administrators');
INSERT INTO SEC_GroupUsers VALUES ('c3000000-0000-4000-8000-000000000001', 'a0000000-0000-4000-8000-000000000002');

DELIMITER //

-- Third-party code mappings. NULL filters are left out.
CREATE PROCEDURE LUM_GetList(ThirdParty VARCHAR(50), ThirdPartyLookupTable VARCHAR(50), ThirdPartyLookupID VARCHAR(50),
    ThirdPartyLookupDescription VARCHAR(100), LocalLookupTable VARCHAR(50), LocalLookupTableGUID VARCHAR(50))
    SELECT m.Lookup_ID, m.ThirdParty, m.ThirdPartyLookupTable, m.ThirdPartyLookupID, m.ThirdPartyLookupDescription,
        m.LocalLookupTable, m.LocalLookupTableGUID
    FROM LUM_LookupMapping m
    WHERE (ThirdParty IS NULL OR m.ThirdParty = ThirdParty)
        AND (ThirdPartyLookupTable IS NULL OR m.ThirdPartyLookupTable = ThirdPartyLookupTable)
        AND (ThirdPartyLookupID IS NULL OR m.ThirdPartyLookupID = ThirdPartyLookupID)
        AND (ThirdPartyLookupDescription IS NULL OR m.ThirdPartyLookupDescription = ThirdPartyLookupDescription)
        AND (LocalLookupTable IS NULL OR m.LocalLookupTable = LocalLookupTable)
        AND (LocalLookupTableGUID IS NULL OR m.LocalLookupTableGUID = LocalLookupTableGUID)
    ORDER BY m.ThirdParty, m.ThirdPartyLookupTable, m.ThirdPartyLookupID //
CREATE PROCEDURE LUM_InsertRecord(ThirdParty VARCHAR(50), ThirdPartyLookupTable VARCHAR(50), ThirdPartyLookupID VARCHAR(50),
    ThirdPartyLookupDescription VARCHAR(100), LocalLookupTable VARCHAR(50), LocalLookupTableGUID VARCHAR(50))
BEGIN
    INSERT INTO LUM_LookupMapping (ThirdParty, ThirdPartyLookupTable, ThirdPartyLookupID, ThirdPartyLookupDescription,
        LocalLookupTable, LocalLookupTableGUID)
    VALUES (ThirdParty, ThirdPartyLookupTable, ThirdPartyLookupID, ThirdPartyLookupDescription, LocalLookupTable,
        LocalLookupTableGUID);
    SELECT LAST_INSERT_ID() AS Lookup_ID;
END //
CREATE PROCEDURE LUM_UpdateRecord(Lookup_ID VARCHAR(50), ThirdParty VARCHAR(50), ThirdPartyLookupTable VARCHAR(50),
    ThirdPartyLookupID VARCHAR(50), ThirdPartyLookupDescription VARCHAR(100), LocalLookupTable VARCHAR(50),
    LocalLookupTableGUID VARCHAR(50))
    UPDATE LUM_LookupMapping m SET m.ThirdParty = ThirdParty, m.ThirdPartyLookupTable = ThirdPartyLookupTable,
        m.ThirdPartyLookupID = ThirdPartyLookupID, m.ThirdPartyLookupDescription = ThirdPartyLookupDescription,
        m.LocalLookupTable = LocalLookupTable, m.LocalLookupTableGUID = LocalLookupTableGUID
    WHERE m.Lookup_ID = Lookup_ID //
CREATE PROCEDURE LUM_DeleteRecord(Lookup_ID VARCHAR(50))
    DELETE FROM LUM_LookupMapping WHERE LUM_LookupMapping.Lookup_ID = Lookup_ID //

-- External-system mappings. GetLookupSystem passes the system's description (in @LuSysID).
CREATE PROCEDURE cs4_InsertMappingEntry(LuSysID INT, Lookup VARCHAR(50), LookupKey VARCHAR(50), ForLookup VARCHAR(50),
    ForLUKey VARCHAR(50))
    INSERT INTO T_LookupMappings (LUSys_ID, Lookup, Lookup_Key, Foreign_Lookup, Foreign_LU_Key)
    VALUES (LuSysID, Lookup, LookupKey, ForLookup, ForLUKey) //
CREATE PROCEDURE cs4_GetForeignKey(LuSysID INT, Lookup VARCHAR(50), LookupKey VARCHAR(50))
    SELECT m.Foreign_LU_Key FROM T_LookupMappings m
    WHERE m.LUSys_ID = LuSysID AND m.Lookup = Lookup AND m.Lookup_Key = LookupKey ORDER BY m.LookupMapping_ID //
CREATE PROCEDURE cs4_GetMappings(LUSys INT)
    SELECT * FROM T_LookupMappings WHERE LUSys_ID = LUSys ORDER BY Lookup, Lookup_Key //
CREATE PROCEDURE cs4_GetLookupSystem(LuSysID VARCHAR(255))
    SELECT LUSys_ID, LUSys_Desc FROM T_LookupSystem WHERE LUSys_Desc = LuSysID //
CREATE PROCEDURE cs4_GetSingleMapping(LUSys INT, ForLookup VARCHAR(50), ForLUKey VARCHAR(50))
    SELECT * FROM T_LookupMappings WHERE LUSys_ID = LUSys AND Foreign_Lookup = ForLookup AND Foreign_LU_Key = ForLUKey //
CREATE PROCEDURE cs4_GetGroupMapping(LuSys INT, ForLookup VARCHAR(50))
    SELECT * FROM T_LookupMappings WHERE LUSys_ID = LuSys AND Foreign_Lookup = ForLookup ORDER BY Foreign_LU_Key //
CREATE PROCEDURE cs4_GetSingleMapByKey(LuSysID INT, ForLUKey VARCHAR(50))
    SELECT * FROM T_LookupMappings WHERE LUSys_ID = LuSysID AND Foreign_LU_Key = ForLUKey ORDER BY Foreign_Lookup //
-- NULL filters are left out; NoMapp other than 0 keeps only the descriptions not yet mapped. With
-- AddLookups a lookup name and description that have no row yet are added, unmapped, first.
CREATE PROCEDURE cs4_GetOlifeMapping(LookupName VARCHAR(100), AstuteDesc1 VARCHAR(255), AddLookups BOOLEAN,
    tc VARCHAR(30), AstuteDesc2 VARCHAR(255), ContribAmount DECIMAL(19,4), PlanName VARCHAR(255), NoMapp INT)
BEGIN
    IF AddLookups AND LookupName IS NOT NULL AND AstuteDesc1 IS NOT NULL AND NOT EXISTS (SELECT * FROM T_OlifeMapping o
        WHERE o.LookupName = LookupName AND o.AstuteDesc1 = AstuteDesc1 AND o.AstuteDesc2 <=> AstuteDesc2) THEN
        INSERT INTO T_OlifeMapping (LookupName, AstuteDesc1, AstuteDesc2, PlanName, ContribAmount)
        VALUES (LookupName, AstuteDesc1, AstuteDesc2, PlanName, ContribAmount);
    END IF;
    SELECT o.* FROM T_OlifeMapping o
    WHERE (LookupName IS NULL OR o.LookupName = LookupName) AND (AstuteDesc1 IS NULL OR o.AstuteDesc1 = AstuteDesc1)
        AND (AstuteDesc2 IS NULL OR o.AstuteDesc2 = AstuteDesc2) AND (tc IS NULL OR o.tc = tc)
        AND (PlanName IS NULL OR o.PlanName = PlanName) AND (COALESCE(NoMapp, 0) = 0 OR o.tc IS NULL)
    ORDER BY o.LookupName, o.AstuteDesc1, o.AstuteDesc2;
END //

-- Usage log events. The filter takes the events of one day (any day for NULL), of a type and
-- of a user group.
CREATE PROCEDURE cs4_InsertLogEvents(LogEventTypeID VARCHAR(255), UserGroupCLID VARCHAR(255), AppName VARCHAR(100),
    LogEventDate DATETIME, LogEventDayCount DECIMAL(18,2))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    INSERT INTO T_LogEvents VALUES (NewID, LogEventTypeID, UserGroupCLID, AppName, LogEventDate, LogEventDayCount);
    SELECT NewID AS LogEvents_ID;
END //
CREATE PROCEDURE cs4_UpdateLogEvents(LogEventsID VARCHAR(255), LogEventTypeID VARCHAR(255), UserGroupCLID VARCHAR(255),
    AppName VARCHAR(100), LogEventDate DATETIME, LogEventDayCount DECIMAL(18,2))
    UPDATE T_LogEvents e SET e.LogEventType_ID = LogEventTypeID, e.UserGroup_CLID = UserGroupCLID, e.AppName = AppName,
        e.LogEventDate = LogEventDate, e.LogEventDayCount = LogEventDayCount
    WHERE e.LogEvents_ID = LogEventsID //
CREATE PROCEDURE cs4_DeleteLogEvent(LogEventsID VARCHAR(255))
    DELETE FROM T_LogEvents WHERE LogEvents_ID = LogEventsID //
CREATE PROCEDURE cs4_GetLogEvents(LogEventsID VARCHAR(255))
    SELECT * FROM T_LogEvents WHERE LogEvents_ID = LogEventsID //
CREATE PROCEDURE cs4_GetFilteredLogEvents(LogEventDate DATETIME, LogEventType_ID VARCHAR(255), UserGroup_CLID VARCHAR(255))
    SELECT e.*, t.F0 AS LogEventType FROM T_LogEvents e LEFT JOIN TL_LogEventType t ON e.LogEventType_ID = t.LogEventType_ID
    WHERE (LogEventDate IS NULL OR e.LogEventDate >= DATE(LogEventDate) AND e.LogEventDate < DATE(LogEventDate) + INTERVAL 1 DAY)
        AND (LogEventType_ID IS NULL OR e.LogEventType_ID = LogEventType_ID)
        AND (UserGroup_CLID IS NULL OR e.UserGroup_CLID = UserGroup_CLID)
    ORDER BY e.LogEventDate, e.AppName //

-- The users in a security group; a component's description and functions.
CREATE PROCEDURE SEC_GetUsersOfSecurityGroup(pGroupID CHAR(36))
    SELECT u.UserGroup_CLID, u.LoginName, u.DisplayName
    FROM SEC_GroupUsers g INNER JOIN T_UsersGroups u ON g.UserGroup_CLID = u.UserGroup_CLID
    WHERE g.SecGroupID = pGroupID AND u.IsUser = 1 ORDER BY u.DisplayName //
CREATE PROCEDURE upmUpdate(ComponentID VARCHAR(255), Description VARCHAR(255), Func TEXT)
    UPDATE SEC_Component c SET c.Description = Description, c.Functions = Func WHERE c.ComponentID = ComponentID //

DELIMITER ;

-- ==== 9. Documents, notes, duplicate/archive, leads, activities ====
-- A client's personal documents and notes share one store: a note is a row without a document
-- path, its type in DocType_ID, title in Description, text in Content and date in dtCreate.
CREATE TABLE T_DocumentPersonal (
    DocumentPersonal_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, sDocPath VARCHAR(255),
    Description VARCHAR(255), DocType_ID INT, ynPrivate BIT(1) DEFAULT 0, sprivpass VARCHAR(50), dtCreate DATETIME,
    dtAccessed DATETIME, Content TEXT, sShowWith VARCHAR(255), User_ID VARCHAR(36), Group_ID INT);
-- The folder on disk that holds a client's documents, by name under the documents folder path.
CREATE TABLE T_DocumentsFolder (
    DocumentsFolder_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, FolderName VARCHAR(255));
-- A client's assets (a child asset names its parent) and tax proposals, copied with the client.
CREATE TABLE T_Asset (
    Asset_ID CHAR(36) NOT NULL PRIMARY KEY, CLID CHAR(36) NOT NULL, ParentAsset_ID CHAR(36), AssetType_ID INT,
    Description VARCHAR(255), Value DECIMAL(19,4));
CREATE TABLE tblProposal (
    ProposalID CHAR(36) NOT NULL PRIMARY KEY, ClientID CHAR(36) NOT NULL, Description VARCHAR(255),
    TaxYear INT, Income DECIMAL(19,4), Tax DECIMAL(19,4));
-- An archive copy (ArchiveCLID) of a client (CLID).
CREATE TABLE T_ClientArchive (
    ClientArchive_ID INT AUTO_INCREMENT PRIMARY KEY, CLID CHAR(36) NOT NULL, ArchiveCLID CHAR(36) NOT NULL,
    ArchiveDesc VARCHAR(50), ArchiveComments VARCHAR(255), ArchiveDate DATETIME, User_ID CHAR(36));
-- Diary activities of a user, for a client and a supplier; a follow-up names its parent activity.
CREATE TABLE T_Activity (
    Activity_ID CHAR(36) NOT NULL PRIMARY KEY, User_Clid CHAR(36), CLID CHAR(36), Supplier_CLID CHAR(36),
    ParentActivity_ID CHAR(36), ActivityType_ID INT, Description TEXT, StartDate DATETIME, DueDate DATETIME,
    DueTime DATETIME, ReminderDate DATETIME, ReminderTime DATETIME, CompletedDate DATETIME, LastUpdateDate DATETIME,
    Priority TINYINT UNSIGNED, Private BIT(1) DEFAULT 0, Deleted BIT(1) DEFAULT 0, ForwardStatus_ID INT,
    fRead BIT(1) DEFAULT 0, TotalHours DOUBLE, BillingHours DOUBLE, Milleage DOUBLE, BillingInformation VARCHAR(255),
    Todo_ID INT, UserRate DECIMAL(19,4), MileageRate DECIMAL(19,4), RemindMe BIT(1) DEFAULT 0,
    CheckPoint_ID VARCHAR(255), ClientWorkflow_ID VARCHAR(255));
-- A link from an activity to a row of another table (LinkTable), named by LinkIDField.
CREATE TABLE T_ActivityLink (
    ActivityLink_ID CHAR(36) NOT NULL PRIMARY KEY, Activity_ID CHAR(36) NOT NULL, LinkTable VARCHAR(50),
    LinkIDField VARCHAR(1000));
-- The lead details of an activity.
CREATE TABLE T_LeadDetail (
    Activity_ID CHAR(36) NOT NULL PRIMARY KEY, Bus_Unt_CD VARCHAR(2), Lead_Typ_CD VARCHAR(2), SRC_CD INT,
    Pol_Typ_CD VARCHAR(2), Lead_NR INT, Collat_Secur_Flg VARCHAR(1), Clm_Amt DOUBLE, Dth_Dt DATETIME,
    Submit_Dt DATETIME, 1st_Ben_Amt DOUBLE, 1st_Ben_Typ_CD VARCHAR(5), 2nd_Ben_Amt DOUBLE, 2nd_Ben_Typ_CD VARCHAR(5),
    3rd_Ben_Amt DOUBLE, 3rd_Ben_Typ_CD VARCHAR(5), 4th_Ben_Amt DOUBLE, 4th_Ben_Typ_CD VARCHAR(5),
    Dceas_Birth_Dt DATETIME, Dceas_NM VARCHAR(25), Dceas_Pty_Nr VARCHAR(8), Lett_CD VARCHAR(4), Cont_Flg VARCHAR(1),
    Matrty_Dt DATETIME, Pol_Nr VARCHAR(12), Campaign_Nm VARCHAR(50), Rgn_CD VARCHAR(10), Orphan_Flg VARCHAR(1),
    Mth_Tax_Fr_Amt DOUBLE, Annl_Tax_Fr_Amt DOUBLE, Evt_Typ_Cd VARCHAR(15), Usual_Intermediary_DisplayName VARCHAR(255),
    Usual_Intermediary_Number VARCHAR(8), CVI VARCHAR(50), APP_DT DATETIME, FIFTH_BEN_AMT DOUBLE,
    FIFTH_BEN_TYP_CD VARCHAR(5));

DELIMITER //

-- Personal documents. A given key is used; without one a GUID is made. The getter takes the
-- client, one key or '0' for all, and the document type.
CREATE PROCEDURE cs4_InsertDocumentStore(DocumentPersonalID VARCHAR(255), CLID VARCHAR(255), sDocPath VARCHAR(255),
    Description VARCHAR(255), DocType_ID INT, ynPrivate BOOLEAN, sprivpass VARCHAR(50), dtCreate DATETIME,
    dtAccessed DATETIME, Content TEXT, sShowWith VARCHAR(255), User_ID VARCHAR(255), Group_ID INT)
BEGIN
    DECLARE NewID CHAR(36) DEFAULT COALESCE(NULLIF(DocumentPersonalID, ''), UUID());
    INSERT INTO T_DocumentPersonal VALUES (NewID, CLID, sDocPath, Description, DocType_ID, ynPrivate, sprivpass,
        dtCreate, dtAccessed, Content, sShowWith, User_ID, Group_ID);
    SELECT NewID AS DocumentPersonal_ID;
END //
CREATE PROCEDURE cs4_UpdateDocumentStore(DocumentPersonalID VARCHAR(255), CLID VARCHAR(255), sDocPath VARCHAR(255),
    Description VARCHAR(255), DocType_ID INT, ynPrivate BOOLEAN, sprivpass VARCHAR(50), dtCreate DATETIME,
    dtAccessed DATETIME, Content TEXT, sShowWith VARCHAR(255), User_ID VARCHAR(255), Group_ID INT)
    UPDATE T_DocumentPersonal d SET d.CLID = CLID, d.sDocPath = sDocPath, d.Description = Description,
        d.DocType_ID = DocType_ID, d.ynPrivate = ynPrivate, d.sprivpass = sprivpass, d.dtCreate = dtCreate,
        d.dtAccessed = dtAccessed, d.Content = Content, d.sShowWith = sShowWith, d.User_ID = User_ID,
        d.Group_ID = Group_ID
    WHERE d.DocumentPersonal_ID = DocumentPersonalID //
CREATE PROCEDURE cs4_DeleteDocumentStore(DocumentPersonalID VARCHAR(255))
    DELETE FROM T_DocumentPersonal WHERE DocumentPersonal_ID = DocumentPersonalID //
CREATE PROCEDURE cs4_GetDocumentStores(ID VARCHAR(255), DocumentPersonalID VARCHAR(255), DocType INT)
    SELECT * FROM T_DocumentPersonal
    WHERE CLID = ID AND DocType_ID = DocType AND (DocumentPersonalID = '0' OR DocumentPersonal_ID = DocumentPersonalID)
    ORDER BY dtCreate //

-- Notes, rows of the document store without a document path.
CREATE PROCEDURE cs4_InsertNotes(CLID VARCHAR(255), NoteType_ID INT, Title VARCHAR(100), Notes TEXT, Date DATETIME,
    User_ID VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    INSERT INTO T_DocumentPersonal (DocumentPersonal_ID, CLID, DocType_ID, Description, Content, dtCreate, User_ID)
    VALUES (NewID, CLID, NoteType_ID, Title, Notes, Date, User_ID);
    SELECT NewID AS DocumentPersonal_ID;
END //
CREATE PROCEDURE cs4_UpdateNotes(CLID VARCHAR(255), Note_ID VARCHAR(255), NoteType_ID INT, Title VARCHAR(100),
    Notes TEXT, Date DATETIME, User_ID VARCHAR(255))
    UPDATE T_DocumentPersonal d SET d.DocType_ID = NoteType_ID, d.Description = Title, d.Content = Notes,
        d.dtCreate = Date, d.User_ID = User_ID
    WHERE d.DocumentPersonal_ID = Note_ID AND d.CLID = CLID AND d.sDocPath IS NULL //
CREATE PROCEDURE cs4_DeleteNotes(Notes_ID VARCHAR(255))
    DELETE FROM T_DocumentPersonal WHERE DocumentPersonal_ID = Notes_ID AND sDocPath IS NULL //
-- The client's notes, or one of them; '0' for all.
CREATE PROCEDURE cs4_GetNotes(CLID VARCHAR(255), NoteID VARCHAR(255))
    SELECT d.DocumentPersonal_ID, d.CLID, d.User_ID, d.DocType_ID, d.Description, d.Content, d.dtCreate
    FROM T_DocumentPersonal d
    WHERE d.CLID = CLID AND d.sDocPath IS NULL AND (NoteID = '0' OR d.DocumentPersonal_ID = NoteID)
    ORDER BY d.dtCreate //

-- The documents folder of a client (its name; the path comes from the user's settings).
CREATE PROCEDURE cs4_InsertDocumentsFolder(DocumentPersonalID VARCHAR(255), CLID VARCHAR(255), FolderName VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT COALESCE(NULLIF(DocumentPersonalID, ''), UUID());
    INSERT INTO T_DocumentsFolder VALUES (NewID, CLID, FolderName);
    SELECT NewID AS DocumentsFolder_ID;
END //
CREATE PROCEDURE cs4_GetDocumentsFolder(ID VARCHAR(255), DocumentsFolderID VARCHAR(255))
    SELECT DocumentsFolder_ID, CLID, FolderName FROM T_DocumentsFolder
    WHERE CLID = ID AND (DocumentsFolderID = '0' OR DocumentsFolder_ID = DocumentsFolderID) //
-- Number: how many other clients' folders already have the name.
CREATE PROCEDURE cs3_CheckIfFolderNameExists(FolderName VARCHAR(255), CLID VARCHAR(255))
    SELECT COUNT(*) AS Number FROM T_DocumentsFolder f WHERE f.FolderName = FolderName AND f.CLID <> CLID //
CREATE PROCEDURE cs3_UpdateDocumentsFolder(FolderName VARCHAR(255), CLID VARCHAR(255))
    UPDATE T_DocumentsFolder f SET f.FolderName = FolderName WHERE f.CLID = CLID //

-- Duplicate a client for an archive. sp_CopyClientRows copies a table's rows of one client
-- to another, giving each copy a new key (KeyColumn) unless KeyColumn is NULL.
CREATE PROCEDURE sp_CopyClientRows(TableName VARCHAR(64), KeyColumn VARCHAR(64), OldClid CHAR(36), NewClid CHAR(36))
BEGIN
    SET @CopyOldClid = OldClid, @CopyNewClid = NewClid;
    DROP TEMPORARY TABLE IF EXISTS CopiedRows;
    EXECUTE IMMEDIATE CONCAT('CREATE TEMPORARY TABLE CopiedRows AS SELECT * FROM ', TableName, ' WHERE CLID = ?')
        USING @CopyOldClid;
    EXECUTE IMMEDIATE CONCAT('UPDATE CopiedRows SET CLID = ?',
        IF(KeyColumn IS NULL, '', CONCAT(', ', KeyColumn, ' = UUID()'))) USING @CopyNewClid;
    EXECUTE IMMEDIATE CONCAT('INSERT INTO ', TableName, ' SELECT * FROM CopiedRows');
    DROP TEMPORARY TABLE CopiedRows;
END //
-- The new client: a copy of the old one's client and contact rows, in the group given (the old
-- one's when none is) with the record type given. No row when there is no old client.
CREATE PROCEDURE sp_CreateClient(OldClid VARCHAR(255), UserGroup_CLID VARCHAR(255), RecordType_ID INT)
BEGIN
    DECLARE NewCLID CHAR(36) DEFAULT UUID();
    CALL sp_CopyClientRows('T_Client', NULL, OldClid, NewCLID);
    UPDATE T_Client c SET c.UserGroup_CLID = COALESCE(NULLIF(UserGroup_CLID, ''), c.UserGroup_CLID),
        c.RecordType_ID = RecordType_ID WHERE c.CLID = NewCLID;
    CALL sp_CopyClientRows('T_Contact', NULL, OldClid, NewCLID);
    CALL sp_CopyClientRows('T_CO', NULL, OldClid, NewCLID);
    SELECT CLID AS NewCLID FROM T_Client WHERE CLID = NewCLID;
END //
-- The client's details: employment, addresses, phones, bank accounts, defaults and assumptions.
-- The FNA flag (always 0 from DuplicateClient) changes nothing here or in the tax copy.
CREATE PROCEDURE sp_DuplicateClientData(OldClid VARCHAR(255), NewClid VARCHAR(255), FNA BOOLEAN)
BEGIN
    CALL sp_CopyClientRows('T_ClientCo', NULL, OldClid, NewClid);
    CALL sp_CopyClientRows('T_Address', 'Address_ID', OldClid, NewClid);
    CALL sp_CopyClientRows('T_ClientPhone', 'ClientPhone_ID', OldClid, NewClid);
    CALL sp_CopyClientRows('T_Bank', 'PKBank_ID', OldClid, NewClid);
    CALL sp_CopyClientRows('T_ClientDefaults', NULL, OldClid, NewClid);
    INSERT INTO T_ClientAssumptions (CLID, PlanType, AssumptionType, Value)
    SELECT NewClid, PlanType, AssumptionType, Value FROM T_ClientAssumptions WHERE CLID = OldClid;
END //
-- One activity (asset) of the old client copied to the new one under the new parent given;
-- NewParentActivityID (NewParentAssetID) is the copy's key.
CREATE PROCEDURE sp_DuplicateActivity(NewClid VARCHAR(255), OldClid VARCHAR(255), OldActivityID VARCHAR(255),
    NewParentID VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    DROP TEMPORARY TABLE IF EXISTS CopiedRows;
    CREATE TEMPORARY TABLE CopiedRows AS SELECT * FROM T_Activity WHERE Activity_ID = OldActivityID AND CLID = OldClid;
    UPDATE CopiedRows SET Activity_ID = NewID, CLID = NewClid, ParentActivity_ID = NewParentID;
    INSERT INTO T_Activity SELECT * FROM CopiedRows;
    DROP TEMPORARY TABLE CopiedRows;
    SELECT Activity_ID AS NewParentActivityID FROM T_Activity WHERE Activity_ID = NewID;
END //
CREATE PROCEDURE sp_DuplicateAssetData(NewClid VARCHAR(255), OldClid VARCHAR(255), OldAssetID VARCHAR(255),
    NewParentID VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    INSERT INTO T_Asset (Asset_ID, CLID, ParentAsset_ID, AssetType_ID, Description, Value)
    SELECT NewID, NewClid, NewParentID, AssetType_ID, Description, Value FROM T_Asset
    WHERE Asset_ID = OldAssetID AND CLID = OldClid;
    SELECT Asset_ID AS NewParentAssetID FROM T_Asset WHERE Asset_ID = NewID;
END //
CREATE PROCEDURE sp_DuplicateTaxData(NewClid VARCHAR(255), OldClid VARCHAR(255), OldProposalID VARCHAR(255), FNA BOOLEAN)
    INSERT INTO tblProposal (ProposalID, ClientID, Description, TaxYear, Income, Tax)
    SELECT UUID(), NewClid, Description, TaxYear, Income, Tax FROM tblProposal
    WHERE ProposalID = OldProposalID AND ClientID = OldClid //
CREATE PROCEDURE cs4_InsertArchiveRelationship(CLID VARCHAR(255), ArchiveCLID VARCHAR(255), ArchiveDesc VARCHAR(50),
    ArchiveComments VARCHAR(255), ArchiveDate DATETIME, User_ID VARCHAR(255))
    INSERT INTO T_ClientArchive (CLID, ArchiveCLID, ArchiveDesc, ArchiveComments, ArchiveDate, User_ID)
    VALUES (CLID, ArchiveCLID, ArchiveDesc, ArchiveComments, ArchiveDate, User_ID) //

-- Lead details, one row per activity.
CREATE PROCEDURE cs4_InsertLeadDetail(ActivityID VARCHAR(255), BusUntCD VARCHAR(2), LeadTypCD VARCHAR(2), SrcCD INT,
    PolTypCD VARCHAR(2), LeadNR INT, CollatSecurFlg VARCHAR(1), ClmAmt DOUBLE, DthDt DATETIME, SubmitDt DATETIME,
    BenAmt1 DOUBLE, BenTypCD1 VARCHAR(5), BenAmt2 DOUBLE, BenTypCD2 VARCHAR(5), BenAmt3 DOUBLE, BenTypCD3 VARCHAR(5),
    BenAmt4 DOUBLE, BenTypCD4 VARCHAR(5), DceasBirthDt DATETIME, DceasNM VARCHAR(25), DceasPtyNr VARCHAR(8),
    LettCD VARCHAR(4), ContFlg VARCHAR(1), MatrtyDt DATETIME, PolNr VARCHAR(12), CampaignNM VARCHAR(50),
    RgnCD VARCHAR(10), OrphanFlg VARCHAR(1), MthTaxFrAmt DOUBLE, AnnlTaxFrAmt DOUBLE, EvtTypCd VARCHAR(15),
    Usual_Intermediary_DisplayName VARCHAR(255), Usual_Intermediary_Number VARCHAR(8), CVI_Val VARCHAR(50),
    App_Date DATETIME, BenAmt5 DOUBLE, BenTypCD5 VARCHAR(5))
BEGIN
    INSERT INTO T_LeadDetail VALUES (ActivityID, BusUntCD, LeadTypCD, SrcCD, PolTypCD, LeadNR, CollatSecurFlg, ClmAmt,
        DthDt, SubmitDt, BenAmt1, BenTypCD1, BenAmt2, BenTypCD2, BenAmt3, BenTypCD3, BenAmt4, BenTypCD4, DceasBirthDt,
        DceasNM, DceasPtyNr, LettCD, ContFlg, MatrtyDt, PolNr, CampaignNM, RgnCD, OrphanFlg, MthTaxFrAmt, AnnlTaxFrAmt,
        EvtTypCd, Usual_Intermediary_DisplayName, Usual_Intermediary_Number, CVI_Val, App_Date, BenAmt5, BenTypCD5);
    SELECT ActivityID AS Activity_ID;
END //
CREATE PROCEDURE cs4_UpdateLeadDetail(ActivityID VARCHAR(255), BusUntCD VARCHAR(2), LeadTypCD VARCHAR(2), SrcCD INT,
    PolTypCD VARCHAR(2), LeadNR INT, CollatSecurFlg VARCHAR(1), ClmAmt DOUBLE, DthDt DATETIME, SubmitDt DATETIME,
    BenAmt1 DOUBLE, BenTypCD1 VARCHAR(5), BenAmt2 DOUBLE, BenTypCD2 VARCHAR(5), BenAmt3 DOUBLE, BenTypCD3 VARCHAR(5),
    BenAmt4 DOUBLE, BenTypCD4 VARCHAR(5), DceasBirthDt DATETIME, DceasNM VARCHAR(25), DceasPtyNr VARCHAR(8),
    LettCD VARCHAR(4), ContFlg VARCHAR(1), MatrtyDt DATETIME, PolNr VARCHAR(12), CampaignNM VARCHAR(50),
    RgnCD VARCHAR(10), OrphanFlg VARCHAR(1), MthTaxFrAmt DOUBLE, AnnlTaxFrAmt DOUBLE, EvtTypCd VARCHAR(15),
    Usual_Intermediary_DisplayName VARCHAR(255), Usual_Intermediary_Number VARCHAR(8), CVI_Val VARCHAR(50),
    App_Date DATETIME, BenAmt5 DOUBLE, BenTypCD5 VARCHAR(5))
    UPDATE T_LeadDetail l SET l.Bus_Unt_CD = BusUntCD, l.Lead_Typ_CD = LeadTypCD, l.SRC_CD = SrcCD,
        l.Pol_Typ_CD = PolTypCD, l.Lead_NR = LeadNR, l.Collat_Secur_Flg = CollatSecurFlg, l.Clm_Amt = ClmAmt,
        l.Dth_Dt = DthDt, l.Submit_Dt = SubmitDt, l.1st_Ben_Amt = BenAmt1, l.1st_Ben_Typ_CD = BenTypCD1,
        l.2nd_Ben_Amt = BenAmt2, l.2nd_Ben_Typ_CD = BenTypCD2, l.3rd_Ben_Amt = BenAmt3, l.3rd_Ben_Typ_CD = BenTypCD3,
        l.4th_Ben_Amt = BenAmt4, l.4th_Ben_Typ_CD = BenTypCD4, l.Dceas_Birth_Dt = DceasBirthDt, l.Dceas_NM = DceasNM,
        l.Dceas_Pty_Nr = DceasPtyNr, l.Lett_CD = LettCD, l.Cont_Flg = ContFlg, l.Matrty_Dt = MatrtyDt, l.Pol_Nr = PolNr,
        l.Campaign_Nm = CampaignNM, l.Rgn_CD = RgnCD, l.Orphan_Flg = OrphanFlg, l.Mth_Tax_Fr_Amt = MthTaxFrAmt,
        l.Annl_Tax_Fr_Amt = AnnlTaxFrAmt, l.Evt_Typ_Cd = EvtTypCd,
        l.Usual_Intermediary_DisplayName = Usual_Intermediary_DisplayName,
        l.Usual_Intermediary_Number = Usual_Intermediary_Number, l.CVI = CVI_Val, l.APP_DT = App_Date,
        l.FIFTH_BEN_AMT = BenAmt5, l.FIFTH_BEN_TYP_CD = BenTypCD5
    WHERE l.Activity_ID = ActivityID //
CREATE PROCEDURE cs4_DeleteLeadDetail(Activity_ID VARCHAR(255))
    DELETE FROM T_LeadDetail WHERE T_LeadDetail.Activity_ID = Activity_ID //
CREATE PROCEDURE cs4_GetLeadDetail(Activity_ID VARCHAR(255))
    SELECT * FROM T_LeadDetail WHERE T_LeadDetail.Activity_ID = Activity_ID //
-- A row only when the lead's activity is completed.
CREATE PROCEDURE cs4_GetLeadCompleted(ActivityID VARCHAR(255))
    SELECT l.Activity_ID, a.CompletedDate FROM T_LeadDetail l INNER JOIN T_Activity a ON a.Activity_ID = l.Activity_ID
    WHERE l.Activity_ID = ActivityID AND a.CompletedDate IS NOT NULL //

-- Activities. Blank texts come as '' (NVarChar) and are kept as NULL; the database keeps
-- LastUpdateDate. The lists leave deleted activities out and a blank filter out.
CREATE PROCEDURE cs4_InsertActivity(User_CLID VARCHAR(255), CLID VARCHAR(255), Supplier_CLID VARCHAR(255),
    ParentActivity_ID VARCHAR(255), ActivityType_ID INT, Description TEXT, StartDate DATETIME, DueDate DATETIME,
    DueTime DATETIME, ReminderDate DATETIME, ReminderTime DATETIME, CompletedDate DATETIME, LastUpdateDate DATETIME,
    Priority TINYINT UNSIGNED, Private BOOLEAN, Deleted BOOLEAN, ForwardStatus_ID INT, fRead BOOLEAN, TotalHours DOUBLE,
    BillingHours DOUBLE, Milleage DOUBLE, BillingInformation VARCHAR(255), Todo_ID INT, UserRate DECIMAL(19,4),
    MileageRate DECIMAL(19,4), RemindMe BOOLEAN, CheckPoint_ID VARCHAR(255), ClientWorkflow_ID VARCHAR(255))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    INSERT INTO T_Activity VALUES (NewID, NULLIF(User_CLID, ''), NULLIF(CLID, ''), NULLIF(Supplier_CLID, ''),
        NULLIF(ParentActivity_ID, ''), ActivityType_ID, Description, StartDate, DueDate, DueTime, ReminderDate,
        ReminderTime, CompletedDate, NOW(), Priority, Private, Deleted, ForwardStatus_ID, fRead, TotalHours,
        BillingHours, Milleage, BillingInformation, Todo_ID, UserRate, MileageRate, RemindMe, NULLIF(CheckPoint_ID, ''),
        NULLIF(ClientWorkflow_ID, ''));
    SELECT NewID AS ActivityID;
END //
CREATE PROCEDURE cs4_UpdateActivity(Activity_ID VARCHAR(255), User_CLID VARCHAR(255), CLID VARCHAR(255),
    Supplier_CLID VARCHAR(255), ParentActivity_ID VARCHAR(255), ActivityType_ID INT, Description TEXT,
    StartDate DATETIME, DueDate DATETIME, DueTime DATETIME, ReminderDate DATETIME, ReminderTime DATETIME,
    CompletedDate DATETIME, LastUpdateDate DATETIME, Priority TINYINT UNSIGNED, Private BOOLEAN, Deleted BOOLEAN,
    ForwardStatus_ID INT, fRead BOOLEAN, TotalHours DOUBLE, BillingHours DOUBLE, Milleage DOUBLE,
    BillingInformation VARCHAR(255), Todo_ID INT, UserRate DECIMAL(19,4), MileageRate DECIMAL(19,4), RemindMe BOOLEAN,
    CheckPoint_ID VARCHAR(255), ClientWorkflow_ID VARCHAR(255))
    UPDATE T_Activity a SET a.User_Clid = NULLIF(User_CLID, ''), a.CLID = NULLIF(CLID, ''),
        a.Supplier_CLID = NULLIF(Supplier_CLID, ''), a.ParentActivity_ID = NULLIF(ParentActivity_ID, ''),
        a.ActivityType_ID = ActivityType_ID, a.Description = Description, a.StartDate = StartDate, a.DueDate = DueDate,
        a.DueTime = DueTime, a.ReminderDate = ReminderDate, a.ReminderTime = ReminderTime,
        a.CompletedDate = CompletedDate, a.LastUpdateDate = NOW(), a.Priority = Priority, a.Private = Private,
        a.Deleted = Deleted, a.ForwardStatus_ID = ForwardStatus_ID, a.fRead = fRead, a.TotalHours = TotalHours,
        a.BillingHours = BillingHours, a.Milleage = Milleage, a.BillingInformation = BillingInformation,
        a.Todo_ID = Todo_ID, a.UserRate = UserRate, a.MileageRate = MileageRate, a.RemindMe = RemindMe,
        a.CheckPoint_ID = NULLIF(CheckPoint_ID, ''), a.ClientWorkflow_ID = NULLIF(ClientWorkflow_ID, '')
    WHERE a.Activity_ID = Activity_ID //
CREATE PROCEDURE cs4_GetActivity(ID VARCHAR(255))
    SELECT * FROM T_Activity WHERE Activity_ID = ID //
CREATE PROCEDURE cs4_GetActivityByType(ID VARCHAR(255))
    SELECT * FROM T_Activity WHERE ActivityType_ID = ID AND Deleted = 0 ORDER BY DueDate, DueTime //
-- The user's activities, by client and supplier when given: List picks which ones (T today's
-- outstanding, O overdue, TO both, A all outstanding, P outstanding, H completed).
CREATE PROCEDURE sp_ListActivities(List VARCHAR(2), User_Clid VARCHAR(255), CLID VARCHAR(255),
    Supplier_CLID VARCHAR(255))
    SELECT a.* FROM T_Activity a
    WHERE a.Deleted = 0 AND (User_Clid = '' OR a.User_Clid = User_Clid) AND (CLID = '' OR a.CLID = CLID)
        AND (Supplier_CLID = '' OR a.Supplier_CLID = Supplier_CLID)
        AND (a.CompletedDate IS NULL) = (List <> 'H')
        AND CASE List WHEN 'T' THEN a.DueDate >= CURDATE() AND a.DueDate < CURDATE() + INTERVAL 1 DAY
            WHEN 'O' THEN a.DueDate < CURDATE() WHEN 'TO' THEN a.DueDate < CURDATE() + INTERVAL 1 DAY ELSE 1 END
    ORDER BY a.DueDate, a.DueTime //
CREATE PROCEDURE cs4_GetTodaysActivities(User_Clid VARCHAR(255), CLID VARCHAR(255), Supplier_CLID VARCHAR(255))
    CALL sp_ListActivities('T', User_Clid, CLID, Supplier_CLID) //
CREATE PROCEDURE cs4_GetOverdueActivities(User_Clid VARCHAR(255), CLID VARCHAR(255), Supplier_CLID VARCHAR(255))
    CALL sp_ListActivities('O', User_Clid, CLID, Supplier_CLID) //
CREATE PROCEDURE cs4_GetTodaysAndOverdueActivities(User_Clid VARCHAR(255), CLID VARCHAR(255), Supplier_CLID VARCHAR(255))
    CALL sp_ListActivities('TO', User_Clid, CLID, Supplier_CLID) //
CREATE PROCEDURE cs4_GetAllOutstandingActivities(User_Clid VARCHAR(255), CLID VARCHAR(255), Supplier_CLID VARCHAR(255))
    CALL sp_ListActivities('A', User_Clid, CLID, Supplier_CLID) //
CREATE PROCEDURE cs4_GetContactsPendingActivities(User_Clid VARCHAR(255), Clid VARCHAR(255), Supplier_CLID VARCHAR(255))
    CALL sp_ListActivities('P', User_Clid, Clid, Supplier_CLID) //
CREATE PROCEDURE cs4_GetContactsHistoryOfActivities(User_Clid VARCHAR(255), CLID VARCHAR(255), Supplier_CLID VARCHAR(255))
    CALL sp_ListActivities('H', User_Clid, CLID, Supplier_CLID) //
CREATE PROCEDURE cs4_InsertActivityLink(Activity_ID VARCHAR(255), LinkTable VARCHAR(50), LinkIDField VARCHAR(1000))
BEGIN
    DECLARE NewID CHAR(36) DEFAULT UUID();
    INSERT INTO T_ActivityLink VALUES (NewID, Activity_ID, LinkTable, LinkIDField);
    SELECT NewID AS ActivityLink_ID;
END //
-- One link by its own key, or the links of an activity.
CREATE PROCEDURE cs4_GetActivityLink(ID VARCHAR(255))
    SELECT * FROM T_ActivityLink WHERE ActivityLink_ID = ID OR Activity_ID = ID //
CREATE PROCEDURE cs4_UpdateActivityLink(ActivityLink_ID VARCHAR(255), Activity_ID VARCHAR(255), LinkTable VARCHAR(50),
    LinkIDField VARCHAR(1000))
    UPDATE T_ActivityLink l SET l.Activity_ID = Activity_ID, l.LinkTable = LinkTable, l.LinkIDField = LinkIDField
    WHERE l.ActivityLink_ID = ActivityLink_ID //

DELIMITER ;
