-- Stand-in for the back office's master data (it is not part of this page): settings, inventories,
-- staff roles with their rights, staff, materials with units, document types, and the approved
-- carried-forward stock documents (type 10) of last month and of this month. Dates follow CURDATE().
INSERT INTO property (PropertyID, AllowTranferWhenNoMaterialInStock, MaterialQtyFormat, CloseAccountDate) VALUES (1, 2, '###0.00', NULL);

INSERT INTO inventory (InventoryID, InventoryName) VALUES
  (1, 'Head Office'), (2, 'Branch Siam'), (3, 'Branch Silom');

INSERT INTO staffrole (StaffRoleID, StaffRoleName, DefaultInventoryID, CanPODocument, CanApproveDocument, CanCancelDocument) VALUES
  (1, 'Manager', 1, 1, 1, 1),
  (2, 'Clerk', 1, 1, 0, 0);
INSERT INTO staffroleinventory (StaffRoleID, InventoryID) VALUES (1, 1), (1, 2), (1, 3), (2, 1), (2, 2);

INSERT INTO staffs (StaffID, StaffRoleID, StaffFirstName, StaffLastName) VALUES
  (1, 1, 'Somchai', 'Jaidee'), (2, 2, 'Suda', 'Rakdee'), (3, 2, 'Malee', 'Srisuk');

INSERT INTO materials (MaterialID, MaterialCode, MaterialName) VALUES
  (1, 'M001', 'Sugar'), (2, 'M002', 'Fresh milk'), (3, 'M003', 'Coffee beans');
INSERT INTO materialunit (MaterialID, UnitID, UnitName, UnitLargeRatio, UnitSmallRatio, DefaultPrice, IsDefault) VALUES
  (1, 1, 'Kg', 1, 1, 20, 1), (1, 2, 'Sack', 1, 50, 1000, 0),
  (2, 3, 'Bottle', 1, 1, 25, 1), (2, 4, 'Box', 1, 12, 300, 0),
  (3, 5, 'Gram', 1, 1, 0.5, 0), (3, 6, 'Bag', 1, 1000, 500, 1);

INSERT INTO documenttype (DocumentTypeID, DocumentTypeName, MovementInStock) VALUES
  (7, 'Stock Count', 0), (10, 'Carried-forward Stock', 1), (22, 'Waste', -1),
  (53, 'Adjust Ending Stock of Last Month', 1), (54, 'Adjust Ending Stock', 1);
INSERT INTO stockcountmaterialsetting (StockCountTypeID, LangID) VALUES (7, 1);

SET @lastMonth = DATE_FORMAT(CURDATE() - INTERVAL 1 MONTH, '%Y-%m-01');
SET @thisMonth = DATE_FORMAT(CURDATE(), '%Y-%m-01');
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, InventoryID, InsertStaffID, InsertDate, ApproveStaffID, ApproveDate) VALUES
  (1, 1, 10, 1, @lastMonth, 2, 1, 1, @lastMonth, 1, @lastMonth),
  (2, 1, 22, 1, @lastMonth + INTERVAL 14 DAY, 2, 1, 1, @lastMonth, 1, @lastMonth),
  (3, 1, 10, 2, @thisMonth, 2, 1, 1, @thisMonth, 1, @thisMonth),
  (1, 2, 10, 1, @lastMonth, 2, 2, 1, @lastMonth, 1, @lastMonth),
  (2, 2, 10, 2, @thisMonth, 2, 2, 1, @thisMonth, 1, @thisMonth);
INSERT INTO docdetail (DocDetailID, DocumentID, ShopID, ProductID, ProductUnit, ProductAmount, ProductPricePerUnit, UnitName, UnitSmallAmount, UnitID, ProductNetPrice) VALUES
  (1, 1, 1, 1, 1, 100, 20, 'Kg', 100, 1, 2000),
  (2, 1, 1, 2, 1, 48, 25, 'Bottle', 48, 3, 1200),
  (3, 1, 1, 3, 1000, 5, 500, 'Bag', 5000, 6, 2500),
  (1, 2, 1, 1, 1, 10, 20, 'Kg', 10, 1, 200),
  (1, 3, 1, 1, 1, 90, 20, 'Kg', 90, 1, 1800),
  (2, 3, 1, 2, 1, 48, 25, 'Bottle', 48, 3, 1200),
  (3, 3, 1, 3, 1000, 5, 500, 'Bag', 5000, 6, 2500),
  (1, 1, 2, 1, 1, 30, 22, 'Kg', 30, 1, 660),
  (1, 2, 2, 1, 1, 30, 22, 'Kg', 30, 1, 660);
