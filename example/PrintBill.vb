' The host's part of printing a bill, since the web application that loads the plug-in is not to
' be had: an ASP.NET application domain on the folder that holds this program's bin, a request
' for a bill page in it, and the plug-in called through IBillPrint.
' Usage: PrintBill <store> <terminal> <yyyy-MM-dd> <series> <number> <type>
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports DevExpress.XtraReports.UI
Imports Fennoren.Bill.Transaction
Imports Fennoren.Shopaid.Interfaces

Public Class BillPage
    Inherits MarshalByRefObject

    ' Prints the bill within a request for a page under /shopaid/billpages/bills/GST/ and returns
    ' the report as HTML.
    Public Function Print(storeCode As Integer, terminalNumber As Integer, transactionDate As Date, series As String, number As Integer, type As String) As String
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("shopaid/billpages/bills/GST/Print.aspx", "", TextWriter.Null))
        Dim bill As IBillPrint = New SyleTra()
        bill.StoreCode = storeCode
        bill.TerminalNumber = terminalNumber
        bill.TransactionDate = transactionDate
        bill.TransactionSeries = series
        bill.TransactionNumber = number
        bill.Type = type
        Using stream As New MemoryStream()
            CType(bill.CreatePrint(), XtraReport).ExportToHtml(stream)
            Return Encoding.UTF8.GetString(stream.ToArray())
        End Using
    End Function

    ' The ASP.NET application on webRoot, whose bin holds this program.
    Public Shared Function Open(webRoot As String) As BillPage
        Return CType(ApplicationHost.CreateApplicationHost(GetType(BillPage), "/", Path.GetFullPath(webRoot)), BillPage)
    End Function

    Public Shared Function Main(args() As String) As Integer
        Try
            Console.Write(Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..")).Print(CInt(args(0)), CInt(args(1)),
                Date.ParseExact(args(2), "yyyy-MM-dd", Nothing), args(3), CInt(args(4)), args(5)))
            Return 0
        Catch ex As ApplicationException
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Class
