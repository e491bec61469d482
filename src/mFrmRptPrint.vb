''' <summary>
''' 帳票出力: RptSK5034_Out を実行し、gintPrintType により 1 画面表示 / 2 即印字 (gstrPrinterNm) /
''' 3 ＰＤＦ書出 (gobjCommDB.mstrCSV_Write_File_Name) を行う。2 と 3 は出力が終わると閉じる。
''' </summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Private mobjViewer As DataDynamics.ActiveReports.Viewer

    Public Sub New()
        Me.Text = gstrName
        Me.KeyPreview = True
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Size = New Size(1024, 740)
    End Sub

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rptOut As RptSK5034_Out

        '印字SEQ (1～999 を繰り返す)
        With gobjCommDB
            If .mintPrintSEQ_999 >= 999 Then
                .mintPrintSEQ_999 = 1
            Else
                .mintPrintSEQ_999 = .mintPrintSEQ_999 + 1
            End If
        End With

        ' The report reads gdtbMain when it is constructed, so it is created here, after the fetch.
        rptOut = New RptSK5034_Out
        rptOut.Run()

        Select Case gintPrintType
            Case 1
                '画面表示
                mobjViewer = New DataDynamics.ActiveReports.Viewer
                mobjViewer.Dock = DockStyle.Fill
                Me.Controls.Add(mobjViewer)
                mobjViewer.Document = rptOut.Document
                Me.WindowState = FormWindowState.Maximized
            Case 2
                '即印字
                rptOut.Document.Print(gstrPrinterNm)
                Me.Close()
            Case 3
                'ＰＤＦ書出
                rptOut.Document.ExportPdf(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    ''' <summary>F1 (終了) / Esc で閉じる</summary>
    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 OrElse e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
