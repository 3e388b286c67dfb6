-- Tables that the page "Adjust Ending Stock" and its libraries read and write.
CREATE TABLE property (
  PropertyID INT NOT NULL PRIMARY KEY,
  AllowTranferWhenNoMaterialInStock INT NOT NULL DEFAULT 2,
  MaterialQtyFormat VARCHAR(20) NOT NULL DEFAULT '###0.00',
  CloseAccountDate DATE NULL
);

CREATE TABLE inventory (
  InventoryID INT NOT NULL PRIMARY KEY,
  InventoryName VARCHAR(100) NOT NULL
);

CREATE TABLE staffrole (
  StaffRoleID INT NOT NULL PRIMARY KEY,
  StaffRoleName VARCHAR(100) NOT NULL,
  DefaultInventoryID INT NOT NULL,
  CanPODocument TINYINT NOT NULL DEFAULT 0,
  CanApproveDocument TINYINT NOT NULL DEFAULT 0,
  CanCancelDocument TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE staffroleinventory (
  StaffRoleID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, InventoryID)
);

CREATE TABLE staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
);

CREATE TABLE materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL UNIQUE,
  MaterialName VARCHAR(200) NOT NULL
);

-- UnitSmallRatio / UnitLargeRatio = how many of the material's smallest unit one of this unit holds
CREATE TABLE materialunit (
  MaterialID INT NOT NULL,
  UnitID INT NOT NULL,
  UnitName VARCHAR(50) NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1,
  UnitSmallRatio DECIMAL(18,4) NOT NULL DEFAULT 1,
  DefaultPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  IsDefault TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (MaterialID, UnitID)
);

-- MovementInStock: 1 adds to the stock of the document's inventory, -1 takes from it, 0 leaves it
CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  MovementInStock INT NOT NULL DEFAULT 0
);

CREATE TABLE stockcountmaterialsetting (
  StockCountTypeID INT NOT NULL,
  LangID INT NOT NULL
);

CREATE TABLE document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber INT NULL,
  DocumentDate DATE NOT NULL,
  DueDate DATE NULL,
  DocumentNote VARCHAR(500) NOT NULL DEFAULT '',
  DocumentStatus INT NOT NULL DEFAULT 0,
  InventoryID INT NOT NULL,
  ToInventoryID INT NOT NULL DEFAULT 0,
  InvoiceRef VARCHAR(50) NOT NULL DEFAULT '',
  DocumentIDRef INT NOT NULL DEFAULT 0,
  DocIDRefShopID INT NOT NULL DEFAULT 0,
  InsertStaffID INT NOT NULL DEFAULT 0,
  InsertDate DATETIME NULL,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  UpdateDate DATETIME NULL,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  ApproveDate DATETIME NULL,
  CancelStaffID INT NOT NULL DEFAULT 0,
  CancelDate DATETIME NULL,
  PRIMARY KEY (DocumentID, ShopID)
);

CREATE TABLE docdetail (
  DocDetailID INT NOT NULL,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductUnit DECIMAL(18,4) NOT NULL DEFAULT 1,
  ProductAmount DECIMAL(18,4) NOT NULL DEFAULT 0,
  ProductPricePerUnit DECIMAL(18,4) NOT NULL DEFAULT 0,
  ProductTaxType INT NOT NULL DEFAULT 0,
  UnitName VARCHAR(50) NOT NULL DEFAULT '',
  UnitSmallAmount DECIMAL(18,4) NOT NULL DEFAULT 0,
  UnitID INT NOT NULL DEFAULT 0,
  ProductNetPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  AdjustLinkGroup INT NOT NULL DEFAULT 0,
  ExtraText1 VARCHAR(500) NOT NULL DEFAULT '',
  ExtraText2 VARCHAR(500) NOT NULL DEFAULT '',
  PRIMARY KEY (DocDetailID, DocumentID, ShopID)
);
