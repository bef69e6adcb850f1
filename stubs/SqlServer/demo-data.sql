-- Demo and test data for the SQL Server stand-in (stubs/SqlServer), loaded after db/seltavo.sql.
-- IDs by range: categories 1xx, classes 2xx, manufacturers 3xx, brands 4xx, stamp 5xx, UDAs 6xx/7xx, items 1xxx.
INSERT INTO seltavo.Category (ObjID, Num, Name, ShowInSummary, TobCat, CatDiscount) VALUES
 (101, 10, 'Beverages', 1, NULL, 0), (102, 20, 'Candy', 1, NULL, 0), (103, 30, 'Cigarettes', 1, '1-Cigarettes', 0),
 (104, 40, 'Snacks', 0, NULL, 0), (105, 90, 'Discontinued', 0, NULL, 0);
INSERT INTO seltavo.ReportFormatCategory (FormatOID, CategoryOID) VALUES (1, 103);
INSERT INTO seltavo.TaxStampDenom (ObjID, Description) VALUES (501, 'Pack of 20');
INSERT INTO seltavo.Manufacturer (ObjID, Code, Name, LegalName, FeinNum, ManType, Addr1, Addr2, City, St, Zipcode, ForMan, Country) VALUES
 (301, 'FIZ', 'Fizzco Beverages', 'Fizzco Beverages Inc.', '36-1000001', 'MFR', '100 Bottle Way', NULL, 'Springfield', 'IL', '62701', 'N', 'USA'),
 (302, 'SWL', 'Sweetland Foods', 'Sweetland Foods LLC', '36-1000002', 'MFR', '22 Sugar Lane', 'Suite 4', 'Peoria', 'IL', '61602', 'N', 'USA'),
 (303, 'RDG', 'Ridgeway Tobacco', 'Ridgeway Tobacco Co.', '56-1000003', 'MFR', '7 Leaf Road', NULL, 'Durham', 'NC', '27701', 'N', 'USA');
INSERT INTO seltavo.Class (objid, num, Name, CategoryOID, MnfrOID, BrandOID, Unit1UM, Unit1Ounces, Unit2UM, Unit2Multiplier, Unit3UM, Unit3Multiplier, Unit4UM, Unit4Multiplier, StdBuyUnit, StdSellUnit, NetCost, ListPrice, ComboItem, Stampable, TaxStampDenomOID) VALUES
 (201, 11, 'Soda 12oz Cans', 101, 301, 401, 'EA', 12, 'CS', 24, NULL, 1, NULL, 1, 2, 2, 8.40, 10.99, 0, 0, NULL),
 (202, 12, 'Soda 2 Liter', 101, 301, 402, 'EA', 67.6, 'CS', 8, NULL, 1, NULL, 1, 2, 1, 1.25, 1.99, 0, 0, NULL),
 (207, 13, 'Soda Glass Bottles', 101, 301, 401, 'EA', 8, 'CS', 24, NULL, 1, NULL, 1, 2, 2, 9.60, 12.49, 0, 0, NULL),
 (203, 21, 'Chocolate Bars', 102, 302, 403, 'EA', 1.55, 'BX', 36, NULL, 1, NULL, 1, 2, 2, 27.00, 35.64, 0, 0, NULL),
 (204, 22, 'Gum and Chews', 102, 302, 404, 'PK', 0.5, 'BX', 20, NULL, 1, NULL, 1, 2, 2, 11.00, 15.80, 0, 0, NULL),
 (205, 31, 'Cigarettes Kings', 103, 303, 406, 'PK', 0, 'CTN', 10, 'CS', 50, NULL, 1, 3, 2, 62.50, 74.99, 0, 1, 501),
 (206, 41, 'Potato Chips', 104, 302, 405, 'BAG', 2.5, 'CS', 12, NULL, 1, NULL, 1, 2, 1, 1.10, 1.79, 0, 0, NULL);
GO
SET IDENTITY_INSERT seltavo.Brand ON
INSERT INTO seltavo.Brand (ObjID, Name, ManufacturerOID, BrandID, LegalName, BrandType) VALUES
 (401, 'Fizz', 301, 'FZ', 'Fizz', 'None'), (402, 'Bubbly', 301, 'BB', 'Bubbly', 'None'),
 (403, 'Choco Joy', 302, 'CJ', 'Choco Joy', 'None'), (404, 'Chewtown', 302, 'CT', 'Chewtown', 'None'),
 (405, 'Crunchies', 302, 'CR', 'Crunchies', 'None'), (406, 'Ridgeway', 303, 'RW', 'Ridgeway', 'None');
SET IDENTITY_INSERT seltavo.Brand OFF
GO
SET IDENTITY_INSERT seltavo.Item ON
INSERT INTO seltavo.Item (objid, num, Name, CategoryOID, ClassOID, MnfrOID, BrandOID, MnfrPartNum, Unit1UM, Unit1Ounces, Unit2UM, Unit2Multiplier, Unit3UM, Unit3Multiplier, Unit4UM, Unit4Multiplier, StdBuyUnit, StdSellUnit, NetCost, ListPrice, Stampable, SlotLocation) VALUES
 (1001, 10001, 'Fizz Cola 12oz', 101, 201, 301, 401, 'FZ-C12', 'EA', 12, 'CS', 24, NULL, 1, NULL, 1, 2, 2, 8.40, 10.99, 0, NULL),
 (1002, 10002, 'Fizz Lemon 12oz', 101, 201, 301, 401, 'FZ-L12', 'EA', 12, 'CS', 24, NULL, 1, NULL, 1, 2, 2, 8.40, 10.99, 0, NULL),
 (1003, 10003, 'Fizzy Orange 2L', 101, 202, 301, 402, NULL, 'EA', 67.6, 'CS', 8, NULL, 1, NULL, 1, 2, 1, 1.25, 1.99, 0, NULL),
 (1004, 10004, 'Bubbly Water 2L', 101, 202, 301, 402, NULL, 'EA', 67.6, 'CS', 8, NULL, 1, NULL, 1, 2, 1, 1.05, 1.69, 0, 'B02'),
 (1005, 10005, 'Bubble Gum Mint', 102, 204, 302, 404, 'CT-BGM', 'PK', 0.5, 'BX', 20, NULL, 1, NULL, 1, 2, 2, 11.00, 15.80, 0, NULL),
 (1006, 10006, 'Choco Joy Milk Bar', 102, 203, 302, 403, 'CJ-MILK', 'EA', 1.55, 'BX', 36, NULL, 1, NULL, 1, 2, 2, 27.00, 35.64, 0, NULL),
 (1007, 10007, 'Choco Joy Dark Bar', 102, 203, 302, 403, 'CJ-DARK', 'EA', 1.55, 'BX', 36, NULL, 1, NULL, 1, 2, 2, 28.80, 37.44, 0, NULL),
 (1008, 10008, 'Chocolate Chews', 102, 204, 302, 404, NULL, 'PK', 0.5, 'BX', 20, NULL, 1, NULL, 1, 2, 2, 10.00, 14.00, 0, NULL),
 (1009, 10009, 'Ridgeway Kings Full', 103, 205, 303, 406, NULL, 'PK', 0, 'CTN', 10, 'CS', 50, NULL, 1, 3, 2, 62.50, 74.99, 1, NULL),
 (1010, 10010, 'Ridgeway Kings Light', 103, 205, 303, 406, NULL, 'PK', 0, 'CTN', 10, 'CS', 50, NULL, 1, 3, 2, 62.50, 74.99, 1, NULL),
 (1011, 10011, 'Crunchies Sea Salt Chips', 104, 206, 302, 405, NULL, 'BAG', 2.5, 'CS', 12, NULL, 1, NULL, 1, 2, 1, 1.10, 1.79, 0, NULL),
 (1012, 10012, 'Fizz Cherry 12oz', 101, 201, 301, 401, NULL, 'EA', 12, 'CS', 24, NULL, 1, NULL, 1, 2, 2, 8.40, 10.99, 0, NULL);
SET IDENTITY_INSERT seltavo.Item OFF
GO
INSERT INTO seltavo.Object (ClsID, ObjID, ObjInstance, ObjCreated, ObjCreatedByOID, ObjModified, ObjModifiedByOID, ObjDeleted, ObjReadOnly, ObjValid, ObjInvalidMsg) VALUES
 (3, 101, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (3, 102, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (3, 103, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (3, 104, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (3, 105, 1, '2024-01-15', 1, '2024-01-15', 1, 1, 0, 1, 'Demo'),
 (4, 201, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (4, 202, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (4, 203, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (4, 204, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (4, 205, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (4, 206, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (4, 207, 1, '2024-01-15', 1, '2024-01-15', 1, 1, 0, 1, 'Demo'),
 (5, 301, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (5, 302, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (5, 303, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (57, 401, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (57, 402, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (57, 403, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (57, 404, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (57, 405, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (57, 406, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (2, 1001, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (2, 1002, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (2, 1003, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (2, 1004, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (2, 1005, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (2, 1006, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (2, 1007, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (2, 1008, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (2, 1009, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (2, 1010, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'),
 (2, 1011, 1, '2024-01-15', 1, '2024-01-15', 1, 0, 0, 1, 'Demo'), (2, 1012, 1, '2024-01-15', 1, '2024-01-15', 1, 1, 0, 1, 'Demo');
INSERT INTO seltavo.Scancode (ItemOID, Scancode, Unit) VALUES
 (1001, '012345100011', 1), (1001, '012345100028', 2), (1002, '012345100035', 1), (1003, '012345100042', 1),
 (1004, '012345100059', 1), (1005, '023456100013', 1), (1006, '023456100020', 1), (1007, '023456100037', 1),
 (1008, '023456100044', 1), (1009, '034567100015', 1), (1009, '034567100022', 2), (1010, '034567100039', 1),
 (1011, '023456100051', 1), (1012, '012345100066', 1);
-- Quantities are in unit 1; SSQOH divides by the multipliers up to the item's sell unit.
INSERT INTO seltavo.ItemInventoryLocation (ItemOID, TaxStampOID, SlotLocation) VALUES
 (1001, 1, 'A01'), (1002, 1, 'A01'), (1003, 1, 'A01'), (1005, 1, 'B02'), (1006, 1, 'B02'), (1007, 1, 'B02'),
 (1008, 1, 'B02'), (1009, 1, 'C03'), (1010, 1, 'C03'), (1011, 1, 'C03'), (1012, 1, 'C03');
INSERT INTO seltavo.ItemInventoryOnHand (ItemOID, TaxStampOID, QuantityRemaining) VALUES
 (1001, 1, 144), (1001, 1, 96), (1002, 1, -48), (1003, 1, 12), (1003, 1, -12), (1004, 1, 36), (1005, 1, 100),
 (1006, 1, 72), (1007, 1, -36), (1009, 1, 500), (1010, 1, 0), (1011, 1, 24), (1012, 1, -99);
INSERT INTO seltavo.UDA (ObjID, Name, TypeCID) VALUES (601, 'Product Size', 2), (602, 'MSA Category Code', 2);
INSERT INTO seltavo.UDAValue (ObjID, UDAOID, Name) VALUES (701, 602, 'CIG');
INSERT INTO seltavo.UDAObjectValue (UDAOID, TypeCID, ObjectOID, UDAValue, UDAValueOID) VALUES
 (601, 4, 201, '12', NULL), (601, 4, 205, '20', NULL), (601, 2, 1001, '12', NULL), (601, 2, 1002, '12', NULL),
 (602, 4, 205, NULL, 701), (602, 2, 1009, NULL, 701), (602, 2, 1010, NULL, 701);
GO
