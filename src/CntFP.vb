''' <summary>
''' Function-key bar of the range form: a message line with a progress bar, then two rows of
''' buttons, Shift+F1..F12 (keys 13..24) above F1..F12 (keys 1..12). Arrays are indexed by key
''' number (0 unused). A click raises cntFP_Click(key); the form decides whether the key is enabled.
''' </summary>
Public Class CntFP
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Reset to False by mcntFP_Init; button Enabled states come only from cntsubFP_Enabled, not
    ''' from this array.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    ''' <summary>
    ''' Key label, e.g. "F1"; cntsubFP_Disp(1) puts it on the first line of the caption, with
    ''' "Shift+" in front for keys 13..24.
    ''' </summary>
    Public mcntFPstrL_NAME(24) As String
    ''' <summary>
    ''' Second line of the caption; a key whose name is empty or only spaces shows no text at all,
    ''' whatever its label.
    ''' </summary>
    Public mcntFPstrB_NAME(24) As String
    ''' <summary>
    ''' Applied to every button by cntsubFP_Disp(1); mcntFP_Init resets them to the system control
    ''' colours.
    ''' </summary>
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    ''' <summary>(0) 最大値, (1) 現在値</summary>
    Public mcntFPintPbar(1) As Integer

    Public Event cntFP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' Index 0 stays Nothing; OnLayout treats a missing mbtnF(1) as buttons not yet created.
    ''' </summary>
    Private mbtnF(24) As FButton
    Private mlblMsg As Label
    Private mpbrBar As ProgressBar

    Private Const cintMsgHeight As Integer = 24
    Private Const cintBtnHeight As Integer = 36

    ''' <summary>A button that never takes the focus, so the entry being edited keeps it.</summary>
    Private Class FButton
        Inherits Button
        Public mintKey As Integer
        Public Sub New()
            ' With Selectable off, a click does not move the focus to the button, and TabStop off
            ' keeps Tab from landing on it.
            Me.SetStyle(ControlStyles.Selectable, False)
            Me.TabStop = False
        End Sub
    End Class

    Public Sub New()
        Dim intI As Integer

        Me.SuspendLayout()
        Me.Dock = DockStyle.Bottom
        ' 24 + 36 * 2 + 8 = 104 pixels: the message line, two button rows and the gaps OnLayout
        ' leaves.
        Me.Height = cintMsgHeight + cintBtnHeight * 2 + 8

        mlblMsg = New Label
        mlblMsg.BorderStyle = BorderStyle.Fixed3D
        mlblMsg.BackColor = Color.White
        mlblMsg.ForeColor = Color.Black
        mlblMsg.TextAlign = ContentAlignment.MiddleLeft
        Me.Controls.Add(mlblMsg)

        mpbrBar = New ProgressBar
        mpbrBar.Minimum = 0
        Me.Controls.Add(mpbrBar)

        For intI = 1 To 24
            mbtnF(intI) = New FButton
            mbtnF(intI).mintKey = intI
            mbtnF(intI).Enabled = False
            ' One handler serves all 24 buttons; the key number comes from the sender's mintKey.
            AddHandler mbtnF(intI).Click, AddressOf subButton_Click
            Me.Controls.Add(mbtnF(intI))
        Next
        Me.ResumeLayout(False)

        Call mcntFP_Init()
    End Sub

    ''' <summary>全キーを未使用に戻し、メッセージと進捗を空にする</summary>
    Public Sub mcntFP_Init()
        Dim intI As Integer
        For intI = 0 To 24
            mcntFPintF_FUNC(intI) = False
            mcntFPstrL_NAME(intI) = ""
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = SystemColors.ControlText
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
    End Sub

    ''' <summary>1: ボタン再表示, 5: メッセージ表示, 6: 進捗表示</summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Dim intI As Integer
        Dim intMax As Integer

        Select Case intMode
            Case 1
                For intI = 1 To 24
                    With mbtnF(intI)
                        If Trim(mcntFPstrB_NAME(intI)) = "" Then
                            .Text = ""
                        ElseIf intI > 12 Then
                            ' E.g. key 13 with label "F1" and name "End" shows "Shift+F1" over
                            ' "End".
                            .Text = "Shift+" & Trim(mcntFPstrL_NAME(intI)) & vbCrLf & mcntFPstrB_NAME(intI)
                        Else
                            .Text = Trim(mcntFPstrL_NAME(intI)) & vbCrLf & mcntFPstrB_NAME(intI)
                        End If
                        .BackColor = mcntFPcolBColor(intI)
                        .ForeColor = mcntFPcolFColor(intI)
                    End With
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                ' Refresh paints at once, so the message is visible even before control returns to
                ' the message loop.
                mlblMsg.Refresh()
            Case 6
                ' 範囲外の値でも例外にならないよう丸める
                intMax = Math.Max(0, mcntFPintPbar(0))
                mpbrBar.Value = 0
                mpbrBar.Maximum = intMax
                ' Clamping example: maximum 50 and current 80 give a full bar at 50; a negative
                ' maximum gives 0 and an empty bar.
                mpbrBar.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), intMax)
                mpbrBar.Update()
        End Select
    End Sub

    ''' <summary>Fkey(1..24) をボタンの Enabled に反映する</summary>
    Public Sub cntsubFP_Enabled(ByVal blnFkey() As Boolean)
        Dim intI As Integer
        For intI = 1 To 24
            mbtnF(intI).Enabled = blnFkey(intI)
        Next
    End Sub

    Private Sub subButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent cntFP_Click(CType(sender, FButton).mintKey)
    End Sub

    ''' <summary>メッセージ行と進捗バー、その下に Shift 行と通常行を幅いっぱいに並べる</summary>
    Protected Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)
        Dim intI As Integer
        Dim intW As Integer
        Dim intCol As Integer
        Dim intY As Integer

        MyBase.OnLayout(e)
        ' Layout may be requested before the buttons are created; until mbtnF(1) exists there is
        ' nothing to place.
        If mbtnF(1) Is Nothing Then Exit Sub

        ' Twelve equal columns inside a 2-pixel margin: a width of 964 gives 80, a 720-wide
        ' message line and a 232-wide bar from x 726.
        intW = (Me.ClientSize.Width - 4) \ 12
        mlblMsg.SetBounds(2, 2, intW * 9, cintMsgHeight - 2)
        mpbrBar.SetBounds(intW * 9 + 6, 4, intW * 3 - 8, cintMsgHeight - 6)
        For intI = 1 To 24
            ' F1 and Shift+F1 share column 0; the Shift row sits at y 26 and the plain row at y
            ' 64, ending at 100 of the 104-pixel height.
            intCol = (intI - 1) Mod 12
            If intI > 12 Then
                intY = cintMsgHeight + 2
            Else
                intY = cintMsgHeight + cintBtnHeight + 4
            End If
            mbtnF(intI).SetBounds(2 + intCol * intW, intY, intW - 2, cintBtnHeight)
        Next
    End Sub

End Class
