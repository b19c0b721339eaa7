' Stand-in for the report engine DataDynamics.ActiveReports (an outside product no registry serves),
' written from its callers in src/RptMT2352_Out*.vb and src/mFrmRptPrint.vb.
' PDF output through PDFsharp.
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace DataDynamics.ActiveReports.Export.Pdf

    ' Writes a document as a PDF: landscape A4, a PDF page per document page, each line at its grid
    ' place in 9 pt IPAGothic (a half-width character fills one 1/16 inch cell) over its back colour.
    Public Class PdfExport
        Private Shared mResolver As IpaGothicResolver

        Public Sub Export(document As Global.DataDynamics.ActiveReports.Document.Document, filePath As String)
            If mResolver Is Nothing Then
                mResolver = New IpaGothicResolver
                GlobalFontSettings.FontResolver = mResolver
            End If
            Dim font As New XFont("IPAGothic", 9), m = TextGrid.Margin * 72, lh = TextGrid.LineHeight * 72
            Using pdf As New PdfSharp.Pdf.PdfDocument
                For Each pg In document.Pages
                    Dim page = pdf.AddPage()
                    page.Width = XUnit.FromInch(TextGrid.PageWidth)
                    page.Height = XUnit.FromInch(TextGrid.PageHeight)
                    Using g = XGraphics.FromPdfPage(page)
                        For i = 0 To pg.Lines.Count - 1
                            Dim c = pg.BackColors(i)
                            If c.A > 0 AndAlso c.ToArgb() <> Color.White.ToArgb() Then
                                g.DrawRectangle(New XSolidBrush(XColor.FromArgb(c.ToArgb())), m, m + i * lh, page.Width.Point - 2 * m, lh)
                            End If
                            For Each r In TextGrid.Runs(pg.Lines(i))
                                g.DrawString(r.Value, font, XBrushes.Black, m + r.Key * 72 / TextGrid.CellsPerInch, m + i * lh, XStringFormats.TopLeft)
                            Next
                        Next
                    End Using
                Next
                pdf.Save(filePath)
            End Using
        End Sub
    End Class

    ' Serves IPAGothic (Debian fonts-ipafont-gothic) for every font PDFsharp asks for.
    Friend Class IpaGothicResolver
        Implements IFontResolver

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("IPAGothic")
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return IO.File.ReadAllBytes("/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf")
        End Function
    End Class

End Namespace
