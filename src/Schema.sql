-- Tables that OtherPaymentSQL reads and the card terminal writes. Rows are keyed by
-- (TransactionID, ComputerID). ExpireDate columns hold text yyyy/MM/dd.
CREATE TABLE IF NOT EXISTS OrderTransactionFront (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, SaleDate DATE NOT NULL,
  PRIMARY KEY (TransactionID, ComputerID));

CREATE TABLE IF NOT EXISTS Session (
  SessionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, ComputerID INT NOT NULL, SessionDate DATE NOT NULL);

CREATE TABLE IF NOT EXISTS PayType (
  TypeID INT NOT NULL PRIMARY KEY, PayTypeCode VARCHAR(20) NOT NULL DEFAULT '',
  DisplayName VARCHAR(100) NOT NULL DEFAULT '', IsVAT TINYINT NOT NULL DEFAULT 0,
  IsOtherReceipt TINYINT NOT NULL DEFAULT 0, IsPrepaid TINYINT NOT NULL DEFAULT 0,
  IsRequire TINYINT NOT NULL DEFAULT 0, IsOpenDrawer TINYINT NOT NULL DEFAULT 0,
  NotCheckSamePaymentDetail TINYINT NOT NULL DEFAULT 0, IsDisplayNameByOriginalPayType TINYINT NOT NULL DEFAULT 0,
  PrepaidDiscountPercent DECIMAL(5,2) NOT NULL DEFAULT 0, PayTypeGroupID INT NOT NULL DEFAULT 0,
  DefaultPayPrice DECIMAL(12,2) NOT NULL DEFAULT 0, IsFixPrice TINYINT NOT NULL DEFAULT 0,
  MaxNoPayInTransaction INT NOT NULL DEFAULT 0, PayTypeFunction INT NOT NULL DEFAULT 0,
  CanEditDeletePaymentInMultiple TINYINT NOT NULL DEFAULT 0, PayTypeOrdering INT NOT NULL DEFAULT 0,
  ConvertPayTypeTo INT NOT NULL DEFAULT 0, EDCType INT NOT NULL DEFAULT 0,
  MinimumCanPayPrice DECIMAL(12,2) NOT NULL DEFAULT 0, MaximumCanPayPrice DECIMAL(12,2) NOT NULL DEFAULT 0,
  NoPrintReceiptCopy TINYINT NOT NULL DEFAULT 0, IsVoidFromEDC TINYINT NOT NULL DEFAULT 0,
  PayTypeProperty VARCHAR(255) NOT NULL DEFAULT '');

CREATE TABLE IF NOT EXISTS TSC_PaymentTransaction (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, TerminalID VARCHAR(20), TSC_TransactionNo VARCHAR(30),
  SVC_CardNo VARCHAR(30), PayPurse DECIMAL(12,2) NOT NULL DEFAULT 0, NewPurse DECIMAL(12,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID));

CREATE TABLE IF NOT EXISTS TSC_VoidTransaction (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, TerminalID VARCHAR(20), TSC_TransactionNo VARCHAR(30),
  SVC_CardNo VARCHAR(30), ReceiptNo VARCHAR(30),
  PRIMARY KEY (TransactionID, ComputerID));

CREATE TABLE IF NOT EXISTS TSC_RedeemCouponDetail (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, RedeemCouponID INT NOT NULL,
  CouponName VARCHAR(100), ExpireDate VARCHAR(10), RedeemQtyCoupon INT NOT NULL DEFAULT 0, NewQtyCoupon INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID, RedeemCouponID));

CREATE TABLE IF NOT EXISTS TSC_RedeemPointDetail (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, RedeemPointID INT NOT NULL,
  RedeemQtyPoint INT NOT NULL DEFAULT 0, NewQtyPoint INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID, RedeemPointID));

CREATE TABLE IF NOT EXISTS TSC_IssueCouponDetail (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, IssueCouponID INT NOT NULL,
  CouponName VARCHAR(100), ExpireDate VARCHAR(10), IssueQtyCoupon INT NOT NULL DEFAULT 0, NewQtyCoupon INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID, IssueCouponID));

CREATE TABLE IF NOT EXISTS TSC_IssuePointDetail (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, IssuePointID INT NOT NULL,
  IssueQtyPoint INT NOT NULL DEFAULT 0, NewQtyPoint INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID, IssuePointID));

CREATE TABLE IF NOT EXISTS TSC_TransactionFooter (
  TransactionID INT NOT NULL, ComputerID INT NOT NULL, LineID INT NOT NULL, LineText VARCHAR(255),
  PRIMARY KEY (TransactionID, ComputerID, LineID));
