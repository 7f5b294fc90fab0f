-- Tables of the promotion level pages and the seed that a first run needs.
CREATE TABLE Languages (
  LangID INT NOT NULL PRIMARY KEY,
  LangName VARCHAR(50) NOT NULL,
  Culture VARCHAR(10) NOT NULL
);
INSERT INTO Languages VALUES (1, 'English', 'en-US'), (2, 'ไทย', 'th-TH');

CREATE TABLE Property (
  PropertyID INT NOT NULL PRIMARY KEY,
  PropertyName VARCHAR(100) NOT NULL
);
INSERT INTO Property VALUES (1, 'Head office');

-- StaffPassword holds SHA2(password, 256).
CREATE TABLE Staffs (
  StaffID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  StaffCode VARCHAR(20) NOT NULL UNIQUE,
  StaffPassword CHAR(64) NOT NULL,
  LangID INT NOT NULL DEFAULT 1
);
INSERT INTO Staffs (StaffCode, StaffPassword, LangID) VALUES ('admin', SHA2('admin', 256), 1);

-- VoucherCategory 4 is a coupon, ReceiptUsage 2 gives it on the next receipt.
CREATE TABLE VoucherType (
  VoucherTypeID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  VHName VARCHAR(100) NOT NULL,
  VHNo VARCHAR(20) NOT NULL DEFAULT '',
  VoucherCategory INT NOT NULL DEFAULT 0,
  ReceiptUsage INT NOT NULL DEFAULT 0
);
INSERT INTO VoucherType (VHName, VHNo, VoucherCategory, ReceiptUsage) VALUES
  ('Coupon 10% off', 'C10', 4, 2), ('Free drink coupon', 'CFD', 4, 2), ('Gift voucher 500', 'G500', 1, 1);

CREATE TABLE PromotionPriceGroup (
  PriceGroupID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PromotionPriceName VARCHAR(200) NOT NULL,
  PercentDiscount DECIMAL(18,2) NOT NULL DEFAULT 0,
  DiscountAmount DECIMAL(18,2) NOT NULL DEFAULT 0,
  BonusProductAmount DECIMAL(18,2) NOT NULL DEFAULT 0,
  AmountType INT NOT NULL DEFAULT 0,
  Activated INT NOT NULL DEFAULT 1,
  NextReceiptCouponVoucherTypeID INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NOT NULL DEFAULT 0
);

CREATE TABLE Promotionlevels (
  PromotionLevelID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PriceGroupID INT NOT NULL,
  SubPriceGroupID INT NOT NULL,
  PromotionLevelStart DECIMAL(18,2) NOT NULL DEFAULT 0,
  PromotionLevelEnd DECIMAL(18,2) NOT NULL DEFAULT 0,
  AppliedOnlyInCurrentLevel INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NOT NULL DEFAULT 0
);
INSERT INTO PromotionPriceGroup (PromotionPriceName) VALUES ('Year end promotion');
INSERT INTO PromotionPriceGroup (PromotionPriceName, PercentDiscount, NextReceiptCouponVoucherTypeID) VALUES ('Buy 1000 to 4999', 5, 1);
INSERT INTO Promotionlevels (PriceGroupID, SubPriceGroupID, PromotionLevelStart, PromotionLevelEnd, AppliedOnlyInCurrentLevel) VALUES (1, 2, 1000, 4999, 1);
