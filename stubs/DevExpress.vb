' Stand-in for the DevExpress reporting product (DevExpress.XtraReports.UI and DevExpress.XtraPrinting),
' which no registry serves: plain report objects with the members this project calls, and
' ExportToHtml, the one call the host makes to show a report.
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports DevExpress.XtraPrinting

Namespace DevExpress.XtraPrinting
    Public Enum TextAlignment
        MiddleLeft
        MiddleRight
    End Enum

    <Flags>
    Public Enum BorderSide
        Left = 1
        Right = 2
        Bottom = 4
    End Enum
End Namespace

Namespace DevExpress.XtraReports.UI
    Public Class XRBinding
        Public ReadOnly PropertyName As String
        Public ReadOnly DataMember As String

        Public Sub New(propertyName As String, dataMember As String)
            Me.PropertyName = propertyName
            Me.DataMember = dataMember
        End Sub
    End Class

    Public Class XRBindingCollection
        Inherits List(Of XRBinding)

        ' The report's DataSource feeds the binding; dataSource is the same object here.
        Public Overloads Sub Add(propertyName As String, dataSource As Object, dataMember As String)
            ' The dataSource argument is dropped and only the member path is kept, unlike
            ' DevExpress, whose binding holds the data source it is given.
            Add(New XRBinding(propertyName, dataMember))
        End Sub
    End Class

    Public Class XRControl
        Public Property Name As String
        Public Property Text As String = ""
        Public Property Font As Font
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property TextAlignment As TextAlignment
        Public Property Borders As BorderSide
        Public Property BorderColor As Color
        Public ReadOnly Property DataBindings As New XRBindingCollection
        Public ReadOnly Property Controls As New List(Of XRControl)
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRLabel
    End Class

    Public Class XRTableRow
        Inherits XRControl
        Public ReadOnly Property Cells As List(Of XRControl) = Controls
    End Class

    Public Class XRTable
        Inherits XRControl
        Public ReadOnly Property Rows As List(Of XRControl) = Controls
    End Class

    Public Class XRRichText
        Inherits XRControl

        ' Reads an RTF file and keeps its plain text: header groups, control words and braces
        ' are dropped, \par and \line become line breaks, \'hh and \{ \} \\ become their characters.
        Public Sub LoadFile(path As String)
            Dim rtf As String = Regex.Replace(File.ReadAllText(path), "\{\\(\*|fonttbl|colortbl|stylesheet|info)[^{}]*(\{[^{}]*\}[^{}]*)*\}", "")
            Text = Regex.Replace(rtf, "\\([{}\\])|\\'([0-9a-fA-F]{2})|\\(par|line)\b ?|\\[a-zA-Z]+-?\d* ?|[{}\r\n]",
                Function(m) If(m.Groups(1).Success, m.Groups(1).Value,
                            If(m.Groups(2).Success, ChrW(Convert.ToInt32(m.Groups(2).Value, 16)).ToString(),
                            If(m.Groups(3).Success, vbLf, "")))).Trim()
        End Sub
    End Class

    Public Class Band
        Inherits XRControl
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Bands As New List(Of Band)

        ' Writes each control's name and text band by band; the detail band is written once for
        ' each row of DataMember, its Text bindings read from that row.
        Public Sub ExportToHtml(stream As Stream)
            ' Unlike DevExpress, which lays the report out into pages and exports their rendering,
            ' this stub writes a nested table/tr/td/div outline with each control's Name as its
            ' class and ignores fonts, sizes, borders and alignment; the detail band reads rows
            ' only from a DataSet table.
            Dim writer As New StreamWriter(stream)
            writer.WriteLine("<html><body>")
            For Each band As Band In Bands
                If TypeOf band Is DetailBand Then
                    For Each row As DataRow In CType(DataSource, DataSet).Tables(DataMember).Rows
                        Write(writer, band, row)
                    Next
                Else
                    Write(writer, band, Nothing)
                End If
            Next
            writer.WriteLine("</body></html>")
            writer.Flush()
        End Sub

        Private Sub Write(writer As TextWriter, control As XRControl, row As DataRow)
            Dim tag As String = If(TypeOf control Is XRTable, "table", If(TypeOf control Is XRTableRow, "tr", If(TypeOf control Is XRTableCell, "td", "div")))
            writer.Write("<" & tag & If(control.Name Is Nothing, "", " class=""" & control.Name & """") & ">")
            If control.Controls.Count > 0 Then
                writer.WriteLine()
                For Each child As XRControl In control.Controls
                    Write(writer, child, row)
                Next
            Else
                Dim text As String = control.Text
                For Each binding As XRBinding In control.DataBindings
                    If binding.PropertyName = "Text" AndAlso row IsNot Nothing Then
                        Dim column As String = If(binding.DataMember.StartsWith(DataMember & "."), binding.DataMember.Substring(DataMember.Length + 1), binding.DataMember)
                        text = If(row.Table.Columns.Contains(column), row(column).ToString(), "")
                    End If
                Next
                writer.Write(WebUtility.HtmlEncode(text).Replace(vbCr, "").Replace(vbLf, "<br>"))
            End If
            writer.WriteLine("</" & tag & ">")
        End Sub
    End Class
End Namespace
