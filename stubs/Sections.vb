' Stand-in for the report engine DataDynamics.ActiveReports (an outside product no registry serves),
' written from its callers in src/RptMT2352_Out*.vb and src/mFrmRptPrint.vb.
' Sections, their controls, and the text grid every page is rendered on.
Namespace DataDynamics.ActiveReports

    ' How far a page count runs: None = a count, Group = within the group, All = whole report.
    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    ' A band of the layout. Run fills its bound controls, raises Format, then renders its visible
    ' controls with the BackColor it has at that moment.
    Public Class Section
        Public Property Name As String = ""
        Public Property Height As Single   ' inches; the band takes Height / 0.17 text rows
        Public Property BackColor As Color = Color.White
        Public ReadOnly Property Controls As New List(Of ARControl)
        Public Event Format(sender As Object, e As EventArgs)
        Friend Owner As ActiveReport

        Friend Sub RaiseFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub

        ' Text rows of the band: its height, stretched down to its lowest visible control.
        Friend Function RowCount() As Integer
            Dim n = TextGrid.Row(Height)
            For Each c In Controls.Where(Function(x) x.Visible)
                n = Math.Max(n, TextGrid.Row(c.Top) + 1)
            Next
            Return n
        End Function

        Friend Function Render() As List(Of String)
            Dim rows = Enumerable.Range(0, RowCount()).Select(Function(i) New String(" "c, TextGrid.Columns).ToCharArray()).ToList()
            For Each c In Controls.Where(Function(x) x.Visible)
                c.Render(rows)
            Next
            Return rows.ConvertAll(AddressOf TextGrid.ToLine)
        End Function
    End Class

    Public Class PageHeader : Inherits Section : End Class
    Public Class GroupFooter : Inherits Section : End Class
    Public Class PageFooter : Inherits Section : End Class

    ' Starts a group wherever the value of DataField changes; NewPage "Before" puts each group on a new page.
    Public Class GroupHeader
        Inherits Section
        Public Property DataField As String = ""
        Public Property NewPage As String = "None"
    End Class

    Public Class Detail
        Inherits Section
        Public Sub AddBookmark(label As String)   ' kept in Document.Bookmarks
            Owner.Document.Bookmarks.Add(label)
        End Sub
    End Class

    ' A control; positions in inches from the section's top left. One with a DataField gets the
    ' row's field value (through OutputFormat when numeric); one without keeps the Text set by code.
    Public MustInherit Class ARControl
        Public Property Name As String = ""
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Visible As Boolean = True
        Public Property Text As String = ""
        Public Property DataField As String = ""
        Public Property OutputFormat As String = ""
        Public Property Alignment As String = "Left"   ' Left, Center or Right inside Width

        Friend Overridable Sub Render(rows As List(Of Char()))
            TextGrid.Put(rows(TextGrid.Row(Top)), TextGrid.Cells(Left), Text, TextGrid.Cells(Width), Alignment)
        End Sub
    End Class

    Public Class Label : Inherits ARControl : End Class

    ' SummaryType "SubTotal" (SummaryFunc "Sum"): sum of DataField over the group's rows.
    ' SummaryType "PageCount": a page number or count as SummaryRunning says.
    Public Class TextBox
        Inherits ARControl
        Public Property SummaryType As String = "None"
        Public Property SummaryFunc As String = "Sum"
        Public Property SummaryRunning As SummaryRunning
        Public Property SummaryGroup As String = ""
    End Class

    ' A horizontal rule across Width, as a row of "─".
    Public Class Line
        Inherits ARControl
        Friend Overrides Sub Render(rows As List(Of Char()))
            Dim w = TextGrid.Cells(Width)
            TextGrid.Put(rows(TextGrid.Row(Top)), TextGrid.Cells(Left), New String("─"c, w \ 2), w, "Left")
        End Sub
    End Class

    ' The page grid shared by renderer, viewer and PDF: landscape A4 inside a 0.35 inch margin,
    ' 16 cells per inch across (a full-width character takes 2) and a text row per 0.17 inch down.
    Friend Module TextGrid
        Friend Const CellsPerInch As Integer = 16
        Friend Const LineHeight As Single = 0.17F
        Friend Const PageWidth As Single = 11.69F
        Friend Const PageHeight As Single = 8.27F
        Friend Const Margin As Single = 0.35F
        Friend ReadOnly Columns As Integer = CInt(Int((PageWidth - 2 * Margin) * CellsPerInch))
        Friend ReadOnly RowsPerPage As Integer = CInt(Int((PageHeight - 2 * Margin) / LineHeight))
        Private Const Filler As Char = ChrW(1)   ' right half of a full-width character

        Friend Function Cells(inches As Single) As Integer
            Return CInt(Math.Round(inches * CellsPerInch))
        End Function

        Friend Function Row(inches As Single) As Integer
            Return CInt(Math.Round(inches / LineHeight))
        End Function

        Friend Function CellWidth(c As Char) As Integer
            Dim u = AscW(c)
            Return If(u < &H1100 OrElse (u >= &HFF61 AndAlso u <= &HFF9F), 1, 2)
        End Function

        ' Writes text from cell col, clipped to width cells and aligned inside them.
        Friend Sub Put(buf As Char(), col As Integer, text As String, width As Integer, align As String)
            text = If(text, "")
            Dim used = 0, n = 0
            Do While n < text.Length AndAlso used + CellWidth(text(n)) <= width
                used += CellWidth(text(n))
                n += 1
            Loop
            If align = "Right" Then col += width - used
            If align = "Center" Then col += (width - used) \ 2
            For i = 0 To n - 1
                Dim w = CellWidth(text(i))
                If col >= 0 AndAlso col + w <= buf.Length Then
                    Free(buf, col)
                    If w = 2 Then Free(buf, col + 1)
                    buf(col) = text(i)
                    If w = 2 Then buf(col + 1) = Filler
                End If
                col += w
            Next
        End Sub

        ' Before cell k is overwritten, the other half of a full-width character on it becomes a space.
        Private Sub Free(buf As Char(), k As Integer)
            If buf(k) = Filler Then buf(k - 1) = " "c
            If k + 1 < buf.Length AndAlso buf(k + 1) = Filler Then buf(k + 1) = " "c
        End Sub

        Friend Function ToLine(buf As Char()) As String
            Return New String(Array.FindAll(buf, Function(c) c <> Filler)).TrimEnd()
        End Function

        ' The runs of non-blank text of a line, each with the cell it starts at.
        Friend Function Runs(line As String) As List(Of KeyValuePair(Of Integer, String))
            Dim result As New List(Of KeyValuePair(Of Integer, String))
            Dim col = 0, start = 0, run = ""
            For Each c In line & " "
                If c <> " "c Then
                    If run = "" Then start = col
                    run &= c
                ElseIf run <> "" Then
                    result.Add(New KeyValuePair(Of Integer, String)(start, run))
                    run = ""
                End If
                col += CellWidth(c)
            Next
            Return result
        End Function
    End Module

End Namespace
