-- The database of the transfer-with-cost page.
SET NAMES utf8mb4;

CREATE TABLE property (
  AllowTranferWhenNoMaterialInStock INT NOT NULL,
  PrintDefaultCystalOrPrintOtherCystal INT NOT NULL,
  VATRate DECIMAL(10,2) NOT NULL,
  CurrencyDigit INT NOT NULL,
  QtyDigit INT NOT NULL
);
INSERT INTO property VALUES (0, 0, 7, 2, 2);

CREATE TABLE inventory (
  InventoryID INT PRIMARY KEY,
  InventoryName VARCHAR(100) NOT NULL
);

CREATE TABLE staffrole (
  StaffRoleID INT PRIMARY KEY,
  StaffRoleName VARCHAR(100) NOT NULL,
  CanCreateDocument TINYINT NOT NULL,
  CanApproveDocument TINYINT NOT NULL,
  CanCancelDocument TINYINT NOT NULL
);

CREATE TABLE staff (
  StaffID INT PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
);

-- The inventories in which a staff role may open a document type.
CREATE TABLE staffroleinventory (
  StaffRoleID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, DocumentTypeID, InventoryID)
);

-- The inventories that an inventory may send to with a document type.
CREATE TABLE inventoryview (
  InventoryID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  ToInventoryID INT NOT NULL,
  PRIMARY KEY (InventoryID, DocumentTypeID, ToInventoryID)
);

CREATE TABLE currentstaffaccessdocument (
  StaffID INT NOT NULL,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL
);

CREATE TABLE documenttype (
  DocumentTypeID INT PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  CanEditDocDetailOnlyAmount TINYINT NOT NULL
);

CREATE TABLE document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber INT NOT NULL,
  DocumentStatus INT NOT NULL,
  InventoryID INT NOT NULL,
  ToInventoryID INT NOT NULL,
  DocumentDate DATE NOT NULL,
  DueDate DATE NULL,
  DocumentNote VARCHAR(500) NOT NULL DEFAULT '',
  DocumentRefNumber VARCHAR(100) NOT NULL DEFAULT '',
  RefDocumentID INT NOT NULL DEFAULT 0,
  RefDocumentShopID INT NOT NULL DEFAULT 0,
  InsertStaffID INT NOT NULL,
  InsertDate DATETIME NOT NULL,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  UpdateDate DATETIME NULL,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  ApproveDate DATETIME NULL,
  CancelStaffID INT NOT NULL DEFAULT 0,
  CancelDate DATETIME NULL,
  PRIMARY KEY (DocumentID, ShopID)
);

CREATE TABLE material (
  MaterialID INT PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL UNIQUE,
  MaterialName VARCHAR(200) NOT NULL,
  MaterialTaxType INT NOT NULL
);

-- A material's units: stock in the unit is base stock * UnitLargeRatio / UnitSmallRatio.
CREATE TABLE materialunit (
  UnitID INT PRIMARY KEY,
  MaterialID INT NOT NULL,
  UnitName VARCHAR(100) NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL,
  UnitSmallRatio DECIMAL(18,4) NOT NULL,
  DefaultPrice DECIMAL(18,4) NOT NULL,
  IsDefault TINYINT NOT NULL
);

-- Stock on hand in the material's base unit.
CREATE TABLE materialstock (
  InventoryID INT NOT NULL,
  MaterialID INT NOT NULL,
  Qty DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (InventoryID, MaterialID)
);

CREATE TABLE docdetail (
  DocDetailID INT AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  UnitID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  PricePerUnit DECIMAL(18,4) NOT NULL,
  DiscountAmount DECIMAL(18,4) NOT NULL,
  DiscountPercent DECIMAL(18,4) NOT NULL,
  MaterialDiscount DECIMAL(18,4) NOT NULL,
  MaterialVATType INT NOT NULL,
  MaterialNetPrice DECIMAL(18,4) NOT NULL,
  MaterialVAT DECIMAL(18,4) NOT NULL,
  ExtraText1 TEXT NOT NULL
);
