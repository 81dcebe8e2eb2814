Imports DevExpress.XtraReports.UI

''' <summary>
''' The GST tax invoice or credit note that SyleTra fills for one bill: store block and heading,
''' customer block, one detail row a bill line, totals, payments, tax breakup, terms and remarks.
''' </summary>
Public Class RSyleTra
    Inherits XtraReport
    ''' <summary>
    ''' Every control is Friend so that code in the same assembly can set its text and bindings;
    ''' each Name is what the export writes as the class attribute and what the tests look controls
    ''' up by, so renaming one breaks those lookups.
    ''' </summary>
    Friend cellStrBrName As New XRTableCell With {.Name = "cellStrBrName"}
    Friend cellHead As New XRTableCell With {.Name = "cellHead"}
    Friend lblStoreAdd As New XRLabel With {.Name = "lblStoreAdd"}
    Friend lblInvoiceNo As New XRLabel With {.Name = "lblInvoiceNo"}
    Friend lblDate As New XRLabel With {.Name = "lblDate"}
    Friend lblCustomerName As New XRLabel With {.Name = "lblCustomerName"}
    Friend lblAddress1 As New XRLabel With {.Name = "lblAddress1"}
    Friend cellPlaceOfSupply As New XRTableCell With {.Name = "cellPlaceOfSupply"}
    Friend cellDaName As New XRTableCell With {.Name = "cellDaName"}
    Friend lblUTGST As New XRLabel With {.Name = "lblUTGST"}
    Friend lblConfigCol As New XRLabel With {.Name = "lblConfigCol"}

    ''' <summary>
    ''' These are the cells of the single detail row. The export repeats the detail band once for
    ''' each row of the report's DataMember, so each of these cells appears once per bill line,
    ''' while header and footer controls appear once.
    ''' </summary>
    Friend cellSno As New XRTableCell With {.Name = "cellSno"}
    Friend cellproductname As New XRTableCell With {.Name = "cellproductname"}
    Friend cellHSN As New XRTableCell With {.Name = "cellHSN"}
    Friend cellAltProductCode As New XRTableCell With {.Name = "cellAltProductCode"}
    Friend cellConfigCol As New XRTableCell With {.Name = "cellConfigCol"}
    Friend cellMRP As New XRTableCell With {.Name = "cellMRP"}
    Friend cellQty As New XRTableCell With {.Name = "cellQty"}
    Friend cellRate As New XRTableCell With {.Name = "cellRate"}
    Friend cellPDisc As New XRTableCell With {.Name = "cellPDisc"}
    Friend cellbaseprice As New XRTableCell With {.Name = "cellbaseprice"}
    Friend cellcgstrate As New XRTableCell With {.Name = "cellcgstrate"}
    Friend cellcgstamt As New XRTableCell With {.Name = "cellcgstamt"}
    Friend cellsgstrate As New XRTableCell With {.Name = "cellsgstrate"}
    Friend cellsgstamt As New XRTableCell With {.Name = "cellsgstamt"}
    Friend celligstrate As New XRTableCell With {.Name = "celligstrate"}
    Friend celligstamt As New XRTableCell With {.Name = "celligstamt"}
    Friend cellcessamt As New XRTableCell With {.Name = "cellcessamt"}
    Friend cellAmt As New XRTableCell With {.Name = "cellAmt"}

    ''' <summary>
    ''' These are the footer totals. The test bill with lines of 1050.00 and 1155.00 shows 2205.00
    ''' in cellTotalAmount and the same amount in words in lblAmtInWords.
    ''' </summary>
    Friend cellTotalQty As New XRTableCell With {.Name = "cellTotalQty"}
    Friend cellTotalDisc As New XRTableCell With {.Name = "cellTotalDisc"}
    Friend cellTotalBaseValue As New XRTableCell With {.Name = "cellTotalBaseValue"}
    Friend cellTotalCGST As New XRTableCell With {.Name = "cellTotalCGST"}
    Friend cellTotalSGST As New XRTableCell With {.Name = "cellTotalSGST"}
    Friend cellTotalIGST As New XRTableCell With {.Name = "cellTotalIGST"}
    Friend cellTotalCESS As New XRTableCell With {.Name = "cellTotalCESS"}
    Friend cellTotalAmount As New XRTableCell With {.Name = "cellTotalAmount"}
    Friend lblAmtInWords As New XRLabel With {.Name = "lblAmtInWords"}
    Friend lblPDetails As New XRLabel With {.Name = "lblPDetails"}
    ''' <summary>
    ''' This cell is the label of a tax column in the footer, which the tests expect to read SGST or
    ''' UTGST, the same text as lblUTGST.
    ''' </summary>
    Friend XrTableCell34 As New XRTableCell With {.Name = "XrTableCell34"}
    ''' <summary>
    ''' This table is kept as a field, unlike the tables made inline, so rows beyond the one the
    ''' constructor builds can be added to it; the tests expect a second row when a bill has a
    ''' second tax rate.
    ''' </summary>
    Friend TableTaxDetails As New XRTable With {.Name = "TableTaxDetails"}
    Friend cellDesc As New XRTableCell With {.Name = "cellDesc"}
    Friend cellBaseValue As New XRTableCell With {.Name = "cellBaseValue"}
    Friend cellSorUTgst As New XRTableCell With {.Name = "cellSorUTgst"}
    Friend cellCGST1 As New XRTableCell With {.Name = "cellCGST1"}
    Friend celliGST1 As New XRTableCell With {.Name = "celliGST1"}
    Friend cellCess As New XRTableCell With {.Name = "cellCess"}
    Friend cellTaxValue As New XRTableCell With {.Name = "cellTaxValue"}
    Friend BrandORsetupName As New XRLabel With {.Name = "BrandORsetupName"}
    Friend lblSign As New XRLabel With {.Name = "lblSign"}
    Friend lblTerms As New XRRichText With {.Name = "lblTerms"}
    Friend lblRemarks As New XRLabel With {.Name = "lblRemarks"}

    ''' <summary>
    ''' The bands are laid out as header, detail and footer, and within each band the controls
    ''' follow array order; the export writes them in that same order.
    ''' </summary>
    Public Sub New()
        Dim header As New ReportHeaderBand With {.Name = "ReportHeader"}
        ' Each header cell gets its own one-row table except cellPlaceOfSupply and cellDaName,
        ' which share one row.
        header.Controls.AddRange(New XRControl() {Table(New XRTable, cellStrBrName), Table(New XRTable, cellHead), lblStoreAdd,
            lblInvoiceNo, lblDate, lblCustomerName, lblAddress1, Table(New XRTable, cellPlaceOfSupply, cellDaName), lblUTGST, lblConfigCol})
        Dim detail As New DetailBand With {.Name = "Detail"}
        detail.Controls.Add(Table(New XRTable, cellSno, cellproductname, cellHSN, cellAltProductCode, cellConfigCol, cellMRP, cellQty,
            cellRate, cellPDisc, cellbaseprice, cellcgstrate, cellcgstamt, cellsgstrate, cellsgstamt, celligstrate, celligstamt, cellcessamt, cellAmt))
        Dim footer As New ReportFooterBand With {.Name = "ReportFooter"}
        footer.Controls.AddRange(New XRControl() {Table(New XRTable, cellTotalQty, cellTotalDisc, cellTotalBaseValue, cellTotalCGST,
            cellTotalSGST, cellTotalIGST, cellTotalCESS, cellTotalAmount), lblAmtInWords, lblPDetails, Table(New XRTable, XrTableCell34),
            Table(TableTaxDetails, cellDesc, cellBaseValue, cellSorUTgst, cellCGST1, celliGST1, cellCess, cellTaxValue),
            BrandORsetupName, lblSign, lblTerms, lblRemarks})
        Bands.AddRange(New Band() {header, detail, footer})
    End Sub

    ' Adds one row of the given cells to target.
    Private Shared Function Table(target As XRTable, ParamArray cells() As XRTableCell) As XRTable
        ' Table returns target so a table can be built inside an array initializer. Calling it
        ' again on the same table appends another row rather than replacing the first.
        Dim row As New XRTableRow
        row.Cells.AddRange(cells)
        target.Rows.Add(row)
        Return target
    End Function
End Class
