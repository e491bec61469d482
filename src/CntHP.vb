''' <summary>
''' Header strip of the range form. The caller fills mcntHP_NAME and calls mcntHP_Disp:
''' 0 title, 1 program name, 2 version, 3/4 店舗, 5/6 端末, 7/8 担当者, 9/10 spare, 11 printer.
''' </summary>
Public Class CntHP
    Inherits System.Windows.Forms.UserControl

    Public mcntHP_NAME(11) As String

    Private mlblNAME(11) As Label

    Public Sub New()
        Dim intI As Integer
        ' 表示位置 (X, Y): タイトルは左に大きく、店舗・端末・担当者は右側に縦に並べる
        Dim intX() As Integer = {12, 14, 180, 640, 720, 640, 720, 640, 720, 800, 880, 800}
        Dim intY() As Integer = {6, 42, 42, 6, 6, 24, 24, 42, 42, 6, 6, 42}

        Me.SuspendLayout()
        Me.BackColor = Color.Navy
        Me.ForeColor = Color.White
        Me.Dock = DockStyle.Top
        Me.Height = 64
        For intI = 0 To 11
            mlblNAME(intI) = New Label
            mlblNAME(intI).AutoSize = True
            mlblNAME(intI).Location = New Point(intX(intI), intY(intI))
            Me.Controls.Add(mlblNAME(intI))
        Next
        mlblNAME(0).Font = New Font(Me.Font.FontFamily, 16.0!, FontStyle.Bold)
        Me.ResumeLayout(False)

        Call mcntHP_Init()
    End Sub

    ''' <summary>表示項目を空にする</summary>
    Public Sub mcntHP_Init()
        Dim intI As Integer
        For intI = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
    End Sub

    ''' <summary>mcntHP_NAME を表示する</summary>
    Public Sub mcntHP_Disp()
        Dim intI As Integer
        For intI = 0 To 11
            mlblNAME(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub

End Class
