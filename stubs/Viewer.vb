' Stand-in for the report engine DataDynamics.ActiveReports (an outside product no registry serves),
' written from its callers in src/RptMT2352_Out*.vb and src/mFrmRptPrint.vb.
' The preview control.
Imports ReportDocument = DataDynamics.ActiveReports.Document.Document
Namespace DataDynamics.ActiveReports.Viewer

    ' Shows the pages of Document one under another as white sheets at 96 pixels per inch, each
    ' line on its back colour; scrolls with the scroll bars and the mouse wheel.
    Public Class Viewer
        Inherits ScrollableControl
        Private Const Dpi As Single = 96, Gap As Integer = 16
        Private ReadOnly mPageW As Integer = CInt(TextGrid.PageWidth * Dpi), mPageH As Integer = CInt(TextGrid.PageHeight * Dpi)
        Private ReadOnly mFont As New Font("IPAGothic", 9.0F)
        Private mDocument As ReportDocument

        Public Sub New()
            AutoScroll = True
            BackColor = Color.DimGray
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Public Property Document As ReportDocument
            Get
                Return mDocument
            End Get
            Set(value As ReportDocument)
                mDocument = value
                AutoScrollMinSize = New Size(mPageW + 2 * Gap, If(value?.Pages.Count, 0) * (mPageH + Gap) + Gap)
                AutoScrollPosition = Point.Empty
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mDocument Is Nothing Then Return
            Dim g = e.Graphics, m = TextGrid.Margin * Dpi, lh = TextGrid.LineHeight * Dpi
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            For p = 0 To mDocument.Pages.Count - 1
                Dim top = Gap + p * (mPageH + Gap), pg = mDocument.Pages(p)
                If top + AutoScrollPosition.Y > ClientSize.Height OrElse top + mPageH + AutoScrollPosition.Y < 0 Then Continue For
                g.FillRectangle(Brushes.White, Gap, top, mPageW, mPageH)
                For i = 0 To pg.Lines.Count - 1
                    Using b As New SolidBrush(pg.BackColors(i))
                        g.FillRectangle(b, Gap + m, top + m + i * lh, mPageW - 2 * m, lh)
                    End Using
                    For Each r In TextGrid.Runs(pg.Lines(i))
                        g.DrawString(r.Value, mFont, Brushes.Black, Gap + m + r.Key * Dpi / TextGrid.CellsPerInch, top + m + i * lh, StringFormat.GenericTypographic)
                    Next
                Next
            Next
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            AutoScrollPosition = New Point(-AutoScrollPosition.X, Math.Max(0, -AutoScrollPosition.Y - e.Delta))
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub
    End Class

End Namespace
