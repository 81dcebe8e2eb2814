-- Stand-in for the retail application's bill-print procedures, computed from the tables of
-- schema.sql. The XML ones return one cell; a bill that is not there gives no text.
DELIMITER //

DROP FUNCTION IF EXISTS XmlAttr //
CREATE FUNCTION XmlAttr(AttrName VARCHAR(64), AttrValue TEXT) RETURNS TEXT DETERMINISTIC
  RETURN CONCAT(' ', AttrName, '="', REPLACE(REPLACE(REPLACE(REPLACE(IFNULL(AttrValue, ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;'), '"') //

DROP PROCEDURE IF EXISTS ssp_BillCopyHeader4Print //
CREATE PROCEDURE ssp_BillCopyHeader4Print(IN BDate DATE, IN BSeries VARCHAR(10), IN BNumber INT, IN SCode INT)
  SELECT CONCAT('<BillInfo><BillHeader', XmlAttr('CustomerCode', h.CustomerCode), XmlAttr('TaxType', h.TaxType),
    XmlAttr('TransId', h.TransId), XmlAttr('TransactionValidity', h.TransactionValidity), XmlAttr('StoreGSTIN', s.GSTIN),
    XmlAttr('GSTNumber', c.GSTNumber), XmlAttr('PODState', h.PODState), XmlAttr('PODStateName', h.PODStateName),
    XmlAttr('PODAddress1', h.PODAddress1), XmlAttr('PODAddress2', h.PODAddress2), XmlAttr('PODAddress3', h.PODAddress3),
    XmlAttr('PODPinCode', h.PODPinCode), XmlAttr('BillDate1', DATE_FORMAT(h.BillDate, '%Y-%m-%d')), XmlAttr('BillTime', h.BillTime),
    XmlAttr('BillAmount', h.BillAmount), XmlAttr('AdditionalInformation', h.AdditionalInformation), XmlAttr('Remarks', h.Remarks),
    '/></BillInfo>')
  FROM BillHeader h JOIN Store s ON s.StoreCode = h.StoreCode LEFT JOIN Customer c ON c.CustomerCode = h.CustomerCode
  WHERE h.StoreCode = SCode AND h.BillDate = BDate AND h.BillSeries = BSeries AND h.BillNumber = BNumber //

DROP PROCEDURE IF EXISTS ssp_BillCopyDetail4Print //
CREATE PROCEDURE ssp_BillCopyDetail4Print(IN BDate DATE, IN BSeries VARCHAR(10), IN BNumber INT, IN SCode INT)
BEGIN
  SET SESSION group_concat_max_len = 1048576;
  SELECT CONCAT('<BillInfo>', GROUP_CONCAT(CONCAT('<Product', XmlAttr('SNo', d.SNo), XmlAttr('ProductName', d.ProductName),
    XmlAttr('HSNCode', d.HSNCode), XmlAttr('Quantity', d.Quantity), XmlAttr('Price', d.Price), XmlAttr('BaseValue', d.BaseValue),
    XmlAttr('Discount1', d.Discount1), XmlAttr('CSTValue', d.CSTValue), XmlAttr('CGSTAmount', d.CGSTAmount),
    XmlAttr('LSTValue', d.LSTValue), XmlAttr('SGSTAmount', d.SGSTAmount), XmlAttr('CESSAmount', d.CESSAmount),
    XmlAttr('TaxAmount', d.TaxAmount), XmlAttr('TransactionAmount', d.TransactionAmount), XmlAttr('MRPNew', d.MRPNew),
    XmlAttr('AlternateProductCodes', d.AlternateProductCodes), XmlAttr('ConfigColName', d.ConfigColName),
    XmlAttr('ConfigCol', d.ConfigCol), '/>') ORDER BY d.SNo SEPARATOR ''), '</BillInfo>')
  FROM BillDetail d
  WHERE d.StoreCode = SCode AND d.BillDate = BDate AND d.BillSeries = BSeries AND d.BillNumber = BNumber;
END //

DROP PROCEDURE IF EXISTS ssp_GetStoreDetails4PrintOut //
CREATE PROCEDURE ssp_GetStoreDetails4PrintOut(IN StoreCode INT)
  SELECT CONCAT('<StoreDetails><Store', XmlAttr('StoreName', s.StoreName), XmlAttr('StoreBrandName', s.StoreBrandName),
    XmlAttr('Address1', s.Address1), XmlAttr('Address2', s.Address2), XmlAttr('Address3', s.Address3),
    XmlAttr('CityName', s.CityName), XmlAttr('Pincode', s.Pincode), XmlAttr('StateName', s.StateName),
    XmlAttr('CountryName', s.CountryName), XmlAttr('Mobile', s.Mobile), XmlAttr('LandLine', s.LandLine), XmlAttr('Fax', s.Fax),
    XmlAttr('Email', s.Email), XmlAttr('CIN', s.CIN), '/></StoreDetails>')
  FROM Store s WHERE s.StoreCode = StoreCode //

DROP PROCEDURE IF EXISTS ssp_GetCustomerDetails4Print //
CREATE PROCEDURE ssp_GetCustomerDetails4Print(IN CustomerCode INT, IN StoreCode INT)
  SELECT CONCAT('<CustomerInfo><CustomerDetails', XmlAttr('CustomerName', c.CustomerName), XmlAttr('CustomerCode', c.CustomerCode),
    XmlAttr('CAAddress1', c.CAAddress1), XmlAttr('CAAddress2', c.CAAddress2), XmlAttr('CAAddress3', c.CAAddress3),
    XmlAttr('CACityName', c.CACityName), XmlAttr('CAPinCode', c.CAPinCode), XmlAttr('CAMobile', c.CAMobile),
    XmlAttr('CALandLine', c.CALandLine), XmlAttr('CIN', c.CIN), '/></CustomerInfo>')
  FROM Customer c WHERE c.CustomerCode = CustomerCode //

DROP PROCEDURE IF EXISTS ssp_BillCopyPaymentDetails //
CREATE PROCEDURE ssp_BillCopyPaymentDetails(IN BDate DATE, IN BSeries VARCHAR(10), IN BNumber INT, IN SCode INT)
  SELECT p.IsDiscount, p.PaymentMode, p.ModeReference, p.ModeType, p.Amount
  FROM BillPayment p
  WHERE p.StoreCode = SCode AND p.BillDate = BDate AND p.BillSeries = BSeries AND p.BillNumber = BNumber
  ORDER BY p.SNo //

-- One row for each tax rate of the bill's lines; the state tax goes to UTGST for TaxType 3 and
-- the line tax to IGST for TaxType 2.
DROP PROCEDURE IF EXISTS SSP_GetTaxBreakUp4Transaction //
CREATE PROCEDURE SSP_GetTaxBreakUp4Transaction(IN TransDate DATE, IN TransSeries VARCHAR(10), IN TransNumber INT,
    IN StoreCode INT, IN TerminalNumber INT, IN TransID INT)
  SELECT CONCAT('GST ', CAST(d.CSTValue + d.LSTValue AS DOUBLE), '%') AS Description, SUM(d.BaseValue) AS BaseValue,
    SUM(IF(h.TaxType = 3, 0, d.SGSTAmount)) AS SGST, SUM(IF(h.TaxType = 3, d.SGSTAmount, 0)) AS UTGST,
    SUM(IF(h.TaxType = 2, 0, d.CGSTAmount)) AS CGST, SUM(IF(h.TaxType = 2, d.CGSTAmount, 0)) AS IGST,
    SUM(d.CESSAmount) AS Cess, SUM(d.TaxAmount) AS TaxAmount
  FROM BillHeader h JOIN BillDetail d ON d.StoreCode = h.StoreCode AND d.BillDate = h.BillDate
    AND d.BillSeries = h.BillSeries AND d.BillNumber = h.BillNumber
  WHERE h.StoreCode = StoreCode AND h.BillDate = TransDate AND h.BillSeries = TransSeries AND h.BillNumber = TransNumber
    AND h.TerminalNumber = TerminalNumber AND h.TransId = TransID
  GROUP BY d.CSTValue + d.LSTValue
  ORDER BY d.CSTValue + d.LSTValue //

DELIMITER ;
