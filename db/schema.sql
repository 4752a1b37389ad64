-- The tables and columns that the promotion link page reads and writes, with sample rows.

CREATE TABLE PromotionPriceGroup (
  PriceGroupID INT NOT NULL PRIMARY KEY,
  TypeID INT NOT NULL DEFAULT 0,
  PercentDiscount DECIMAL(18,2) NOT NULL DEFAULT 0,
  DiscountAmount DECIMAL(18,2) NOT NULL DEFAULT 0,
  OverPrice DECIMAL(18,2) NULL,
  AmountType INT NOT NULL DEFAULT 0,
  NPromotionBaseOn INT NULL,
  NPromotionAmountTypeProduct INT NULL,
  DiscountFromMinPriceTOMax INT NOT NULL DEFAULT 0,
  ProductAmount INT NOT NULL DEFAULT 0,
  PriceAmount DECIMAL(18,2) NOT NULL DEFAULT 0,
  BonusProductAmount INT NOT NULL DEFAULT 0,
  PriceType INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NULL
);

CREATE TABLE PromotionLink (
  PriceGroupID INT NOT NULL,
  LinkID INT NOT NULL,
  PRIMARY KEY (PriceGroupID, LinkID)
);

CREATE TABLE PromotionProducts (
  PriceGroupID INT NOT NULL,
  ProductID INT NOT NULL,
  PRIMARY KEY (PriceGroupID, ProductID)
);

CREATE TABLE PromotionBonusProduct (
  PriceGroupID INT NOT NULL,
  ProductID INT NOT NULL,
  PRIMARY KEY (PriceGroupID, ProductID)
);

CREATE TABLE PromotionDiscount (
  PriceGroupID INT NOT NULL,
  ProductID INT NOT NULL,
  PRIMARY KEY (PriceGroupID, ProductID)
);

CREATE TABLE PromotionDiscountType (
  TypeID INT NOT NULL PRIMARY KEY,
  Description VARCHAR(100) NOT NULL
);

CREATE TABLE MemberGroup (
  MemberGroupID INT NOT NULL PRIMARY KEY,
  MemberGroupName VARCHAR(100) NOT NULL
);

CREATE TABLE StaffRole (
  StaffRoleID INT NOT NULL PRIMARY KEY,
  StaffRoleName VARCHAR(100) NOT NULL
);

CREATE TABLE VoucherType (
  VoucherTypeID INT NOT NULL PRIMARY KEY,
  VHName VARCHAR(100) NOT NULL,
  TypeID INT NOT NULL
);

CREATE TABLE Language (
  LangID INT NOT NULL PRIMARY KEY,
  CultureName VARCHAR(20) NOT NULL
);

CREATE TABLE Property (
  PropertyID INT NOT NULL PRIMARY KEY,
  PropertyName VARCHAR(100) NOT NULL
);

INSERT INTO PromotionDiscountType (TypeID, Description) VALUES
  (1, 'Member group'), (2, 'Every customer'), (3, 'Staff role'), (4, 'Coupon'), (5, 'Voucher');
INSERT INTO Language (LangID, CultureName) VALUES (1, 'en-US'), (2, 'th-TH');
INSERT INTO Property (PropertyID, PropertyName) VALUES (1, 'Head office');

INSERT INTO MemberGroup (MemberGroupID, MemberGroupName) VALUES (1, 'Silver'), (2, 'Gold'), (3, 'Platinum');
INSERT INTO StaffRole (StaffRoleID, StaffRoleName) VALUES (1, 'Cashier'), (2, 'Manager'), (3, 'Waiter');
INSERT INTO VoucherType (VoucherTypeID, VHName, TypeID) VALUES
  (11, 'Coupon 10%', 4), (12, 'Coupon 50 Baht', 4), (21, 'Gift voucher 100', 5), (22, 'Gift voucher 500', 5);

-- 1: 10 percent for two member groups; 2: staff role 1; 3: every customer, nothing set yet.
INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, PercentDiscount) VALUES (1, 1, 10), (2, 3, 0), (3, 2, 0);
INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (1, 2), (1, 3), (2, 1);
