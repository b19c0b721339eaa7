' Stand-in for the report engine DataDynamics.ActiveReports (an outside product no registry serves),
' written from its callers in src/RptMT2352_Out*.vb and src/mFrmRptPrint.vb.
' The report: layout loading, unbound fields, and Run, which lays the rows out into text pages.
Imports System.Collections.ObjectModel
Imports Rec = System.Collections.Generic.Dictionary(Of String, Object)
Imports DocPage = DataDynamics.ActiveReports.Document.Page
Imports ReportDocument = DataDynamics.ActiveReports.Document.Document

Namespace DataDynamics.ActiveReports

    ' Base class of a report. LoadLayout builds the sections from a layout resource; Run raises
    ' DataInitialize once and FetchData until EOF, then lays the rows out into Document.Pages.
    Public Class ActiveReport

        Public Class FetchEventArgs
            Inherits EventArgs
            Public Property EOF As Boolean   ' set True by the handler when there is no further row
        End Class

        Public Event DataInitialize(sender As Object, e As EventArgs)
        Public Event FetchData(sender As Object, eArgs As FetchEventArgs)
        Public ReadOnly Property Sections As New SectionCollection
        Public ReadOnly Property Fields As New FieldCollection
        Private mDocument As New ReportDocument

        ' The pages of the last Run.
        Public ReadOnly Property Document As ReportDocument
            Get
                Return mDocument
            End Get
        End Property

        ' Reads the layout resource resourceName of the assembly of type: a root element holding
        ' Section elements holding Control elements. Type names the engine class; every other
        ' attribute sets the property of its name (inches, invariant culture).
        Public Sub LoadLayout(type As Type, resourceName As String)
            Dim xml As New Xml.XmlDocument
            Using s = type.Assembly.GetManifestResourceStream(resourceName)
                If s Is Nothing Then Throw New IO.FileNotFoundException("Layout resource not found.", resourceName)
                xml.Load(s)
            End Using
            Sections.Clear()
            For Each xs As Xml.XmlElement In xml.DocumentElement.SelectNodes("Section")
                Dim sec = CType(Create(xs), Section)
                sec.Owner = Me
                For Each xc As Xml.XmlElement In xs.SelectNodes("Control")
                    sec.Controls.Add(CType(Create(xc), ARControl))
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Function Create(x As Xml.XmlElement) As Object
            Dim t = GetType(ActiveReport).Assembly.GetType("DataDynamics.ActiveReports." & x.GetAttribute("Type"), True)
            Dim o = Activator.CreateInstance(t)
            For Each a As Xml.XmlAttribute In x.Attributes
                If a.Name = "Type" Then Continue For
                Dim p = t.GetProperty(a.Name)
                If p Is Nothing Then Throw New FormatException("Unknown layout attribute in " & x.OuterXml)
                p.SetValue(o, If(p.PropertyType.IsEnum, [Enum].Parse(p.PropertyType, a.Value),
                    Convert.ChangeType(a.Value, p.PropertyType, Globalization.CultureInfo.InvariantCulture)), Nothing)
            Next
            Return o
        End Function

        ' A page of body rows; its page header and footer are added once the page counts are known.
        Private Class BodyPage
            Public Page As New DocPage
            Public Group As Integer
            Public Row As Rec
        End Class

        Private mBody As List(Of BodyPage)
        Private mRoom, mGroup As Integer
        ' For PageCount boxes: page, pages, page within its group, pages of its group.
        Private mPage, mPages, mGrpPage, mGrpPages As Integer

        Public Sub Run()
            mDocument = New ReportDocument
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Dim rows As New List(Of Rec)
            Do
                Dim ea As New FetchEventArgs
                RaiseEvent FetchData(Me, ea)
                If ea.EOF Then Exit Do
                rows.Add(Fields.Snapshot())
            Loop

            Dim ph = Find(Of PageHeader)(), gh = Find(Of GroupHeader)(), dt = Find(Of Detail)()
            Dim gf = Find(Of GroupFooter)(), pf = Find(Of PageFooter)()
            mRoom = TextGrid.RowsPerPage - If(ph?.RowCount(), 0) - If(pf?.RowCount(), 0)
            mGroup = 0
            mBody = New List(Of BodyPage) From {New BodyPage With {.Row = If(rows.Count > 0, rows(0), Fields.Snapshot())}}

            ' Body: group header where the group value changes, a detail per row, footer at the group's end.
            Dim grp As New List(Of Rec)
            For r = 0 To rows.Count - 1
                If gh IsNot Nothing AndAlso (r = 0 OrElse Not Equals(Value(rows(r), gh.DataField), Value(rows(r - 1), gh.DataField))) Then
                    If r > 0 Then Emit(gf, rows(r - 1), grp)
                    grp = New List(Of Rec)
                    mGroup += 1
                    If gh.NewPage = "Before" AndAlso mBody.Last.Page.Lines.Count > 0 Then NewBodyPage(rows(r))
                    If mBody.Last.Page.Lines.Count = 0 Then mBody.Last.Group = mGroup
                    Emit(gh, rows(r), grp)
                End If
                grp.Add(rows(r))
                Emit(dt, rows(r), grp)
            Next
            If rows.Count > 0 Then Emit(gf, rows(rows.Count - 1), grp)

            ' Pages: page header on top, the body, page footer at the bottom.
            mPages = mBody.Count
            For p = 0 To mBody.Count - 1
                Dim b = mBody(p), pg As New DocPage
                mPage = p + 1
                mGrpPage = mBody.Take(p + 1).Where(Function(x) x.Group = b.Group).Count()
                mGrpPages = mBody.Where(Function(x) x.Group = b.Group).Count()
                Append(pg, Compose(ph, b.Row, Nothing), If(ph?.BackColor, Color.White))
                pg.Lines.AddRange(b.Page.Lines)
                pg.BackColors.AddRange(b.Page.BackColors)
                Dim foot = Compose(pf, b.Row, Nothing)
                Append(pg, Enumerable.Repeat("", TextGrid.RowsPerPage - pg.Lines.Count - foot.Count).ToList(), Color.White)
                Append(pg, foot, If(pf?.BackColor, Color.White))
                mDocument.Pages.Add(pg)
            Next
        End Sub

        Private Function Find(Of T As Section)() As T
            Return Sections.OfType(Of T).FirstOrDefault()
        End Function

        Private Sub NewBodyPage(row As Rec)
            mBody.Add(New BodyPage With {.Group = mGroup, .Row = row})
        End Sub

        Private Shared Sub Append(pg As DocPage, lines As List(Of String), color As Color)
            pg.Lines.AddRange(lines)
            pg.BackColors.AddRange(Enumerable.Repeat(color, lines.Count))
        End Sub

        ' Formats a body section for row and places it, on a new page when it does not fit.
        Private Sub Emit(sec As Section, row As Rec, grp As List(Of Rec))
            If sec Is Nothing Then Return
            Dim lines = Compose(sec, row, grp), cur = mBody.Last.Page
            If cur.Lines.Count > 0 AndAlso cur.Lines.Count + lines.Count > mRoom Then NewBodyPage(row)
            Append(mBody.Last.Page, lines, sec.BackColor)
        End Sub

        ' Fills the section's controls (bound values, sums over grp, page counts), raises its
        ' Format event and renders it.
        Private Function Compose(sec As Section, row As Rec, grp As List(Of Rec)) As List(Of String)
            If sec Is Nothing Then Return New List(Of String)
            For Each c In sec.Controls
                Dim tb = TryCast(c, TextBox)
                Select Case If(tb?.SummaryType, "None")
                    Case "SubTotal"
                        Dim sum As Decimal = 0
                        For Each r In If(grp, New List(Of Rec))
                            Dim s = Trim(Convert.ToString(Value(r, c.DataField)))
                            If IsNumeric(s) Then sum += CDec(s)
                        Next
                        c.Text = Show(sum, c.OutputFormat)
                    Case "PageCount"
                        Dim n = If(tb.SummaryRunning = SummaryRunning.All, mPage, If(tb.SummaryRunning = SummaryRunning.Group, mGrpPage,
                                If(tb.SummaryGroup <> "", mGrpPages, mPages)))
                        c.Text = Show(n, c.OutputFormat)
                    Case Else
                        If c.DataField <> "" Then c.Text = Show(Value(row, c.DataField), c.OutputFormat)
                End Select
            Next
            sec.RaiseFormat()
            Return sec.Render()
        End Function

        Private Shared Function Value(row As Rec, name As String) As Object
            Dim v As Object = Nothing
            If row IsNot Nothing AndAlso name <> "" Then row.TryGetValue(name, v)
            Return v
        End Function

        Private Shared Function Show(v As Object, fmt As String) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If fmt <> "" AndAlso IsNumeric(v) Then Return Microsoft.VisualBasic.Format(CDec(v), fmt)
            Return CStr(v)
        End Function
    End Class

    ' The sections of a report, by index or by Name.
    Public Class SectionCollection
        Inherits KeyedCollection(Of String, Section)
        Protected Overrides Function GetKeyForItem(item As Section) As String
            Return item.Name
        End Function
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Value As Object
    End Class

    ' Unbound fields: Add a name first, then read and write Fields(name).Value.
    Public Class FieldCollection
        Private ReadOnly mItems As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(name As String)
            If Not mItems.ContainsKey(name) Then mItems.Add(name, New Field With {.Name = name})
        End Sub

        Default Public ReadOnly Property Item(name As String) As Field
            Get
                Return mItems(name)
            End Get
        End Property

        Friend Function Snapshot() As Rec
            Return mItems.Values.ToDictionary(Function(f) f.Name, Function(f) f.Value, StringComparer.OrdinalIgnoreCase)
        End Function
    End Class

End Namespace
