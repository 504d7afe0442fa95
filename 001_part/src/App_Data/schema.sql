-- The loan database: the tables and columns that the pages' SQL and the report formulas name.
-- Plain SQL that SQL Server and SQLite both take. UserMast.UserDept holds the hex MD5 of the
-- password (GlobalFunction.getPassword); UserLevel is Clerk, Supervisor, Manager or Admin.
CREATE TABLE UserMast (
    UserID VARCHAR(20) NOT NULL PRIMARY KEY,
    UserName VARCHAR(50) NOT NULL DEFAULT '',
    UserDept VARCHAR(32) NOT NULL,
    UserLevel VARCHAR(20) NOT NULL,
    Special INT NOT NULL DEFAULT 0,
    CompCode VARCHAR(10) NOT NULL
);
CREATE TABLE CompMast (CompCode VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE LoanTypeMast (LoanTypeID VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE AdvertiseMast (AdvertiseID VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE LoanGroupMast (LoanGroupID VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE CampanyCategory (CompCatCode VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE CustRaceMast (CustRaceID VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE AreaMast (AreaCode VARCHAR(10) NOT NULL PRIMARY KEY);
CREATE TABLE CustMast (
    CustID VARCHAR(20) NOT NULL PRIMARY KEY,
    CustName VARCHAR(100) NOT NULL DEFAULT '',
    CustNickName VARCHAR(50) NULL,
    CustNIC VARCHAR(20) NULL,
    CustAdd1 VARCHAR(100) NULL,
    CustAdd2 VARCHAR(100) NULL,
    CustAdd3 VARCHAR(100) NULL,
    CustTel1 VARCHAR(20) NULL,
    CustTel2 VARCHAR(20) NULL,
    CustHP1 VARCHAR(20) NULL,
    CustHP2 VARCHAR(20) NULL,
    Pic1 VARCHAR(255) NULL,
    TrxDate DATETIME NULL,
    TotLoan MONEY NULL,
    TotLoanBal MONEY NULL,
    CompCatCode VARCHAR(10) NULL,
    CustRaceID VARCHAR(10) NULL,
    AreaCode VARCHAR(10) NULL
);
CREATE TABLE LoanMast (
    LoanID VARCHAR(20) NOT NULL PRIMARY KEY,
    CustID VARCHAR(20) NOT NULL,
    CompCode VARCHAR(10) NULL,
    TrxDate DATETIME NULL,
    LoanAmt MONEY NULL,
    ProcessFee MONEY NULL,
    DepositAmt MONEY NULL,
    PayOutAmt MONEY NULL,
    LoanAmt2 MONEY NULL,
    InstallmentAmt MONEY NULL,
    LoanBal MONEY NULL,
    LoanTerm INT NULL,
    LoanTypeID VARCHAR(10) NULL,
    Memo1 VARCHAR(100) NULL,
    Memo2 VARCHAR(100) NULL,
    Memo3 VARCHAR(100) NULL,
    Memo4 VARCHAR(100) NULL,
    Memo5 VARCHAR(100) NULL,
    LoanGroupID VARCHAR(10) NULL,
    OldLoanCode VARCHAR(20) NULL,
    AdvertiseID VARCHAR(10) NULL,
    NextDueDate DATETIME NULL
);
CREATE TABLE SchMast (
    SchID INT NOT NULL,
    LoanID VARCHAR(20) NOT NULL,
    DueDate DATETIME NOT NULL,
    PayableAmt MONEY NULL,
    Payment MONEY NULL,
    PRIMARY KEY (LoanID, SchID)
);
CREATE TABLE PaymentMast (
    PayID VARCHAR(20) NOT NULL PRIMARY KEY,
    SchID INT NULL,
    LoanID VARCHAR(20) NOT NULL,
    CustID VARCHAR(20) NOT NULL,
    PayDate DATETIME NOT NULL,
    PayAmt MONEY NULL
);
CREATE TABLE RefererMast (
    CustID VARCHAR(20) NOT NULL,
    RefererName VARCHAR(100) NOT NULL,
    RefererNIC VARCHAR(20) NULL,
    RefererOIC VARCHAR(20) NULL,
    RefererRelationship VARCHAR(50) NULL,
    RefererComp VARCHAR(100) NULL,
    RefererCompBiz VARCHAR(100) NULL,
    RefererCompPos VARCHAR(50) NULL,
    RefererCompIncome MONEY NULL,
    RefererCompAdd1 VARCHAR(100) NULL,
    RefererCompAdd2 VARCHAR(100) NULL,
    RefererCompAdd3 VARCHAR(100) NULL,
    RefererCompTel1 VARCHAR(20) NULL,
    RefererCompFax1 VARCHAR(20) NULL,
    RefererHP1 VARCHAR(20) NULL
);
