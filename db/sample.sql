-- A client, one store, two suppliers and three orders of series A: 1 confirmed with two lines,
-- 2 pending with one line from a supplier with no pincode, 3 cancelled with none.
INSERT INTO Setup VALUES (1, 'Fennoren Retail');
INSERT INTO Store (StoreCode, StoreBrandName, Address1, CityName, Pincode, LandLine, TINNumber, Precision)
    VALUES (1, 'Eltero Mart', '12 Market Road', 'Pune', '411001', '020-5550100', '27AB1234', 2);
INSERT INTO StoreOption VALUES (1, 'Precision4Cost', '2');
INSERT INTO Supplier (SupplierCode, SupplierName, SPAddress1, SPAddress2, SPCityName, SPPinCode, TDTINNumber)
    VALUES ('S01', 'Kavi Traders', 'Plot 4', 'Ring Road', 'Nashik', '422001', '27CD5678');
INSERT INTO Supplier (SupplierCode, SupplierName, SPAddress3, SPCityName) VALUES ('S02', 'Mira Foods', 'Gate 2', 'Satara');
INSERT INTO POHeader VALUES
    (1, 'A', 1, false, '2026-12-01', '2026-27', 'S01', 0, 'Deliver by Friday', 15, 1205, 60.25, 1265.25),
    (1, 'A', 2, true, '2026-12-02', '2026-27', 'S02', 0, '', 4, 400, 20, 420),
    (1, 'A', 3, false, '2026-12-03', '2026-27', 'S01', 1, 'Cancelled', 0, 0, 0, 0);
INSERT INTO PODetail VALUES
    (1, 'A', 1, false, 1, 'Rice 5kg', 120.5, 10, 100, 1000),
    (1, 'A', 1, false, 2, 'Oil 1L', 79.5, 5, 41, 205),
    (1, 'A', 2, true, 1, 'Sugar 1kg', 55, 4, 100, 400);
