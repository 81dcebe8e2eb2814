' Builds a printable GST tax invoice or credit-note report (RSyleTra) for one stored bill and
' returns it from CreatePrint. CreatePrint opens a connection and loads the bill header and detail
' XML through BillPrintHelper. It loads store details through a stored procedure and customer
' details through GETCustomerXML. It then fills the header labels, binds the line items from a
' DataSet parsed from the detail XML, and adds payment text and a tax break-up table.
' GETCustomerXML relies on the Con field opened by CreatePrint. Every failure is rethrown as
' ApplicationException with the Stage marker, and Finally closes the connection.
Imports Fennoren.Web.Help
Imports Fennoren.Web.Util4BillPrint
Imports System.IO
Imports System.Data.Common
Imports System.Xml
Imports Fennoren.Shopaid.Data4Sql
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Drawing
Imports System.Text

''' <summary>
''' Fills the RSyleTra report for one bill, identified by the store, terminal, date, series and
''' number properties, which must be set before CreatePrint. The connection and command are kept
''' in fields so GETCustomerXML can use the connection that CreatePrint opens.
''' </summary>
Public Class SyleTra
    Implements Fennoren.Shopaid.Interfaces.IBillPrint
    ''' <summary>
    ''' Backing fields for the IBillPrint properties; CreatePrint reads them directly rather than
    ''' through the properties.
    ''' </summary>
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As Date
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FilePath As String
    Private Print_Mode As String
    Private Print_ImagePath As String
    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.IBillPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal value As Integer)
            Print_StoreCode = value
        End Set
    End Property
    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IBillPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            Print_TerminalNumber = value
        End Set
    End Property
    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.IBillPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal value As Date)
            Print_TransactionDate = value
        End Set
    End Property
    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IBillPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal value As Integer)
            Print_TransactionNumber = value
        End Set
    End Property
    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal value As String)
            Print_TransactionSeries = value
        End Set
    End Property
    ''' <summary>
    ''' CreatePrint reads this value to choose between the copy and original headings, then
    ''' overwrites it through the setter with the heading it prints. After a call it holds text such
    ''' as "Tax Invoice Copy".
    ''' </summary>
    Public Property Type() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal value As String)
            Print_Type = value
        End Set
    End Property
    Public Property FilePath() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal value As String)
            Print_FilePath = value
        End Set
    End Property
    Public Property Mode() As String Implements Fennoren.Shopaid.Interfaces.IBillPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal value As String)
            Print_Mode = value
        End Set
    End Property
    ''' <summary>
    ''' Shared between CreatePrint and GETCustomerXML: Con is opened in CreatePrint and reused by
    ''' GETCustomerXML, and Cmd is replaced and disposed by both.
    ''' </summary>
    Dim Con As DbConnection
    Dim Cmd As DbCommand
    Dim rdr As DbDataReader
    Private ParamTable As Hashtable
    Private Ref() As String
    ''' <summary>
    ''' Returns the filled RSyleTra report as Object. The bill identity properties must be set
    ''' first. A database, XML or attribute failure ends in an ApplicationException whose text
    ''' includes the last Stage value.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Fennoren.Shopaid.Interfaces.IBillPrint.CreatePrint
        Dim xdoc As New XmlDocument
        Dim PaymentAdapter As DbDataAdapter = Nothing
        Dim xdoc_custinfo As XmlDocument
        Dim xml_str_ssp_GetStoreDetails4PrintOut As XmlDocument = Nothing
        Dim xnode_bill As XmlNode
        Dim rowIndex As Integer
        Dim GstDetails As New StringBuilder
        Dim sr As StringReader
        Dim Stage As String = ""
        Dim Category As Integer = 0
        Dim ClientName As String = ""
        Dim Custcode As String
        Dim xnode_cust As XmlNode
        Dim temprow As DataRow
        Dim Mytable As DataTable
        Dim Precision As String
        Dim PrecisionQty As String
        Dim Validity As Integer
        Dim TransId As Integer
        Dim ConfigColName As String
        Dim XrTaxinvoice As RSyleTra
        Dim ParamTable As Hashtable
        Dim str_ssp_BillCopyHeader4Print As String
        Dim str_ssp_BillCopyDetail4Print As String
        Dim temp_str_ssp_GetStoreDetails4PrintOut As String
        Dim Row1 As XRTableRow
        Dim xdoc_billheader As XmlDocument
        Dim Cell As XRTableCell
        Dim ds4TaxDetails As DataSet
        Dim Total_BillQty As Double = 0
        Dim Total_OldDisc As Double = 0
        Dim Total_BaseVal As Double = 0
        Dim Total_Cess As Double
        Dim Total_IGST As Double
        Dim Total_SGST As Double
        Dim Total_CGST As Double
        Dim FontName As String
        Dim FontSize As Integer
        Dim font1 As Font

        ' Stage is moved forward as the work proceeds and appended to the error text, so a
        ' failure report shows which stage was reached.
        Try
            ParamTable = New Hashtable()
            Stage = "1"
            Con = Helper.GetConnection()
            ' True when the connection is not yet open, so Open is called only in that case;
            ' Finally still closes the connection either way.
            Dim bConOpen As Boolean = Con.State <> ConnectionState.Open
            If bConOpen Then
                Con.Open()
            End If
            ' The bill-copy helpers receive the date as a "yyyy-MM-dd" string, while the payment
            ' command later passes the Date value itself.
            Dim Print_TransactionDate4Sql As String = Print_TransactionDate.ToString("yyyy-MM-dd")
            ParamTable.Add("BDate", Print_TransactionDate4Sql)
            ParamTable.Add("BSeries", Print_TransactionSeries)
            ParamTable.Add("BNumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)

            ' Series text followed by the number, e.g. series "A" and number 15 give "A15"; used
            ' in the printed invoice number.
            Dim BillFullNumber As String = Print_TransactionSeries & Print_TransactionNumber

            ' Passed unchanged to both bill-copy helpers below.
            Const Action_Taken As Integer = 2

            str_ssp_BillCopyHeader4Print = BillPrintHelper.GetBillCopyHeader4Print(Con, ParamTable, Action_Taken)
            str_ssp_BillCopyDetail4Print = BillPrintHelper.GetBillCopyDetail4Print(Con, ParamTable, Action_Taken)

            Stage = "2"

            ' The helper returns either the bill XML or other text; when "<BillInfo>" is absent,
            ' that text becomes the exception message with the procedure name appended.
            If str_ssp_BillCopyHeader4Print.Contains("<BillInfo>") Then
                xdoc_billheader = New XmlDocument
                xdoc_billheader.LoadXml(str_ssp_BillCopyHeader4Print)
            Else
                Throw New ApplicationException(str_ssp_BillCopyHeader4Print & " - " & "ssp_BillCopyHeader4Print")
            End If

            If str_ssp_BillCopyDetail4Print.Contains("<BillInfo>") Then
                xdoc = New XmlDocument
                xdoc.LoadXml(str_ssp_BillCopyDetail4Print)
            Else
                Throw New ApplicationException(str_ssp_BillCopyDetail4Print & " - " & "ssp_BillCopyDetail4Print")
            End If

            Dim encryptpayitem As Integer = CInt(Helper.GetOptionValue4ParamKey("EncryptMobile&Email", Print_StoreCode, Con, Nothing))
            Dim GSTPrint As Integer = CInt(Helper.GetOptionValue4ParamKey("GSTPrintConfigColumn", Print_StoreCode, Con, Nothing))

            Stage = "3"
            ' Store details are loaded only for a non-zero StoreCode. Stage 4 reads this document
            ' without a check, so a zero store code ends in the general Exception handler with
            ' stage 4.
            If StoreCode <> 0 Then
                temp_str_ssp_GetStoreDetails4PrintOut = BillPrintHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)
                If temp_str_ssp_GetStoreDetails4PrintOut.Contains("<StoreDetails>") Then
                    xml_str_ssp_GetStoreDetails4PrintOut = New XmlDocument
                    xml_str_ssp_GetStoreDetails4PrintOut.LoadXml(temp_str_ssp_GetStoreDetails4PrintOut)
                Else
                    Throw New ApplicationException(temp_str_ssp_GetStoreDetails4PrintOut & " - " & "ssp_GetStoreDetails4PrintOut")
                End If
            End If
            Dim store As New Fennoren.Shopaid.Data4Sql.Store("StoreCode=" & StoreCode, Con)
            Dim xnode_store As XmlNode

            ' Precision is a format string handed to Format for every money value below;
            ' PrecisionQty comes from a separate helper.
            Precision = Fennoren.Web.Help.Helper.GetPrecision4FormatFnc(store.Precision)
            PrecisionQty = Fennoren.Web.Help.Helper.GetPrecision4XtraReportQty(Con, False, StoreCode, False, Nothing, False, Nothing)

            Stage = "4"
            xnode_store = xml_str_ssp_GetStoreDetails4PrintOut.DocumentElement.SelectSingleNode("//StoreDetails/Store")
            ClientName = Fennoren.Shopaid.Data4Sql.Setup.GetClientName(Con)

            ' The header node supplies the customer code, tax type, GSTIN, validity, transaction
            ' id, place-of-supply and remark attributes used throughout the rest of the method.
            xnode_bill = xdoc_billheader.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")
            Custcode = xnode_bill.Attributes("CustomerCode").Value
            ' Category selects the tax layout: 2 fills the IGST columns, 1 and 3 fill the CGST and
            ' SGST/UTGST columns, and 3 also relabels SGST as UTGST.
            Category = CInt(xnode_bill.Attributes("TaxType").Value)
            ' An empty or zero customer code skips the database lookup and loads a blank
            ' CustomerDetails element instead. Later attribute reads on xnode_cust then find empty
            ' values rather than a missing node.
            If Custcode <> "" AndAlso Custcode <> 0 AndAlso Custcode IsNot Nothing Then
                xdoc_custinfo = New XmlDocument
                Dim cust_str As String = GETCustomerXML(Custcode)
                ' GETCustomerXML returns the scalar from ssp_GetCustomerDetails4Print. Only text
                ' containing "<CustomerInfo>" is parsed; anything else is raised with the
                ' procedure name.
                If cust_str.Contains("<CustomerInfo>") Then
                    xdoc_custinfo.LoadXml(cust_str)
                Else
                    Throw New ApplicationException(cust_str & " - " & "ssp_GetCustomerDetails4Print")
                End If
            Else
                Dim str_GetCustomerXML As String = "<CustomerInfo><CustomerDetails CustomerNameCode='' CustomerCode='' CustomerName='' GenderName='' CustomerGroupName='' AlternateCode='' CAAddress1='' CAAddress2='' CAAddress3='' CAPinCode='' CAAreaName='' CACityName='' CAStateName='' " & "CountryName='' CALandLine='' CAMobile='' CAFax='' CAEmail='' CARemarks='' DLNumber='' DLNumber2='' CSTNumber='' TINNumber='' BankName='' TransportName='' DocByName='' AgentName='' BAAddress1='' BAAddress2='' BAAddress3='' BAPinCode='' BACity='' BAMobile='' " & _
                "DAAddressOption='' DAAddress1='' DAAddress2='' DAAddress3='' DACity='' DAPinCode='' DALandLine='' DAMobile='' CreditDays='' PaymentTerms='' ClosingBalance='' CACity='' BACityName='' DACityName=''/></CustomerInfo>"

                xdoc_custinfo = New XmlDocument
                xdoc_custinfo.LoadXml(str_GetCustomerXML)
            End If
            Stage = "5"
            xnode_cust = xdoc_custinfo.DocumentElement.SelectSingleNode("//CustomerInfo/CustomerDetails")
            ' The detail XML is parsed a second time, into a DataSet. The report's "Product.*"
            ' bindings expect a table named Product inferred from that XML.
            sr = New StringReader(str_ssp_BillCopyDetail4Print)

            Dim dsBalance As New DataSet("Product")
            dsBalance.ReadXml(sr)

            Stage = "6"
            Dim BrandOrStoreName As String
            ' The brand name is preferred, and the store name is used only when StoreBrandName is
            ' empty.
            If xnode_store.Attributes("StoreBrandName").Value <> "" Then
                BrandOrStoreName = xnode_store.Attributes("StoreBrandName").Value
            Else
                BrandOrStoreName = xnode_store.Attributes("StoreName").Value
            End If
            XrTaxinvoice = New RSyleTra()

            ' Sets the SGST/UTGST column captions for the line table. Any Category outside 1 to 3
            ' keeps the designer's caption here.
            If Category = 1 Then
                XrTaxinvoice.XrTableCell34.Text = "SGST"
                XrTaxinvoice.lblUTGST.Text = "SGST"
            ElseIf Category = 2 Then
                XrTaxinvoice.XrTableCell34.Text = "SGST"
                XrTaxinvoice.lblUTGST.Text = "SGST"
            ElseIf Category = 3 Then
                XrTaxinvoice.XrTableCell34.Text = "UTGST"
                XrTaxinvoice.lblUTGST.Text = "UTGST"
            End If
            XrTaxinvoice.cellStrBrName.Text = BrandOrStoreName
            Stage = "7"

            ' Each store address part is added only when it is neither empty nor "0", and each is
            ' followed by a comma and a line break.
            If xnode_store.Attributes("Address1").Value <> "" And xnode_store.Attributes("Address1").Value <> "0" Then
                GstDetails.Append(xnode_store.Attributes("Address1").Value & "," & vbCrLf)
            End If

            If xnode_store.Attributes("Address2").Value <> "" And xnode_store.Attributes("Address2").Value <> "0" Then
                GstDetails.Append(xnode_store.Attributes("Address2").Value & "," & vbCrLf)
            End If

            If xnode_store.Attributes("Address3").Value <> "" And xnode_store.Attributes("Address3").Value <> "0" Then
                GstDetails.Append(xnode_store.Attributes("Address3").Value & "," & vbCrLf)
            End If
            ' City and pincode share one line: CityName "X" with Pincode "100" gives "X - 100.";
            ' with no usable pincode, the line is "X.", and without a city, the pincode alone is
            ' dropped.
            If (xnode_store.Attributes("CityName").Value <> "" And xnode_store.Attributes("CityName").Value <> "0") And (xnode_store.Attributes("Pincode").Value <> "" And xnode_store.Attributes("Pincode").Value <> "0") Then
                GstDetails.Append(xnode_store.Attributes("CityName").Value & " - " & xnode_store.Attributes("Pincode").Value & "." & vbCrLf)
            ElseIf xnode_store.Attributes("CityName").Value <> "" And xnode_store.Attributes("CityName").Value <> "0" Then
                GstDetails.Append(xnode_store.Attributes("CityName").Value & "." & vbCrLf)
            End If
            ' State and country are printed only as a pair; if either is empty or "0", neither
            ' appears.
            If (xnode_store.Attributes("StateName").Value <> "" And xnode_store.Attributes("StateName").Value <> "0") And (xnode_store.Attributes("CountryName").Value <> "" And xnode_store.Attributes("CountryName").Value <> "0") Then
                GstDetails.Append(xnode_store.Attributes("StateName").Value & " , " & xnode_store.Attributes("CountryName").Value & vbCrLf)
            End If
            ' Mobile and landline go on one line when both are present, otherwise on a line of
            ' whichever one exists.
            If (xnode_store.Attributes("Mobile").Value <> "" And xnode_store.Attributes("Mobile").Value <> "0") And (xnode_store.Attributes("LandLine").Value <> "" And xnode_store.Attributes("LandLine").Value <> "0") Then
                GstDetails.Append("Mobile : " & xnode_store.Attributes("Mobile").Value & " , Telephone No : " & xnode_store.Attributes("LandLine").Value & vbCrLf)
            ElseIf xnode_store.Attributes("Mobile").Value <> "" And xnode_store.Attributes("Mobile").Value <> "0" Then
                GstDetails.Append("Mobile : " & xnode_store.Attributes("Mobile").Value & vbCrLf)
            ElseIf xnode_store.Attributes("LandLine").Value <> "" And xnode_store.Attributes("LandLine").Value <> "0" Then
                GstDetails.Append("Telephone No : " & xnode_store.Attributes("LandLine").Value & vbCrLf)
            End If
            ' An empty line separates the address and phone block from the fax and email block,
            ' and it is added even when both blocks are empty.
            GstDetails.Append(vbCrLf)
            If (xnode_store.Attributes("Fax").Value <> "" And xnode_store.Attributes("Fax").Value <> "0") And (xnode_store.Attributes("Email").Value <> "" And xnode_store.Attributes("Email").Value <> "0") Then
                GstDetails.Append("Fax : " & xnode_store.Attributes("Fax").Value & " , Email : " & xnode_store.Attributes("Email").Value & vbCrLf)
            ElseIf xnode_store.Attributes("Fax").Value <> "" And xnode_store.Attributes("Fax").Value <> "0" Then
                GstDetails.Append("Fax : " & xnode_store.Attributes("Fax").Value & vbCrLf)
            ElseIf xnode_store.Attributes("Email").Value <> "" And xnode_store.Attributes("Email").Value <> "0" Then
                GstDetails.Append("Email :  " & xnode_store.Attributes("Email").Value & vbCrLf)
            End If

            ' The store GSTIN comes from the bill header, whereas the CIN comes from the store
            ' details.
            If xnode_bill.Attributes("StoreGSTIN").Value <> "" Then
                GstDetails.Append("GSTIN: " & xnode_bill.Attributes("StoreGSTIN").Value & vbCrLf)
            End If

            If xnode_store.Attributes("CIN").Value <> "" Then
                GstDetails.Append("CIN: " & xnode_store.Attributes("CIN").Value & vbCrLf)
            End If
            Stage = "8"
            XrTaxinvoice.lblStoreAdd.Text = GstDetails.ToString()
            ' Validity 1 marks the bill as cancelled, which replaces the heading whether or not a
            ' copy was requested. TransId 1 prints as a tax invoice and 2 as a sales return.
            Validity = CInt(xnode_bill.Attributes("TransactionValidity").Value)
            TransId = CInt(xnode_bill.Attributes("TransId").Value)
            ' Case-insensitive match, so a Type such as "Duplicate COPY" produces the "Copy"
            ' headings. When TransId is neither 1 nor 2, Type keeps the caller's value and that
            ' value is printed.
            If Print_Type.ToLower().Contains("copy") Then
                If TransId = 1 Then
                    Type = IIf(Validity = 1, "Tax Invoice CANCELLED", "Tax Invoice Copy")
                ElseIf TransId = 2 Then
                    Type = IIf(Validity = 1, "Sales Return / Credit Note CANCELLED", "Sales Return / Credit Note Copy")
                End If
            Else
                If TransId = 1 Then
                    Type = IIf(Validity = 1, "Tax Invoice CANCELLED", "Tax Invoice")
                ElseIf TransId = 2 Then
                    Type = IIf(Validity = 1, "Sales Return / Credit Note CANCELLED", "Sales Return / Credit Note")
                End If
            End If
            ' ClientName is recomputed here: brand name if present, otherwise the client name from
            ' Setup. It is also the fallback for BrandORsetupName below.
            ClientName = ""
            If xnode_store.Attributes("StoreBrandName").Value <> "" Then
                ClientName = xnode_store.Attributes("StoreBrandName").Value
            Else
                ClientName = Fennoren.Shopaid.Data4Sql.Setup.GetClientName(Con)
            End If

            ' The heading is three lines, with a leading and trailing line break around the client
            ' name and the document type.
            XrTaxinvoice.cellHead.Text = vbCrLf & ClientName & vbCrLf & Type & vbCrLf
            Stage = "9"

            ' The customer name, address, place of supply and delivery address are written only
            ' for a real customer code. Otherwise those labels keep their designer text.
            If Custcode <> "" AndAlso Custcode <> 0 Then
                XrTaxinvoice.lblCustomerName.Text = xnode_cust.Attributes("CustomerName").Value & " " & xnode_cust.Attributes("CustomerCode").Value
                Dim GstCustinvoice As New StringBuilder
                Dim DeliveryAddress As New StringBuilder

                If xnode_cust.Attributes("CAAddress1").Value <> "" And xnode_cust.Attributes("CAAddress1").Value <> "0" Then
                    GstCustinvoice.Append(xnode_cust.Attributes("CAAddress1").Value & "," & vbCrLf)
                End If
                If xnode_cust.Attributes("CAAddress2").Value <> "" And xnode_cust.Attributes("CAAddress2").Value <> "0" Then
                    GstCustinvoice.Append(xnode_cust.Attributes("CAAddress2").Value & "," & vbCrLf)
                End If
                If xnode_cust.Attributes("CAAddress3").Value <> "" And xnode_cust.Attributes("CAAddress3").Value <> "0" Then
                    GstCustinvoice.Append(xnode_cust.Attributes("CAAddress3").Value & "," & vbCrLf)
                End If
                If xnode_cust.Attributes("CACityName").Value <> "" And xnode_cust.Attributes("CACityName").Value <> "0" Then
                    ' The city line includes CAPinCode without checking it, so an empty pincode
                    ' yields "City - ".
                    GstCustinvoice.Append(xnode_cust.Attributes("CACityName").Value & " - " & xnode_cust.Attributes("CAPinCode").Value & vbCrLf)
                End If
                If xnode_cust.Attributes("CAMobile").Value <> "" And xnode_cust.Attributes("CAMobile").Value <> "0" Then
                    GstCustinvoice.Append(xnode_cust.Attributes("CAMobile").Value & "," & vbCrLf)
                End If
                If xnode_cust.Attributes("CALandLine").Value <> "" And xnode_cust.Attributes("CALandLine").Value <> "0" Then
                    GstCustinvoice.Append(xnode_cust.Attributes("CALandLine").Value & vbCrLf)
                End If

                ' The customer GSTIN is taken from the bill header's GSTNumber and trimmed, not
                ' from the customer record.
                If xnode_bill.Attributes("GSTNumber").Value <> "" Then
                    GstCustinvoice.Append("GSTIN:" & Trim(xnode_bill.Attributes("GSTNumber").Value) & vbCrLf)
                End If
                If xnode_cust.Attributes("CIN").Value <> "" And xnode_cust.Attributes("CIN").Value <> "0" Then
                    GstCustinvoice.Append(xnode_cust.Attributes("CIN").Value)
                End If

                XrTaxinvoice.lblAddress1.Text = GstCustinvoice.ToString()
                ' Place of supply shows the state name and state code joined by " & " when both
                ' are usable. Otherwise it shows whichever one is present, and if neither is, the
                ' cell keeps its designer text.
                Dim podsname As String = xnode_bill.Attributes("PODStateName").Value
                Dim podsnumber As String = xnode_bill.Attributes("PODState").Value
                If podsname <> "" And podsname <> "0" And podsnumber <> "" And podsnumber <> "0" Then
                    XrTaxinvoice.cellPlaceOfSupply.Text = ": " & podsname & " & " & podsnumber
                ElseIf podsname <> "" And podsname <> "0" Then
                    XrTaxinvoice.cellPlaceOfSupply.Text = ": " & podsname
                ElseIf podsnumber <> "" And podsnumber <> "0" Then
                    XrTaxinvoice.cellPlaceOfSupply.Text = ": " & podsnumber
                End If

                ' The delivery address is built from the bill header's POD fields, skipping empty
                ' and "0" values, each ending with a comma and line break.
                If xnode_bill.Attributes("PODAddress1").Value <> "" And xnode_bill.Attributes("PODAddress1").Value <> "0" Then
                    DeliveryAddress.Append(Trim(xnode_bill.Attributes("PODAddress1").Value) & "," & vbCrLf)
                End If
                If xnode_bill.Attributes("PODAddress2").Value <> "" And xnode_bill.Attributes("PODAddress2").Value <> "0" Then
                    DeliveryAddress.Append(xnode_bill.Attributes("PODAddress2").Value & "," & vbCrLf)
                End If
                If xnode_bill.Attributes("PODAddress3").Value <> "" And xnode_bill.Attributes("PODAddress3").Value <> "0" Then
                    DeliveryAddress.Append(xnode_bill.Attributes("PODAddress3").Value & "," & vbCrLf)
                End If
                If xnode_bill.Attributes("PODPinCode").Value <> "" And xnode_bill.Attributes("PODPinCode").Value <> "0" Then
                    DeliveryAddress.Append(xnode_bill.Attributes("PODPinCode").Value & "," & vbCrLf)
                End If
                If xnode_bill.Attributes("PODStateName").Value <> "" And xnode_bill.Attributes("PODStateName").Value <> "0" Then
                    DeliveryAddress.Append(xnode_bill.Attributes("PODStateName").Value & "," & vbCrLf)
                End If

                XrTaxinvoice.cellDaName.Text = DeliveryAddress.ToString()

            End If

            Stage = "1005"
            ' Example: store 12, terminal 3 and BillFullNumber "A15" give "S12-T3-A15".
            XrTaxinvoice.lblInvoiceNo.Text = "S" & Print_StoreCode & "-" & "T" & Print_TerminalNumber & "-" & BillFullNumber

            ' BillDate1 is parsed with CDate under the current culture and reprinted as
            ' dd-MM-yyyy. BillTime is appended as received.
            If xnode_bill.Attributes("BillDate1").Value.Trim <> "" Then
                XrTaxinvoice.lblDate.Text = CDate(xnode_bill.Attributes("BillDate1").Value).ToString("dd-MM-yyyy") & " " & xnode_bill.Attributes("BillTime").Value
            End If

            XrTaxinvoice.lblAmtInWords.Text = Fennoren.Web.Help.Helper.AmountInWords(xnode_bill.Attributes("BillAmount").Value)

            Stage = "14"
            XrTaxinvoice.DataSource = dsBalance
            XrTaxinvoice.DataMember = "Product"
            Dim ConfigColumnHeaderName As String = ""

            ' Each amount is made positive and rewritten as a formatted string, and the totals are
            ' then summed from the rounded strings, so a footer always equals the sum of printed
            ' values. With Precision "0.00", 3.456 and 1.234 print as 3.46 and 1.23 and total
            ' 4.69. Quantity only loses its sign and is not formatted.
            For Each drProdDetails As DataRow In dsBalance.Tables(0).Rows
                ' The column header label takes ConfigColName from the last row; an empty table
                ' leaves it as "".
                ConfigColumnHeaderName = drProdDetails("ConfigColName")
                drProdDetails("Quantity") = Math.Abs(CDbl(drProdDetails("Quantity")))
                drProdDetails("Discount1") = Format(Math.Abs(CDbl(drProdDetails("Discount1"))), Precision)
                drProdDetails("BaseValue") = Format(Math.Abs(CDbl(drProdDetails("BaseValue"))), Precision)
                drProdDetails("CGSTAmount") = Format(Math.Abs(CDbl(drProdDetails("CGSTAmount"))), Precision)
                drProdDetails("SGSTAmount") = Format(Math.Abs(CDbl(drProdDetails("SGSTAmount"))), Precision)
                drProdDetails("CESSAmount") = Format(Math.Abs(CDbl(drProdDetails("CESSAmount"))), Precision)
                drProdDetails("TaxAmount") = Format(Math.Abs(CDbl(drProdDetails("TaxAmount"))), Precision)
                drProdDetails("TransactionAmount") = Format(Math.Abs(CDbl(drProdDetails("TransactionAmount"))), Precision)
                Total_CGST = Total_CGST + CDbl(drProdDetails("CGSTAmount"))
                Total_SGST = Total_SGST + CDbl(drProdDetails("SGSTAmount"))
                ' Total_IGST is summed from the CGSTAmount column, the same column the per-line
                ' IGST amount cell is bound to in the Category 2 layout.
                Total_IGST = Total_IGST + CDbl(drProdDetails("CGSTAmount"))
                Total_Cess = Total_Cess + CDbl(drProdDetails("CESSAmount"))
                Total_BillQty = Total_BillQty + CDbl(drProdDetails("Quantity"))
                Total_OldDisc = Total_OldDisc + CDbl(drProdDetails("Discount1"))
                Total_BaseVal = Total_BaseVal + CDbl(drProdDetails("BaseValue"))
            Next

            XrTaxinvoice.DataSource = dsBalance
            XrTaxinvoice.DataMember = "Product"

            ' Bindings use "Product.<column>" paths against dsBalance, so each column named here
            ' must exist in the detail XML.
            XrTaxinvoice.cellSno.DataBindings.Add("Text", dsBalance, "Product.SNo")
            XrTaxinvoice.cellproductname.DataBindings.Add("Text", dsBalance, "Product.ProductName")
            XrTaxinvoice.cellHSN.DataBindings.Add("Text", dsBalance, "Product.HSNCode")
            XrTaxinvoice.cellQty.DataBindings.Add("Text", dsBalance, "Product.Quantity")
            XrTaxinvoice.cellRate.DataBindings.Add("Text", dsBalance, "Product.Price")
            XrTaxinvoice.cellbaseprice.DataBindings.Add("Text", dsBalance, "Product.BaseValue")
            XrTaxinvoice.cellAmt.DataBindings.Add("Text", dsBalance, "Product.TransactionAmount")
            XrTaxinvoice.cellPDisc.DataBindings.Add("Text", dsBalance, "Product.Discount1")
            XrTaxinvoice.cellAltProductCode.DataBindings.Add("Text", dsBalance, "Product.AlternateProductCodes")

            ' Category 2 binds the rate and amount into the IGST cells and writes only the IGST
            ' total. Categories 1 and 3 bind CSTValue/CGSTAmount and LSTValue/SGSTAmount and write
            ' the CGST and SGST totals. Any other Category binds no tax cells and leaves the
            ' totals unset.
            If Category = 2 Then
                XrTaxinvoice.celligstrate.DataBindings.Add("Text", dsBalance, "Product.CSTValue")
                XrTaxinvoice.celligstamt.DataBindings.Add("Text", dsBalance, "Product.CGSTAmount")
                XrTaxinvoice.cellcgstrate.DataBindings.Add("Text", dsBalance, 0)
                XrTaxinvoice.cellcgstamt.DataBindings.Add("Text", dsBalance, 0)
                XrTaxinvoice.cellsgstrate.DataBindings.Add("Text", dsBalance, 0)
                XrTaxinvoice.cellsgstamt.DataBindings.Add("Text", dsBalance, 0)
                XrTaxinvoice.cellTotalIGST.Text = Format(Total_IGST, Precision)
            ElseIf Category = 1 Or Category = 3 Then
                XrTaxinvoice.cellcgstrate.DataBindings.Add("Text", dsBalance, "Product.CSTValue")
                XrTaxinvoice.cellcgstamt.DataBindings.Add("Text", dsBalance, "Product.CGSTAmount")
                XrTaxinvoice.cellsgstrate.DataBindings.Add("Text", dsBalance, "Product.LSTValue")
                XrTaxinvoice.cellsgstamt.DataBindings.Add("Text", dsBalance, "Product.SGSTAmount")
                XrTaxinvoice.celligstrate.DataBindings.Add("Text", dsBalance, 0)
                XrTaxinvoice.celligstamt.DataBindings.Add("Text", dsBalance, 0)
                XrTaxinvoice.cellTotalSGST.Text = Format(Total_SGST, Precision)
                XrTaxinvoice.cellTotalCGST.Text = Format(Total_CGST, Precision)

            End If

            XrTaxinvoice.cellcessamt.DataBindings.Add("Text", dsBalance, "Product.CESSAmount")
            XrTaxinvoice.cellConfigCol.DataBindings.Add("Text", dsBalance, "Product.ConfigCol")
            XrTaxinvoice.cellMRP.DataBindings.Add("Text", dsBalance, "Product.MRPNew")

            ' The quantity total is assigned through implicit Double-to-String conversion, without
            ' the Precision format.
            XrTaxinvoice.cellTotalQty.Text = Total_BillQty
            XrTaxinvoice.cellTotalDisc.Text = Format(Total_OldDisc, Precision)

            XrTaxinvoice.cellTotalBaseValue.Text = Format(Total_BaseVal, Precision)

            XrTaxinvoice.cellTotalCESS.Text = Format(Total_Cess, Precision)

            ' The grand total comes from the header BillAmount, made positive, rather than from
            ' the summed line values.
            XrTaxinvoice.cellTotalAmount.Text = Format(Math.Abs(CDbl(xnode_bill.Attributes("BillAmount").Value)), Precision)

            XrTaxinvoice.lblConfigCol.Text = ConfigColumnHeaderName

            Stage = "997"
            'PAYMENT DETAILS 
            If GstDetails.Length > 0 Then
                GstDetails.Remove(0, GstDetails.Length)
            End If
            ' The Cmd field is reassigned here; GETCustomerXML has already disposed the command it
            ' created. This one is disposed in Finally.
            Cmd = Helper.GetCommand()
            Cmd.Connection = Con
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "ssp_BillCopyPaymentDetails"
            Cmd.Parameters.Add(Factory.CreateParameter(Con, "BDate", Print_TransactionDate))
            Cmd.Parameters.Add(Factory.CreateParameter(Con, "BSeries", Print_TransactionSeries))
            Cmd.Parameters.Add(Factory.CreateParameter(Con, "BNumber", Print_TransactionNumber))
            Cmd.Parameters.Add(Factory.CreateParameter(Con, "SCode", Print_StoreCode))
            PaymentAdapter = Helper.GetDataAdapter()
            PaymentAdapter.SelectCommand = Cmd
            ' Adds a BillPayments table to the same DataSet the report is bound to. The report's
            ' DataMember stays Product, so these rows are only read by the loop below.
            PaymentAdapter.Fill(dsBalance, "BillPayments")
            Stage = "290"

            ' Non-discount rows are joined with " , " once text exists, e.g. Cash 500 then a Visa
            ' card 200 give "Cash = 500 ,  CreditCard(Visa)=200". Discount rows (IsDiscount 1) are
            ' appended with no separator, and only for Coupon or GV. Other modes with IsDiscount
            ' 1, and any other IsDiscount value, add nothing.
            For Each BillPaydr As DataRow In dsBalance.Tables("BillPayments").Rows
                Stage = "23"
                If BillPaydr("IsDiscount") = 0 Then
                    If BillPaydr("PaymentMode") = "Coupon" Then
                        If GstDetails.Length > 0 Then
                            GstDetails.Append(" , " & BillPaydr("PaymentMode") & "=" & "(" & BillPaydr("ModeReference") & "," & "coupon type=" & BillPaydr("ModeType") & "," & "Amount=" & BillPaydr("Amount") & ")")
                        Else
                            GstDetails.Append(BillPaydr("PaymentMode") & "=" & "(" & BillPaydr("ModeReference") & "," & "Coupon type=" & BillPaydr("ModeType") & "," & "Amount=" & BillPaydr("Amount") & ")")
                        End If
                    ElseIf BillPaydr("PaymentMode") = "GV" Then
                        If GstDetails.Length > 0 Then
                            GstDetails.Append(" , " & BillPaydr("PaymentMode") & "=" & "(" & BillPaydr("ModeReference") & "," & "Amount=" & BillPaydr("Amount") & ")")
                        Else
                            GstDetails.Append(BillPaydr("PaymentMode") & "=" & "(" & BillPaydr("ModeReference") & "," & "Amount=" & BillPaydr("Amount") & ")")
                        End If

                    ElseIf BillPaydr("PaymentMode") = "CreditCard" Then
                        If GstDetails.Length > 0 Then
                            GstDetails.Append(" ,  " & BillPaydr("PaymentMode") & "(" & BillPaydr("ModeType") & ")=" & BillPaydr("Amount"))
                        Else
                            ' A card payment that comes first starts with a space, unlike the
                            ' other first-entry branches.
                            GstDetails.Append(" " & BillPaydr("PaymentMode") & "(" & BillPaydr("ModeType") & ")=" & BillPaydr("Amount"))
                        End If
                    Else
                        If GstDetails.Length > 0 Then
                            Stage = "25"
                            GstDetails.Append(" , " & BillPaydr("PaymentMode") & " = " & BillPaydr("Amount"))
                        Else
                            Stage = "26"
                            GstDetails.Append(BillPaydr("PaymentMode") & " = " & BillPaydr("Amount"))
                        End If
                    End If
                ElseIf BillPaydr("IsDiscount") = 1 Then
                    If BillPaydr("PaymentMode") = "Coupon" Then
                        GstDetails.Append(BillPaydr("PaymentMode") & "=" & "(" & BillPaydr("ModeReference") & "," & "Coupon type=" & BillPaydr("ModeType") & " Amount=" & BillPaydr("Amount") & ")")
                    ElseIf BillPaydr("PaymentMode") = "GV" Then
                        GstDetails.Append(BillPaydr("PaymentMode") & ":" & " " & BillPaydr("ModeReference") & "," & " Amount=" & BillPaydr("Amount") & ")")
                    End If

                End If

            Next
            Stage = "27"

            ' The prefix is inserted after the loop, so a bill with no payment rows prints
            ' "Payment Details : " alone.
            GstDetails.Insert(0, "Payment Details : ")
            XrTaxinvoice.lblPDetails.Text = GstDetails.ToString()

            Stage = "28"
            ' The tax break-up procedure takes a different parameter set from the bill-copy
            ' helpers: the Date value itself, plus terminal number and TransId.
            ParamTable = New Hashtable()
            ParamTable.Add("TransDate", Print_TransactionDate)
            ParamTable.Add("TransSeries", Print_TransactionSeries)
            ParamTable.Add("TransNumber", Print_TransactionNumber)
            ParamTable.Add("StoreCode", Print_StoreCode)
            ParamTable.Add("TerminalNumber", Print_TerminalNumber)
            ParamTable.Add("TransID", TransId)
            ds4TaxDetails = New DataSet
            ' Fills ds4TaxDetails; only its first table is read below.
            Call Helper.GetTaxBreakUpResult(Con, ParamTable, "SSP_GetTaxBreakUp4Transaction", True, Nothing, ds4TaxDetails, Nothing, Nothing)

            FontName = "Tahoma"
            FontSize = 9
            font1 = New Font(FontName, FontSize, FontStyle.Regular)

            ConfigColName = ""

            ' ConfigColName names the tax break-up column shown in the SGST/UTGST position: "SGST"
            ' for categories 0 to 2 and "UTGST" for 3. The row lookups below need one of these, so
            ' Category must be 0 to 3 whenever break-up rows exist.
            If Category = 1 Or Category = 0 Then
                XrTaxinvoice.XrTableCell34.Text = "SGST"
                ConfigColName = "SGST"
            ElseIf Category = 2 Then
                XrTaxinvoice.XrTableCell34.Text = "SGST"
                ConfigColName = "SGST"
            ElseIf Category = 3 Then
                XrTaxinvoice.XrTableCell34.Text = "UTGST"
                ConfigColName = "UTGST"
            End If
            Mytable = ds4TaxDetails.Tables(0)
            ' The first break-up row fills the designer's fixed cells. Each later row is built as
            ' a new XRTableRow and appended to TableTaxDetails, with cells in the same order:
            ' description, base value, SGST/UTGST, CGST, IGST, cess and tax amount.
            For index As Integer = 0 To Mytable.Rows.Count - 1

                temprow = Mytable.Rows(index)
                rowIndex = index + 1
                If rowIndex = 1 Then
                    If temprow("Description") <> "" Then
                        XrTaxinvoice.cellDesc.Text = temprow("Description")
                    Else
                        XrTaxinvoice.cellDesc.Text = ""

                    End If
                    ' Val reads the leading number of the field's text and gives 0 for text that
                    ' does not start with a number, so such values take the zero branch.
                    If Val(temprow("BaseValue")) <> 0 Then
                        XrTaxinvoice.cellBaseValue.Text = Format(Val(temprow("BaseValue")), Precision)
                    Else
                        XrTaxinvoice.cellBaseValue.Text = Precision
                    End If

                    If Val(temprow("Cess")) <> 0 Then
                        XrTaxinvoice.cellCess.Text = Format(Val(temprow("Cess")), Precision)
                    Else
                        XrTaxinvoice.cellCess.Text = Precision
                    End If

                    If Val(temprow("TaxAmount")) <> 0 Then
                        XrTaxinvoice.cellTaxValue.Text = Format(Val(temprow("TaxAmount")), Precision)
                    Else
                        XrTaxinvoice.cellTaxValue.Text = Precision
                    End If

                    If Val(temprow(ConfigColName)) <> 0 Then
                        XrTaxinvoice.cellSorUTgst.Text = Format(Val(temprow(ConfigColName)), Precision)
                    Else
                        XrTaxinvoice.cellSorUTgst.Text = Precision
                    End If

                    If Val(temprow("CGST")) <> 0 Then
                        XrTaxinvoice.cellCGST1.Text = Format(Val(temprow("CGST")), Precision)
                    Else
                        XrTaxinvoice.cellCGST1.Text = Precision
                    End If

                    If Val(temprow("IGST")) <> 0 Then
                        XrTaxinvoice.celliGST1.Text = Format(Val(temprow("IGST")), Precision)
                    Else
                        XrTaxinvoice.celliGST1.Text = Precision
                    End If

                Else
                    ' The Tahoma 9 font, fixed widths and black borders are set for each appended
                    ' row to match the designer's first row. Only the first cell has a left
                    ' border, so the row's edge is drawn once.
                    Row1 = New XRTableRow()

                    Row1.Font = font1
                    Row1.Height = 20
                    Row1.Width = 517

                    Cell = New XRTableCell()
                    Cell.Width = 96
                    ' Format with an empty format string just turns the description into text.
                    Cell.Text = Format(temprow("Description"), "")
                    Cell.TextAlignment = TextAlignment.MiddleLeft
                    Cell.Borders = BorderSide.Left Or BorderSide.Right Or BorderSide.Bottom
                    Cell.BorderColor = Color.Black
                    Cell.Font = font1
                    Row1.Cells.Add(Cell)

                    Cell = New XRTableCell()
                    Cell.Width = 87
                    Cell.Font = font1
                    Cell.BorderColor = Color.Black
                    Cell.Text = Format(Val(temprow("Basevalue")), Precision)
                    Cell.TextAlignment = TextAlignment.MiddleRight
                    Cell.Borders = BorderSide.Right Or BorderSide.Bottom
                    Row1.Cells.Add(Cell)

                    Cell = New XRTableCell()
                    Cell.Width = 83
                    Cell.Font = font1
                    Cell.BorderColor = Color.Black
                    Cell.Text = Format(Val(temprow(ConfigColName)), Precision)
                    Cell.TextAlignment = TextAlignment.MiddleRight
                    Cell.Borders = BorderSide.Right Or BorderSide.Bottom
                    Row1.Cells.Add(Cell)

                    Cell = New XRTableCell()
                    Cell.Width = 83
                    Cell.Font = font1
                    Cell.BorderColor = Color.Black
                    Cell.Text = Format(Val(temprow("CGST")), Precision)
                    Cell.TextAlignment = TextAlignment.MiddleRight
                    Cell.Borders = BorderSide.Right Or BorderSide.Bottom
                    Row1.Cells.Add(Cell)

                    Cell = New XRTableCell()
                    Cell.Width = 83
                    Cell.Font = font1
                    Cell.BorderColor = Color.Black
                    Cell.Text = Format(Val(temprow("IGST")), Precision)
                    Cell.TextAlignment = TextAlignment.MiddleRight
                    Cell.Borders = BorderSide.Right Or BorderSide.Bottom
                    Row1.Cells.Add(Cell)

                    Cell = New XRTableCell()
                    Cell.Width = 83
                    Cell.Font = font1
                    Cell.BorderColor = Color.Black
                    Cell.Text = Format(Val(temprow("Cess")), Precision)
                    Cell.TextAlignment = TextAlignment.MiddleRight
                    Cell.Borders = BorderSide.Right Or BorderSide.Bottom
                    Row1.Cells.Add(Cell)

                    Cell = New XRTableCell()
                    Cell.Width = 82
                    Cell.Font = font1
                    Cell.BorderColor = Color.Black
                    Cell.Text = Format(Val(temprow("TaxAmount")), Precision)
                    Cell.TextAlignment = TextAlignment.MiddleRight
                    Cell.Borders = BorderSide.Right Or BorderSide.Bottom
                    Row1.Cells.Add(Cell)
                    XrTaxinvoice.TableTaxDetails.Rows.Add(Row1)

                End If
            Next

            ' BrandOrStoreName already falls back to the store name, so ClientName is used only
            ' when both the brand and the store name are empty.
            If BrandOrStoreName <> "" Then
                XrTaxinvoice.BrandORsetupName.Text = BrandOrStoreName
            Else
                XrTaxinvoice.BrandORsetupName.Text = ClientName
            End If

            ' The store-specific "<StoreCode>.rtf" terms file is preferred over the shared
            ' Terms.rtf in the folder from Helper.GetParentFolderName. MapPath needs
            ' HttpContext.Current, so this runs only inside a web request, and with neither file
            ' present the label keeps its designer content.
            If File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Helper.GetParentFolderName() & "/" & Print_StoreCode & ".rtf")) Then
                XrTaxinvoice.lblTerms.LoadFile(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Helper.GetParentFolderName() & "/" & Print_StoreCode & ".rtf"))
            ElseIf File.Exists(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Helper.GetParentFolderName() & "/Terms.rtf")) Then
                XrTaxinvoice.lblTerms.LoadFile(System.Web.HttpContext.Current.Server.MapPath("/shopaid/billpages/bills/Terms/" & Helper.GetParentFolderName() & "/Terms.rtf"))
            End If

            XrTaxinvoice.lblSign.Text = "Signature & Seal"

            ' AdditionalInformation is preferred over Remarks, and if both are empty the label is
            ' cleared.
            If xnode_bill.Attributes("AdditionalInformation").Value <> "" Then
                XrTaxinvoice.lblRemarks.Text = "Remarks :" & xnode_bill.Attributes("AdditionalInformation").Value
            ElseIf xnode_bill.Attributes("Remarks").Value <> "" Then
                XrTaxinvoice.lblRemarks.Text = "Remarks :" & xnode_bill.Attributes("Remarks").Value
            Else
                XrTaxinvoice.lblRemarks.Text = ""
            End If

            ' The report holds dsBalance in memory, so its bindings still have data after Finally
            ' closes the connection.
            Return XrTaxinvoice

        Catch ex As System.IO.IOException
            ' ApplicationExceptions raised above, such as a bad XML response, are not IOException
            ' or DbException. They reach the last handler, which appends the stage, e.g. "<text> -
            ' ssp_BillCopyHeader4Print   2".
            Throw New ApplicationException(Stage & "Server Error    " & ex.Message)
        Catch ex As DbException
            ' For database errors, the exception goes to Helper.FormatErrorMessage, and the thrown
            ' message carries only the fixed text and the stage.
            Helper.FormatErrorMessage(ex, ErrorMsgFormat.Plain)
            Throw New ApplicationException("Internal Server Error    " & Stage)
        Catch ex As Exception
            Throw New ApplicationException(ex.Message & "   " & Stage)
        Finally
            ' The connection is closed whether or not this method opened it.
            If Con IsNot Nothing Then
                Con.Close()
            End If
            If Cmd IsNot Nothing Then
                Cmd.Dispose()
            End If
            If PaymentAdapter IsNot Nothing Then
                PaymentAdapter.Dispose()
            End If
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs ssp_GetCustomerDetails4Print on the Con field and returns its scalar as a string. Con
    ''' must already be open, so it is only usable while CreatePrint is running. ErrChk shows how
    ''' far it got: 0 while the command is created, 1 while parameters are added (a non-numeric code
    ''' fails Integer.Parse here), 2 during execution.
    ''' </summary>
    Public Function GETCustomerXML(ByVal CCode As Object) As String
        Dim ErrChk As Int16

        Try
            ErrChk = 0
            Cmd = Con.CreateCommand
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "ssp_GetCustomerDetails4Print"
            ErrChk = 1
            Cmd.Parameters.Add(Factory.CreateParameter(Con, "CustomerCode", Integer.Parse(CCode)))
            Cmd.Parameters.Add(Factory.CreateParameter(Con, "StoreCode", Print_StoreCode))
            ErrChk = 2
            ' ExecuteScalar's Object result is converted to String on return; CreatePrint then
            ' checks it for "<CustomerInfo>".
            Return Cmd.ExecuteScalar

        Catch ex As Exception
            ' Only the ErrChk step is reported; the original exception's message is not included.
            Throw New ApplicationException("GETCustomerXML - ErrChk - " & ErrChk.ToString)
        Finally
            ' Disposes the command held in the shared Cmd field; CreatePrint assigns a new command
            ' before its payment query.
            If Cmd IsNot Nothing Then
                Cmd.Dispose()
            End If
        End Try
    End Function
End Class
