-- A small sample: two inventories, documents before this month, on its first day and today
INSERT INTO ProductLevel VALUES (1, 'Head Office', 1), (2, 'Siam Branch', 0);
-- Role 1 views both inventories, role 2 the branch alone; staff 1 has role 1, staff 2 role 2
INSERT INTO StaffRoleInventory VALUES (1, 1), (1, 2), (2, 2);
INSERT INTO Staffs VALUES (1, 'Somchai', 'Jaidee', 1), (2, 'Anna', 'Smith', 2);
INSERT INTO documenttype VALUES (1, 1, 'Receive', 1), (1, 2, 'รับสินค้า', 1), (2, 1, 'Requisition', -1), (2, 2, 'เบิกสินค้า', -1);
INSERT INTO MaterialGroup VALUES (1, 'Food', 0), (2, 'Beverage', 0), (3, 'Old Stock', 1);
INSERT INTO MaterialDept VALUES (1, 1, 'Meat', 0), (2, 1, 'Vegetable', 0), (3, 2, 'Soft Drink', 0), (4, 3, 'Old Shelf', 1);
INSERT INTO Materials VALUES (1, 1, 'M001', 'Pork', 'kg', 0), (2, 1, 'M002', 'Chicken', 'kg', 0),
  (3, 2, 'V001', 'Cabbage', 'kg', 0), (4, 3, 'D001', 'Cola <330 ml>', 'bottle', 0);
SET @first = DATE_FORMAT(CURDATE(), '%Y-%m-01');
INSERT INTO Document VALUES
  (1, 1, 1, 'RC-0001', @first - INTERVAL 5 DAY, 0),
  (2, 1, 2, 'RQ-0001', @first, 0),
  (3, 1, 1, 'RC-0002', CURDATE(), 0),
  (4, 1, 2, 'RQ-0002', CURDATE(), 1),
  (5, 2, 1, 'RC-0003', @first - INTERVAL 5 DAY, 0),
  (6, 2, 2, 'RQ-0003', CURDATE(), 0);
INSERT INTO DocDetail (DocumentID, MaterialID, Amount) VALUES
  (1, 1, 20), (1, 2, 10), (2, 1, 5), (3, 1, 8), (3, 3, 12), (4, 1, 100), (5, 1, 50), (6, 1, 7);
