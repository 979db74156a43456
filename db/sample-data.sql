INSERT INTO Languages VALUES (1, 'en-US'), (2, 'th-TH');
INSERT INTO ProductLevel VALUES (3, 'Siam Square'), (7, 'Silom'), (9, 'Head Office');
INSERT INTO StaffRoleShopAccess VALUES (1, 3), (1, 7), (2, 9);
INSERT INTO OCEntGroup VALUES (1, 'Officer Check', 1), (2, 'Guest Entertain', 2), (4, 'Owner Meal', 1);
INSERT INTO OCEntBill (ProductLevelID, GroupID, ReceiptNumber, SaleDateTime, Amount) VALUES
  (3, 1, 'R3-0001', '2026-03-05 12:10:00', 150.00),
  (3, 2, 'R3-0002', '2026-03-05 19:30:00', 420.50),
  (7, 1, 'R7-0001', '2026-03-05 13:05:00', 99.00),
  (9, 1, 'R9-0001', '2026-03-05 14:00:00', 500.00),
  (7, 2, 'R7-0002', '2026-03-12 20:15:00', 1250.00),
  (3, 4, 'R3-0003', '2026-03-31 23:45:00', 300.00),
  (7, 1, 'R7-0003', '2026-04-01 00:00:00', 75.00);
