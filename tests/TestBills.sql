-- Test bills of stores 901 and 902, dated 2026-12-01, series T, terminal 3:
-- 1 tax invoice with a customer, 2 credit note, 3 IGST (TaxType 2), 4 cancelled walk-in UTGST
-- bill with two tax rates, coupons and vouchers, 5 a bill of a store with no brand name and no
-- customer code.
DELETE FROM BillPayment WHERE StoreCode IN (901, 902);
DELETE FROM BillDetail WHERE StoreCode IN (901, 902);
DELETE FROM BillHeader WHERE StoreCode IN (901, 902);
DELETE FROM Store WHERE StoreCode IN (901, 902);
DELETE FROM Customer WHERE CustomerCode = 9001;
DELETE FROM Setup;
INSERT INTO Setup VALUES ('Test Client');
INSERT INTO Store (StoreCode, StoreName, StoreBrandName, Address1, Address2, CityName, Pincode, StateName, CountryName, Mobile, LandLine, Email, GSTIN)
VALUES (901, 'Test Store', 'Test Brand', '12 MG Road', '0', 'Bengaluru', '560001', 'Karnataka', 'India', '9800000001', '080-2222', 'store@example.com', '29ABCDE1234F1Z5'),
  (902, 'Corner Store', '', '', '', '', '', '', '', '', '', '', '');
INSERT INTO Customer (CustomerCode, CustomerName, CAAddress1, CACityName, CAPinCode, CAMobile, GSTNumber)
VALUES (9001, 'Asha Rao', '4 Park Street', 'Bengaluru', '560002', '9800000002', '29AAAAA0000A1Z5');
INSERT INTO BillHeader (StoreCode, BillDate, BillSeries, BillNumber, TerminalNumber, TransId, TaxType, TransactionValidity, CustomerCode,
  PODState, PODStateName, PODAddress1, PODPinCode, BillTime, BillAmount, AdditionalInformation, Remarks)
VALUES (901, '2026-12-01', 'T', 1, 3, 1, 1, 0, 9001, '29', 'Karnataka', '4 Park Street', '560002', '10:30', 2205, 'Gift wrap', 'Not printed'),
  (901, '2026-12-01', 'T', 2, 3, 2, 1, 0, 9001, '29', 'Karnataka', '', '', '11:00', -525, '', 'Size exchange'),
  (901, '2026-12-01', 'T', 3, 3, 1, 2, 0, 9001, '27', 'Maharashtra', '', '', '12:00', 1120, '', ''),
  (901, '2026-12-01', 'T', 4, 3, 1, 3, 1, 0, '', '', '', '', '13:00', 378, '', ''),
  (902, '2026-12-01', 'T', 5, 3, 1, 1, 0, NULL, '', '', '', '', '14:00', 105, '', '');
INSERT INTO BillDetail (StoreCode, BillDate, BillSeries, BillNumber, SNo, ProductName, HSNCode, Quantity, Price, MRPNew, BaseValue, Discount1,
  CSTValue, CGSTAmount, LSTValue, SGSTAmount, TaxAmount, TransactionAmount, AlternateProductCodes, ConfigColName, ConfigCol)
VALUES (901, '2026-12-01', 'T', 1, 1, 'Cotton Shirt', '6205', 2, 500, 525, 1000, 0, 2.5, 25, 2.5, 25, 50, 1050, 'SH-01', 'Size', 'M'),
  (901, '2026-12-01', 'T', 1, 2, 'Denim Jeans', '6203', 1, 1200, 1200, 1100, 100, 2.5, 27.5, 2.5, 27.5, 55, 1155, 'JN-07', 'Size', '32'),
  (901, '2026-12-01', 'T', 2, 1, 'Cotton Shirt', '6205', -1, 500, 525, -500, 0, 2.5, -12.5, 2.5, -12.5, -25, -525, '', '', ''),
  (901, '2026-12-01', 'T', 3, 1, 'Leather Bag', '4202', 1, 1000, 1120, 1000, 0, 12, 120, 0, 0, 120, 1120, '', '', ''),
  (901, '2026-12-01', 'T', 4, 1, 'Tea 250g', '0902', 2, 100, 105, 200, 0, 2.5, 5, 2.5, 5, 10, 210, '', '', ''),
  (901, '2026-12-01', 'T', 4, 2, 'Biscuits', '1905', 3, 50, 56, 150, 0, 6, 9, 6, 9, 18, 168, '', '', ''),
  (902, '2026-12-01', 'T', 5, 1, 'Tea 250g', '0902', 1, 100, 105, 100, 0, 2.5, 2.5, 2.5, 2.5, 5, 105, '', '', '');
INSERT INTO BillPayment (StoreCode, BillDate, BillSeries, BillNumber, SNo, IsDiscount, PaymentMode, ModeReference, ModeType, Amount)
VALUES (901, '2026-12-01', 'T', 1, 1, 0, 'Cash', '', '', 1050), (901, '2026-12-01', 'T', 1, 2, 0, 'CreditCard', '4111', 'VISA', 1155),
  (901, '2026-12-01', 'T', 2, 1, 0, 'Cash', '', '', -525), (901, '2026-12-01', 'T', 3, 1, 0, 'Cash', '', '', 1120),
  (901, '2026-12-01', 'T', 4, 1, 0, 'Cash', '', '', 78), (901, '2026-12-01', 'T', 4, 2, 0, 'Coupon', 'CP1', 'FLAT', 100),
  (901, '2026-12-01', 'T', 4, 3, 0, 'GV', 'GV9', '', 200), (901, '2026-12-01', 'T', 4, 4, 1, 'Coupon', 'CPD', 'PCT', 50),
  (901, '2026-12-01', 'T', 4, 5, 1, 'GV', 'GVD', '', 25), (902, '2026-12-01', 'T', 5, 1, 0, 'Cash', '', '', 105);
