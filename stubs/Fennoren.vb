' Stand-in for the host web application's libraries, which are not to be had: the bill-print
' interface (Fennoren.Shopaid.Interfaces) and the helpers SyleTra calls (Fennoren.Web.Help,
' Fennoren.Web.Util4BillPrint, Fennoren.Shopaid.Data4Sql), doing their work on MariaDB through
' MySqlConnector. The connection string is the "Shopaid" entry of the running program's
' connectionStrings setting.
Imports System.Configuration
Imports System.Data.Common
Imports System.Web
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Web.Help
Imports MySqlConnector

Namespace Fennoren.Shopaid.Interfaces
    Public Interface IBillPrint
        Property StoreCode As Integer
        Property TerminalNumber As Integer
        Property TransactionDate As Date
        Property TransactionNumber As Integer
        Property TransactionSeries As String
        Property Type As String
        Property FilePath As String
        Property Mode As String
        Function CreatePrint() As Object
    End Interface
End Namespace

Namespace Fennoren.Web.Help
    Public Enum ErrorMsgFormat
        Plain
    End Enum

    Public Class Helper
        Private Shared ReadOnly Ones() As String = {"Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
        Private Shared ReadOnly Units() As Long = {10000000, 100000, 1000, 100}
        Private Shared ReadOnly UnitNames() As String = {"Crore", "Lakh", "Thousand", "Hundred"}

        Public Shared Function GetConnection() As DbConnection
            Return New MySqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        Public Shared Function GetCommand() As DbCommand
            Return New MySqlCommand()
        End Function

        Public Shared Function GetDataAdapter() As DbDataAdapter
            Return New MySqlDataAdapter()
        End Function

        ' The store's value of an option, or Nothing where the store has none.
        Public Shared Function GetOptionValue4ParamKey(paramKey As String, storeCode As Integer, con As DbConnection, trans As DbTransaction) As Object
            Return Scalar(con, "SELECT OptionValue FROM StoreOption WHERE ParamKey = @p0 AND StoreCode = @p1", paramKey, storeCode)
        End Function

        ' The Format pattern for a number of decimals: 2 gives "0.00".
        Public Shared Function GetPrecision4FormatFnc(precision As Integer) As String
            Return If(precision > 0, "0." & New String("0"c, precision), "0")
        End Function

        ' The Format pattern for the store's quantity decimals; the flags are not used here.
        Public Shared Function GetPrecision4XtraReportQty(con As DbConnection, flag1 As Boolean, storeCode As Integer, flag2 As Boolean, arg5 As Object, flag3 As Boolean, arg7 As Object) As String
            Return GetPrecision4FormatFnc(CInt(Scalar(con, "SELECT QtyPrecision FROM Store WHERE StoreCode = @p0", storeCode)))
        End Function

        ' Fills ds with the result of a procedure whose parameters are the entries of params.
        Public Shared Sub GetTaxBreakUpResult(con As DbConnection, params As Hashtable, procedure As String, isProcedure As Boolean, trans As DbTransaction, ds As DataSet, arg7 As Object, arg8 As Object)
            Dim adapter As DbDataAdapter = GetDataAdapter()
            adapter.SelectCommand = ProcedureCommand(con, procedure, params)
            adapter.Fill(ds)
        End Sub

        ' The name of the folder that holds the page of the current request.
        Public Shared Function GetParentFolderName() As String
            Dim parts() As String = HttpContext.Current.Request.Path.Split("/"c)
            Return parts(parts.Length - 2)
        End Function

        Public Shared Function FormatErrorMessage(ex As Exception, format As ErrorMsgFormat) As String
            Return ex.GetType().Name & ": " & ex.Message
        End Function

        ' Rupees and paise in words, grouped the Indian way: 1234567.5 gives "Rupees Twelve Lakh
        ' Thirty Four Thousand Five Hundred Sixty Seven and Fifty Paise Only".
        Public Shared Function AmountInWords(amount As String) As String
            Dim value As Decimal = Math.Abs(Math.Round(CDec(amount), 2))
            Dim rupees As Long = CLng(Math.Truncate(value))
            Dim paise As Long = CLng((value - rupees) * 100)
            Dim result As String = If(CDec(amount) < 0, "Minus ", "") & "Rupees " & Words(rupees)
            If paise > 0 Then result &= " and " & Words(paise) & " Paise"
            Return result & " Only"
        End Function

        Private Shared Function Words(n As Long) As String
            If n < 20 Then Return Ones(n)
            If n < 100 Then Return Tens(n \ 10) & If(n Mod 10 > 0, " " & Ones(n Mod 10), "")
            Dim i As Integer = 0
            While n < Units(i)
                i += 1
            End While
            Return Words(n \ Units(i)) & " " & UnitNames(i) & If(n Mod Units(i) > 0, " " & Words(n Mod Units(i)), "")
        End Function

        Friend Shared Function ProcedureCommand(con As DbConnection, procedure As String, params As Hashtable) As DbCommand
            Dim cmd As DbCommand = con.CreateCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = procedure
            For Each param As DictionaryEntry In params
                cmd.Parameters.Add(Factory.CreateParameter(con, param.Key, param.Value))
            Next
            Return cmd
        End Function

        Friend Shared Function Scalar(con As DbConnection, sql As String, ParamArray values() As Object) As Object
            Using cmd As DbCommand = con.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.Add(Factory.CreateParameter(con, "@p" & i, values(i)))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Function
    End Class
End Namespace

Namespace Fennoren.Web.Util4BillPrint
    Public Class BillPrintHelper
        Public Shared Function GetBillCopyHeader4Print(con As DbConnection, params As Hashtable, actionTaken As Integer) As String
            Return GetXml(con, "ssp_BillCopyHeader4Print", params)
        End Function

        Public Shared Function GetBillCopyDetail4Print(con As DbConnection, params As Hashtable, actionTaken As Integer) As String
            Return GetXml(con, "ssp_BillCopyDetail4Print", params)
        End Function

        ' Runs a procedure that takes the store code alone, on a connection of its own.
        Public Shared Function GetResult4StoredProcedure(procedure As String, storeCode As Integer) As String
            Using con As DbConnection = Helper.GetConnection()
                con.Open()
                Return GetXml(con, procedure, New Hashtable From {{"StoreCode", storeCode}})
            End Using
        End Function

        ' The procedure's XML text ("" when it finds nothing), or the error's message in its place.
        Private Shared Function GetXml(con As DbConnection, procedure As String, params As Hashtable) As String
            Try
                Using cmd As DbCommand = Helper.ProcedureCommand(con, procedure, params)
                    Return Convert.ToString(cmd.ExecuteScalar())
                End Using
            Catch ex As DbException
                Return ex.Message
            End Try
        End Function
    End Class
End Namespace

Namespace Fennoren.Shopaid.Data4Sql
    Public Class Store
        Public ReadOnly Property Precision As Integer

        ' filter is "Column=value", as its callers build it.
        Public Sub New(filter As String, con As DbConnection)
            Dim parts() As String = filter.Split("="c)
            Precision = CInt(Helper.Scalar(con, "SELECT `Precision` FROM Store WHERE " & parts(0) & " = @p0", parts(1)))
        End Sub
    End Class

    Public Class Setup
        Public Shared Function GetClientName(con As DbConnection) As String
            Return Convert.ToString(Helper.Scalar(con, "SELECT ClientName FROM Setup"))
        End Function
    End Class

    Public Class Factory
        Public Shared Function CreateParameter(con As DbConnection, name As String, value As Object) As DbParameter
            Return New MySqlParameter(name, value)
        End Function
    End Class
End Namespace
