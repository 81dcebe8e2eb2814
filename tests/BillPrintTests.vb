Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports PrintBill
Imports Xunit

' Prints the bills of TestBills.sql (loaded by stubs/db/setup.sh) as the host does: BillPage, in an
' ASP.NET application on tests/web, calls the plug-in through IBillPrint and returns the report as
' HTML, read here by control name.
Public Class BillPrintTests
    ''' <summary>
    ''' The page is created once for the class, so every fact prints through the same ASP.NET
    ''' application domain; the folder above the test binaries is the application root, whose bin
    ''' must hold this program.
    ''' </summary>
    Private Shared ReadOnly Page As BillPage = BillPage.Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))

    Private Shared Function Print(storeCode As Integer, number As Integer, Optional type As String = "Tax Invoice") As String
        ' Terminal 3, 1 December 2026 and series T are fixed, so store 901, terminal 3 and number
        ' 1 give the invoice number S901-T3-T1 checked below.
        Return Page.Print(storeCode, 3, New Date(2026, 12, 1), "T", number, type)
    End Function

    ' The texts of the controls of that name, one for each time the report shows it.
    Private Shared Function Texts(html As String, name As String) As String()
        ' Without Singleline the lazy match cannot cross a line break, and container controls end
        ' their opening tag with one, so only leaf controls match. Any <br> is turned back into a
        ' line feed before the HTML encoding is undone.
        Return Regex.Matches(html, "class=""" & name & """>(.*?)</").Cast(Of Match)().
            Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value.Replace("<br>", vbLf))).ToArray()
    End Function

    Private Shared Function Text(html As String, name As String) As String
        ' Single throws when the name matches none or several times, so this also asserts that the
        ' control appears exactly once.
        Return Texts(html, name).Single()
    End Function

    <Fact>
    Public Sub PrintsTaxInvoiceWithCustomer()
        Dim r = Print(901, 1)
        Assert.Equal(vbLf & "Test Brand" & vbLf & "Tax Invoice" & vbLf, Text(r, "cellHead"))
        Assert.Equal("S901-T3-T1", Text(r, "lblInvoiceNo"))
        Assert.Equal("01-12-2026 10:30", Text(r, "lblDate"))
        Assert.Equal("12 MG Road," & vbLf & "Bengaluru - 560001." & vbLf & "Karnataka , India" & vbLf &
            "Mobile : 9800000001 , Telephone No : 080-2222" & vbLf & vbLf & "Email :  store@example.com" & vbLf &
            "GSTIN: 29ABCDE1234F1Z5" & vbLf, Text(r, "lblStoreAdd"))
        Assert.Equal("Asha Rao 9001", Text(r, "lblCustomerName"))
        Assert.Equal("4 Park Street," & vbLf & "Bengaluru - 560002" & vbLf & "9800000002," & vbLf & "GSTIN:29AAAAA0000A1Z5" & vbLf, Text(r, "lblAddress1"))
        Assert.Equal(": Karnataka & 29", Text(r, "cellPlaceOfSupply"))
        Assert.Equal("4 Park Street," & vbLf & "560002," & vbLf & "Karnataka," & vbLf, Text(r, "cellDaName"))
        Assert.Equal({"Cotton Shirt", "Denim Jeans"}, Texts(r, "cellproductname"))
        Assert.Equal({"2", "1"}, Texts(r, "cellQty"))
        Assert.Equal({"1000.00", "1100.00"}, Texts(r, "cellbaseprice"))
        Assert.Equal({"0.00", "100.00"}, Texts(r, "cellPDisc"))
        Assert.Equal({"25.00", "27.50"}, Texts(r, "cellcgstamt"))
        Assert.Equal({"", ""}, Texts(r, "celligstamt"))
        Assert.Equal({"1050.00", "1155.00"}, Texts(r, "cellAmt"))
        ' The totals follow the two lines: quantity 2 + 1 = 3, base 1000.00 + 1100.00 = 2100.00,
        ' CGST 25.00 + 27.50 = 52.50, amount 1050.00 + 1155.00 = 2205.00; IGST stays blank on a
        ' CGST/SGST bill.
        Assert.Equal({"3", "100.00", "2100.00", "52.50", "52.50", "", "0.00", "2205.00", "Size"},
            {"cellTotalQty", "cellTotalDisc", "cellTotalBaseValue", "cellTotalCGST", "cellTotalSGST", "cellTotalIGST", "cellTotalCESS",
             "cellTotalAmount", "lblConfigCol"}.Select(Function(name) Text(r, name)))
        Assert.Equal("Rupees Two Thousand Two Hundred Five Only", Text(r, "lblAmtInWords"))
        Assert.Equal("Payment Details : Cash = 1050.00 ,  CreditCard(VISA)=1155.00", Text(r, "lblPDetails"))
        ' There is one tax row for the single 5% rate: base 2100.00 and tax 52.50 + 52.50 =
        ' 105.00.
        Assert.Equal({"GST 5%", "2100.00", "52.50", "52.50", "0.00", "0.00", "105.00"}, TaxRows(r).Single())
        Assert.Equal("Remarks :Gift wrap", Text(r, "lblRemarks"))
    End Sub

    ' The cell texts of each row of TableTaxDetails.
    Private Shared Function TaxRows(html As String) As String()()
        ' Singleline lets the match span the table's lines, and the lazy group ends at the table's
        ' first closing tag.
        Dim table = Regex.Match(html, "class=""TableTaxDetails"">(.*?)</table>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(table, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().
            Select(Function(row) Regex.Matches(row.Value, "<td[^>]*>(.*?)</td>").Cast(Of Match)().Select(Function(c) c.Groups(1).Value).ToArray()).ToArray()
    End Function

    <Fact>
    Public Sub HeadingFollowsTransIdCopyValidityAndBrand()
        Dim creditNote = Print(901, 2)
        Assert.Equal(vbLf & "Test Brand" & vbLf & "Sales Return / Credit Note" & vbLf, Text(creditNote, "cellHead"))
        Assert.Equal({"1", "500.00", "525.00"}, {Text(creditNote, "cellQty"), Text(creditNote, "cellbaseprice"), Text(creditNote, "cellTotalAmount")})
        ' The copy type is passed as Bill COPY here and as Bill Copy below, and both give a copy
        ' heading.
        Assert.EndsWith(vbLf & "Sales Return / Credit Note Copy" & vbLf, Text(Print(901, 2, "Bill COPY"), "cellHead"))
        Assert.EndsWith(vbLf & "Tax Invoice CANCELLED" & vbLf, Text(Print(901, 4, "Bill Copy"), "cellHead"))
        Dim noBrand = Print(902, 5)
        ' Store 902 has no brand, so the heading takes the client name and BrandORsetupName reads
        ' Corner Store.
        Assert.Equal(vbLf & "Test Client" & vbLf & "Tax Invoice" & vbLf, Text(noBrand, "cellHead"))
        Assert.Equal("Corner Store", Text(noBrand, "BrandORsetupName"))
    End Sub

    <Fact>
    Public Sub TaxType2BindsIgstAndTaxType3LabelsUtgst()
        Dim igst = Print(901, 3)
        ' On this tax type 2 bill, 12% of the 1000.00 base (120.00) goes to IGST, while the CGST
        ' and SGST cells stay blank.
        Assert.Equal({"12.00", "120.00", "", "", "", ""}, {"celligstrate", "celligstamt", "cellcgstrate", "cellcgstamt", "cellsgstrate", "cellsgstamt"}.
            Select(Function(name) Text(igst, name)))
        Assert.Equal({"120.00", "", "", "SGST", "SGST"}, {"cellTotalIGST", "cellTotalCGST", "cellTotalSGST", "lblUTGST", "XrTableCell34"}.
            Select(Function(name) Text(igst, name)))
        Assert.Equal({"GST 12%", "1000.00", "0.00", "0.00", "120.00", "0.00", "120.00"}, TaxRows(igst).Single())

        Dim utgst = Print(901, 4)
        Assert.Equal({"UTGST", "UTGST"}, {Text(utgst, "lblUTGST"), Text(utgst, "XrTableCell34")})
        Assert.Equal({"5.00", "9.00"}, Texts(utgst, "cellsgstamt"))
        ' In this tax type 3 bill, the 5% row splits into 2.5% CGST and 2.5% UTGST, 5.00 each on
        ' 200.00, for 10.00 in all.
        Assert.Equal({"GST 5%", "200.00", "5.00", "5.00", "0.00", "0.00", "10.00"}, TaxRows(utgst)(0))
    End Sub

    <Fact>
    Public Sub WalkInBillHasNoCustomerBlock()
        Dim r = Print(901, 4)
        Assert.Equal({"", "", "", ""}, {"lblCustomerName", "lblAddress1", "cellPlaceOfSupply", "cellDaName"}.Select(Function(name) Text(r, name)))
        Assert.Equal("S901-T3-T4", Text(r, "lblInvoiceNo"))
        Assert.Equal("", Text(Print(902, 5), "lblCustomerName"))
    End Sub

    <Fact>
    Public Sub CouponAndVoucherPaymentsAreJoined()
        ' The expected text is matched exactly, spacing and punctuation included, with the last
        ' coupon and voucher entries run together after the first ones.
        Assert.Equal("Payment Details : Cash = 78.00 , Coupon=(CP1,coupon type=FLAT,Amount=100.00) , GV=(GV9,Amount=200.00)" &
            "Coupon=(CPD,Coupon type=PCT Amount=50.00)GV: GVD, Amount=25.00)", Text(Print(901, 4), "lblPDetails"))
    End Sub

    <Fact>
    Public Sub SecondTaxRateIsAppendedToTaxTable()
        Dim rows = TaxRows(Print(901, 4))
        Assert.Equal(2, rows.Length)
        ' The 12% row splits 6% each way on a base of 150.00: 9.00 + 9.00 = 18.00.
        Assert.Equal({"GST 12%", "150.00", "9.00", "9.00", "0.00", "0.00", "18.00"}, rows(1))
    End Sub

    <Fact>
    Public Sub StoreTermsComeBeforeCommonTerms()
        ' Store 901 has terms of its own, while store 902 gets the terms shared by all stores.
        Assert.Equal("Terms of store 901", Text(Print(901, 4), "lblTerms"))
        Assert.Equal("Terms for every store", Text(Print(902, 5), "lblTerms"))
    End Sub

    <Fact>
    Public Sub RemarksFallBackToRemarksThenBlank()
        Assert.Equal("Remarks :Size exchange", Text(Print(901, 2), "lblRemarks"))
        Assert.Equal("", Text(Print(901, 4), "lblRemarks"))
    End Sub

    <Fact>
    Public Sub MissingBillNamesTheHeaderProcedure()
        ' Bill 99 does not exist, so the failure surfaces as an ApplicationException naming the
        ' header procedure, which is the exception type Main reports with exit code 1.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() Print(901, 99))
        Assert.Contains("ssp_BillCopyHeader4Print", ex.Message)
    End Sub
End Class
