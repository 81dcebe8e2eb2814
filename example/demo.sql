-- Demo data for the example: store 1 and three bills of 2026-12-14, series A, terminal 1:
-- 101 a tax invoice for customer 1001, 102 a walk-in bill, 103 a credit note for 101's shirt.
DELETE FROM BillPayment WHERE StoreCode = 1;
DELETE FROM BillDetail WHERE StoreCode = 1;
DELETE FROM BillHeader WHERE StoreCode = 1;
DELETE FROM Store WHERE StoreCode = 1;
DELETE FROM Customer WHERE CustomerCode = 1001;
INSERT INTO Store (StoreCode, StoreName, StoreBrandName, Address1, Address2, CityName, Pincode, StateName, CountryName, Mobile, Email, CIN, GSTIN)
VALUES (1, 'Indiranagar Store', 'Demo Fashions', '100 Feet Road', 'HAL 2nd Stage', 'Bengaluru', '560038', 'Karnataka', 'India',
  '9845000000', 'indiranagar@example.com', 'U52100KA2020PTC000001', '29AABCD1234E1Z5');
INSERT INTO Customer (CustomerCode, CustomerName, CAAddress1, CACityName, CAPinCode, CAMobile, GSTNumber)
VALUES (1001, 'Ravi Kumar', '7 Church Street', 'Bengaluru', '560001', '9900000000', '29AAAPK1234C1Z2');
INSERT INTO BillHeader (StoreCode, BillDate, BillSeries, BillNumber, TerminalNumber, TransId, TaxType, CustomerCode,
  PODState, PODStateName, PODAddress1, PODPinCode, BillTime, BillAmount, AdditionalInformation, Remarks)
VALUES (1, '2026-12-14', 'A', 101, 1, 1, 1, 1001, '29', 'Karnataka', '7 Church Street', '560001', '11:42', 2989, '', 'Thank you'),
  (1, '2026-12-14', 'A', 102, 1, 1, 1, 0, '', '', '', '', '12:05', 840, '', ''),
  (1, '2026-12-14', 'A', 103, 1, 2, 1, 1001, '29', 'Karnataka', '', '', '16:20', -1049, 'Size exchange', '');
INSERT INTO BillDetail (StoreCode, BillDate, BillSeries, BillNumber, SNo, ProductName, HSNCode, Quantity, Price, MRPNew, BaseValue, Discount1,
  CSTValue, CGSTAmount, LSTValue, SGSTAmount, TaxAmount, TransactionAmount, AlternateProductCodes, ConfigColName, ConfigCol)
VALUES (1, '2026-12-14', 'A', 101, 1, 'Linen Shirt', '6205', 1, 999, 1049, 999, 0, 2.5, 24.98, 2.5, 24.98, 49.96, 1048.96, 'LS-104', 'Size', 'L'),
  (1, '2026-12-14', 'A', 101, 2, 'Chinos', '6203', 1, 1899, 1899, 1733, 166, 6, 104.02, 6, 104.02, 208.04, 1941.04, 'CH-220', 'Size', '34'),
  (1, '2026-12-14', 'A', 102, 1, 'Cotton Socks (3 pairs)', '6115', 2, 400, 420, 800, 0, 2.5, 20, 2.5, 20, 40, 840, '', 'Size', 'Free'),
  (1, '2026-12-14', 'A', 103, 1, 'Linen Shirt', '6205', -1, 999, 1049, -999, 0, 2.5, -24.98, 2.5, -24.98, -49.96, -1048.96, 'LS-104', 'Size', 'L');
INSERT INTO BillPayment (StoreCode, BillDate, BillSeries, BillNumber, SNo, IsDiscount, PaymentMode, ModeReference, ModeType, Amount)
VALUES (1, '2026-12-14', 'A', 101, 1, 0, 'Cash', '', '', 989), (1, '2026-12-14', 'A', 101, 2, 0, 'CreditCard', '4321', 'VISA', 2000),
  (1, '2026-12-14', 'A', 102, 1, 0, 'Cash', '', '', 840), (1, '2026-12-14', 'A', 103, 1, 0, 'Cash', '', '', -1049);
