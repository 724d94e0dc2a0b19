-- Sample master data for the start and the tests (stand-in for the larger program's own data).
SET NAMES utf8mb4;

INSERT INTO inventory VALUES (1, 'Head office'), (2, 'Branch Silom'), (3, 'Branch Bangna');

INSERT INTO staffrole VALUES (1, 'Manager', 1, 1, 1), (2, 'Clerk', 1, 0, 0);
INSERT INTO staff VALUES (1, 1, 'Somchai', 'Jaidee'), (2, 2, 'Suda', 'Rakdee'), (3, 1, 'Anan', 'Sukjai');

INSERT INTO staffroleinventory VALUES (1, 46, 1), (1, 46, 2), (1, 46, 3), (2, 46, 2);
INSERT INTO inventoryview VALUES (1, 46, 2), (1, 46, 3), (2, 46, 1), (2, 46, 3), (3, 46, 1);

INSERT INTO documenttype VALUES (46, 'Transfer with cost', 0), (17, 'Request document', 0);

INSERT INTO material VALUES (1, 'M001', 'Drinking water 600 ml', 2), (2, 'M002', 'Jasmine rice', 0), (3, 'M003', 'White sugar', 1);
INSERT INTO materialunit VALUES
  (1, 1, 'Bottle', 1, 1, 10, 1), (2, 1, 'Pack of 12', 1, 12, 110, 0),
  (3, 2, 'Kilogram', 1, 1, 40, 1), (4, 2, 'Sack of 25 kg', 1, 25, 950, 0),
  (5, 3, 'Kilogram', 1, 1, 30, 1);
INSERT INTO materialstock VALUES (1, 1, 240), (1, 2, 100), (1, 3, 50), (2, 1, 24), (2, 2, 10), (2, 3, 0);

-- An approved request of Branch Silom (2) to the head office (1), with two lines.
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentStatus, InventoryID, ToInventoryID, DocumentDate, InsertStaffID, InsertDate)
  VALUES (1, 2, 17, 1, 2, 2, 1, CURDATE(), 2, NOW());
INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialVATType, MaterialNetPrice, MaterialVAT, ExtraText1)
  VALUES (1, 2, 1, 2, 2, 110, 0, 0, 0, 2, 220, 15.4, ''), (1, 2, 2, 3, 5, 40, 0, 0, 0, 0, 200, 0, '');
