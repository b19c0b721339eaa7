''' <summary>
''' Report window: when shown it runs RptMT2352_Out on gdtbMain and, as gintPrintType says, shows it
''' (1, until the user closes the window or presses Esc), prints it at once (2) or writes the chosen
''' PDF file (3). It ends through DialogResult: Mono refuses Close while another modal form is active.
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private Viewer1 As New DataDynamics.ActiveReports.Viewer.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "印刷プレビュー"
        ClientSize = New Size(1180, 860)
        StartPosition = FormStartPosition.CenterScreen
        KeyPreview = True
        Controls.Add(Viewer1)
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        gcntFP = gFrmプリント範囲.CntFP

        ' Every output takes the next print number 1–999, kept in the settings.
        With gobjCommDB
            .mintPrintSEQ_999 = .mintPrintSEQ_999 Mod 999 + 1
            .Xml初期設定.XmlPrintNo = .mintPrintSEQ_999
        End With

        ' Created here: the report counts the rows of gdtbMain when it is created.
        Dim rpt As New RptMT2352_Out
        rpt.Run()

        Select Case gintPrintType
            Case 1
                Viewer1.Document = rpt.Document
            Case 2
                rpt.Document.Printer.PrinterName = If(Trim(gstrPrinterNm) <> "", gstrPrinterNm, gstrIniプリンター)
                rpt.Document.Print(False, False)
                DialogResult = DialogResult.OK
            Case 3
                Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                DialogResult = DialogResult.OK
        End Select
    End Sub

End Class
