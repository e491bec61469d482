' A plain stand-in for the commercial report engine DataDynamics ActiveReports, written from the callers.
' The viewer: shows one page of a Document at a time, fitted to the control, with page buttons.

''' <summary>
''' 帳票ビューア (前頁・次頁, 画面に合わせて表示)
''' </summary>
Public Class Viewer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>画面表示用の頁画像の解像度</summary>
    Private Const cintViewDpi As Integer = 120

    ''' <summary>
    ''' This stub's toolbar holds only the two page buttons and a page label, whereas the
    ''' ActiveReports viewer's own toolbar also offers printing and zoom.
    ''' </summary>
    Private WithEvents btnPrev As New System.Windows.Forms.Button
    Private WithEvents btnNext As New System.Windows.Forms.Button
    Private lblPage As New System.Windows.Forms.Label
    Private pnlTool As New System.Windows.Forms.Panel
    Private WithEvents picPage As New System.Windows.Forms.PictureBox

    Private mobjDocument As Document
    Private mintPage As Integer
    Private mbmpPage As Bitmap

    Public Sub New()
        btnPrev.Text = "◀ 前頁"
        btnPrev.SetBounds(4, 4, 80, 26)
        btnNext.Text = "次頁 ▶"
        btnNext.SetBounds(180, 4, 80, 26)
        lblPage.SetBounds(88, 4, 88, 26)
        lblPage.TextAlign = ContentAlignment.MiddleCenter
        pnlTool.Height = 34
        pnlTool.Dock = System.Windows.Forms.DockStyle.Top
        pnlTool.Controls.AddRange(New System.Windows.Forms.Control() {btnPrev, lblPage, btnNext})
        picPage.Dock = System.Windows.Forms.DockStyle.Fill
        picPage.BackColor = Color.Gray
        Me.Controls.Add(picPage)
        Me.Controls.Add(pnlTool)
    End Sub

    ''' <summary>表示する帳票 (先頭頁から)</summary>
    Public Property Document As Document
        Get
            Return mobjDocument
        End Get
        Set(ByVal value As Document)
            mobjDocument = value
            SubShowPage(0)
        End Set
    End Property

    Private Sub SubShowPage(ByVal intPage As Integer)
        If mbmpPage IsNot Nothing Then mbmpPage.Dispose()
        mbmpPage = Nothing
        mintPage = intPage
        If mobjDocument IsNot Nothing AndAlso mobjDocument.Pages.Count > 0 Then
            mbmpPage = mobjDocument.RenderPage(mintPage, cintViewDpi)
            lblPage.Text = (mintPage + 1) & " / " & mobjDocument.Pages.Count
        Else
            lblPage.Text = ""
        End If
        btnPrev.Enabled = mbmpPage IsNot Nothing AndAlso mintPage > 0
        btnNext.Enabled = mbmpPage IsNot Nothing AndAlso mintPage < mobjDocument.Pages.Count - 1
        picPage.Invalidate()
    End Sub

    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        SubShowPage(mintPage - 1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        SubShowPage(mintPage + 1)
    End Sub

    Private Sub picPage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPage.Resize
        picPage.Invalidate()
    End Sub

    ''' <summary>頁を縦横比を保って枠いっぱいに (余白 8 ピクセル) 中央へ描く</summary>
    Private Sub picPage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPage.Paint
        If mbmpPage Is Nothing Then Exit Sub
        Dim sngScale As Single = Math.Min((picPage.ClientSize.Width - 16) / CSng(mbmpPage.Width),
                                          (picPage.ClientSize.Height - 16) / CSng(mbmpPage.Height))
        If sngScale <= 0 Then Exit Sub
        Dim sngW As Single = mbmpPage.Width * sngScale
        Dim sngH As Single = mbmpPage.Height * sngScale
        e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        e.Graphics.DrawImage(mbmpPage, (picPage.ClientSize.Width - sngW) / 2, (picPage.ClientSize.Height - sngH) / 2, sngW, sngH)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso mbmpPage IsNot Nothing Then mbmpPage.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
