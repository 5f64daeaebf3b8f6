-- A few rows to try the example on: two stores and one transfer from store 1 to store 2.
INSERT INTO Store VALUES (1, 'Central Store', 'CENTRAL MART', '21 Market Road', 'Ground Floor', NULL, 'Pune', '411002', '020-2345', '9876543210', NULL, '27AB123', '27CS991', 2, 0);
INSERT INTO Store VALUES (2, 'Riverside Store', 'RIVERSIDE', '8 Bank Street', NULL, NULL, 'Mumbai', NULL, NULL, '9123456789', NULL, '27CD456', NULL, 2, 0);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 101, 1, 2, 1, 'Soap', '8901030000011', 6, 35);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 101, 1, 2, 2, 'Basmati Rice Premium 5kg', '8901030000028', 2, 640);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 101, 1, 2, 3, 'Dish Wash Gel Lemon Pack 1KG', '8901030000035', 3, 99);
