-- Stand-in for the retail application's database: the tables that the bill-print procedures
-- and helpers read. Text columns default to '' so every XML attribute is present.
CREATE TABLE IF NOT EXISTS Setup (ClientName VARCHAR(100) NOT NULL);

CREATE TABLE IF NOT EXISTS Store (
  StoreCode INT PRIMARY KEY,
  StoreName VARCHAR(100) NOT NULL DEFAULT '', StoreBrandName VARCHAR(100) NOT NULL DEFAULT '',
  Address1 VARCHAR(100) NOT NULL DEFAULT '', Address2 VARCHAR(100) NOT NULL DEFAULT '', Address3 VARCHAR(100) NOT NULL DEFAULT '',
  CityName VARCHAR(50) NOT NULL DEFAULT '', Pincode VARCHAR(10) NOT NULL DEFAULT '', StateName VARCHAR(50) NOT NULL DEFAULT '',
  CountryName VARCHAR(50) NOT NULL DEFAULT '', Mobile VARCHAR(20) NOT NULL DEFAULT '', LandLine VARCHAR(20) NOT NULL DEFAULT '',
  Fax VARCHAR(20) NOT NULL DEFAULT '', Email VARCHAR(100) NOT NULL DEFAULT '', CIN VARCHAR(30) NOT NULL DEFAULT '',
  GSTIN VARCHAR(15) NOT NULL DEFAULT '',
  `Precision` INT NOT NULL DEFAULT 2, QtyPrecision INT NOT NULL DEFAULT 0);

CREATE TABLE IF NOT EXISTS StoreOption (
  StoreCode INT, ParamKey VARCHAR(50), OptionValue VARCHAR(100) NOT NULL,
  PRIMARY KEY (StoreCode, ParamKey));

CREATE TABLE IF NOT EXISTS Customer (
  CustomerCode INT PRIMARY KEY, CustomerName VARCHAR(100) NOT NULL DEFAULT '',
  CAAddress1 VARCHAR(100) NOT NULL DEFAULT '', CAAddress2 VARCHAR(100) NOT NULL DEFAULT '', CAAddress3 VARCHAR(100) NOT NULL DEFAULT '',
  CACityName VARCHAR(50) NOT NULL DEFAULT '', CAPinCode VARCHAR(10) NOT NULL DEFAULT '', CAMobile VARCHAR(20) NOT NULL DEFAULT '',
  CALandLine VARCHAR(20) NOT NULL DEFAULT '', CIN VARCHAR(30) NOT NULL DEFAULT '', GSTNumber VARCHAR(15) NOT NULL DEFAULT '');

-- TransId 1 is a sale, 2 a return; TaxType 1 CGST + SGST, 2 IGST, 3 CGST + UTGST;
-- TransactionValidity 1 marks a cancelled bill; CustomerCode 0 or NULL (printed empty) a walk-in bill.
CREATE TABLE IF NOT EXISTS BillHeader (
  StoreCode INT, BillDate DATE, BillSeries VARCHAR(10), BillNumber INT,
  TerminalNumber INT NOT NULL, TransId INT NOT NULL DEFAULT 1, TaxType INT NOT NULL DEFAULT 1,
  TransactionValidity INT NOT NULL DEFAULT 0, CustomerCode INT DEFAULT 0,
  PODState VARCHAR(10) NOT NULL DEFAULT '', PODStateName VARCHAR(50) NOT NULL DEFAULT '',
  PODAddress1 VARCHAR(100) NOT NULL DEFAULT '', PODAddress2 VARCHAR(100) NOT NULL DEFAULT '', PODAddress3 VARCHAR(100) NOT NULL DEFAULT '',
  PODPinCode VARCHAR(10) NOT NULL DEFAULT '', BillTime VARCHAR(8) NOT NULL DEFAULT '', BillAmount DECIMAL(12,2) NOT NULL,
  AdditionalInformation VARCHAR(200) NOT NULL DEFAULT '', Remarks VARCHAR(200) NOT NULL DEFAULT '',
  PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber));

-- Amounts of a return are negative. For TaxType 2 the IGST rate and amount stand in CSTValue
-- and CGSTAmount.
CREATE TABLE IF NOT EXISTS BillDetail (
  StoreCode INT, BillDate DATE, BillSeries VARCHAR(10), BillNumber INT, SNo INT,
  ProductName VARCHAR(100) NOT NULL, HSNCode VARCHAR(10) NOT NULL DEFAULT '', Quantity DECIMAL(12,3) NOT NULL,
  Price DECIMAL(12,2) NOT NULL, MRPNew DECIMAL(12,2) NOT NULL DEFAULT 0, BaseValue DECIMAL(12,2) NOT NULL,
  Discount1 DECIMAL(12,2) NOT NULL DEFAULT 0, CSTValue DECIMAL(5,2) NOT NULL DEFAULT 0, CGSTAmount DECIMAL(12,2) NOT NULL DEFAULT 0,
  LSTValue DECIMAL(5,2) NOT NULL DEFAULT 0, SGSTAmount DECIMAL(12,2) NOT NULL DEFAULT 0, CESSAmount DECIMAL(12,2) NOT NULL DEFAULT 0,
  TaxAmount DECIMAL(12,2) NOT NULL DEFAULT 0, TransactionAmount DECIMAL(12,2) NOT NULL,
  AlternateProductCodes VARCHAR(50) NOT NULL DEFAULT '', ConfigColName VARCHAR(30) NOT NULL DEFAULT '', ConfigCol VARCHAR(30) NOT NULL DEFAULT '',
  PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber, SNo));

-- IsDiscount 1 marks a coupon or voucher given as a discount rather than as payment.
CREATE TABLE IF NOT EXISTS BillPayment (
  StoreCode INT, BillDate DATE, BillSeries VARCHAR(10), BillNumber INT, SNo INT,
  IsDiscount INT NOT NULL DEFAULT 0, PaymentMode VARCHAR(20) NOT NULL, ModeReference VARCHAR(50) NOT NULL DEFAULT '',
  ModeType VARCHAR(30) NOT NULL DEFAULT '', Amount DECIMAL(12,2) NOT NULL,
  PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber, SNo));
