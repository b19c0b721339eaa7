' Stand-in for the report engine DataDynamics.ActiveReports (an outside product no registry serves),
' written from its callers in src/RptMT2352_Out*.vb and src/mFrmRptPrint.vb.
' The document a Run produces: text pages, bookmarks, and printing to a spool file.
Namespace DataDynamics.ActiveReports.Document

    ' The rendered report: Pages of text lines on the engine's grid (16 cells per inch, a line per
    ' 0.17 inch, landscape A4) and the Bookmarks the Detail added.
    Public Class Document
        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Bookmarks As New List(Of String)
        Public ReadOnly Property Printer As New Printer

        ' The printer is a device here: the pages are appended to SPOOL/(PrinterName).txt beside the
        ' program (UTF-8, each page followed by a form-feed line). No dialog is shown.
        Public Sub Print(showPrintDialog As Boolean, showStatusDialog As Boolean)
            Dim folder = IO.Path.Combine(Application.StartupPath, "SPOOL")
            Dim name = If(String.IsNullOrEmpty(Printer.PrinterName), "DEFAULT", Printer.PrinterName)
            For Each c In IO.Path.GetInvalidFileNameChars().Concat({"\"c, "/"c})
                name = name.Replace(c, "_"c)
            Next
            IO.Directory.CreateDirectory(folder)
            Using w As New IO.StreamWriter(IO.Path.Combine(folder, name & ".txt"), True, New System.Text.UTF8Encoding(False))
                For Each pg In Pages
                    pg.Lines.ForEach(AddressOf w.WriteLine)
                    w.WriteLine(ControlChars.FormFeed)
                Next
            End Using
        End Sub
    End Class

    ' A page: its text lines and, for each line, the back colour it was rendered with.
    Public Class Page
        Public ReadOnly Property Lines As New List(Of String)
        Public ReadOnly Property BackColors As New List(Of Color)
    End Class

    Public Class Printer
        Public Property PrinterName As String = ""
    End Class

End Namespace
