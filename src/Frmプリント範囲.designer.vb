Partial Class Frmプリント範囲
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    '--- ヘッダー・ファンクションキー
    Public CntHP As New CntHP
    Public CntFP As New CntFP

    '--- 入力項目 (gudt項目Data の 1..23)。表示しない項目も初期値を持つ
    Public txt店舗From As New NnsTextBox.NnsTextBox, txt店舗To As New NnsTextBox.NnsTextBox
    Public txt年月From As New NnsTextBox.NnsTextBox, txt年月To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox, txt日付To As New NnsTextBox.NnsTextBox
    Public txt大分類From As New NnsTextBox.NnsTextBox, txt大分類To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox, txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox, txt部門To As New NnsTextBox.NnsTextBox
    Public txt仕入先From As New NnsTextBox.NnsTextBox, txt仕入先To As New NnsTextBox.NnsTextBox
    Public txtメーカーFrom As New NnsTextBox.NnsTextBox, txtメーカーTo As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox, txt商品To As New NnsTextBox.NnsTextBox
    Public txt得意先From As New NnsTextBox.NnsTextBox, txt得意先To As New NnsTextBox.NnsTextBox
    Public txt担当者From As New NnsTextBox.NnsTextBox, txt担当者To As New NnsTextBox.NnsTextBox
    Public txtクラスFrom As New NnsTextBox.NnsTextBox, txtクラスTo As New NnsTextBox.NnsTextBox
    Public txt委託From As New NnsTextBox.NnsTextBox, txt委託To As New NnsTextBox.NnsTextBox
    Public txtレポートFrom As New NnsTextBox.NnsTextBox, txtレポートTo As New NnsTextBox.NnsTextBox
    Public txtレジFrom As New NnsTextBox.NnsTextBox, txtレジTo As New NnsTextBox.NnsTextBox
    Public txt品番From As New NnsTextBox.NnsTextBox, txt品番To As New NnsTextBox.NnsTextBox
    Public txtカラーFrom As New NnsTextBox.NnsTextBox, txtカラーTo As New NnsTextBox.NnsTextBox
    Public txtサイズFrom As New NnsTextBox.NnsTextBox, txtサイズTo As New NnsTextBox.NnsTextBox
    Public txt季節From As New NnsTextBox.NnsTextBox, txt季節To As New NnsTextBox.NnsTextBox
    Public txt年月日From As New NnsTextBox.NnsTextBox, txt年月日To As New NnsTextBox.NnsTextBox
    Public txt年月日２From As New NnsTextBox.NnsTextBox, txt年月日２To As New NnsTextBox.NnsTextBox
    Public txt年月日３From As New NnsTextBox.NnsTextBox, txt年月日３To As New NnsTextBox.NnsTextBox
    Public txt年月日４From As New NnsTextBox.NnsTextBox, txt年月日４To As New NnsTextBox.NnsTextBox
    ''' <summary>年月 (項目 2) の見出し。項目 2 を表示するときだけ Visible</summary>
    Public lbl年月 As New Label

    '--- ラジオボタン rbnN_M・チェックボックス chkN_M (N グループの M 番目)
    Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn1_7, rbn1_8 As RadioButton
    Public rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6, rbn2_7, rbn2_8 As RadioButton
    Public rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6, rbn3_7, rbn3_8 As RadioButton
    Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk1_7, chk1_8 As CheckBox
    Public chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6, chk2_7, chk2_8 As CheckBox

    '--- 自由選択リスト
    Public gFrm店舗選択 As New Ctl店舗選択
    Public gFrm部門選択 As New Ctl部門選択
    Public gFrm仕入選択 As New Ctl仕入選択
    Public gFrmメーカー選択 As New Ctlメーカー選択
    Public gFrm季節選択 As New Ctl季節選択

    '--- 項目番号で引く配列 (0 は未使用)
    Private mtxtFrom() As NnsTextBox.NnsTextBox
    Private mtxtTo() As NnsTextBox.NnsTextBox
    Private mlbl項目(23) As Label
    Private mlbl波(23) As Label
    ''' <summary>項目番号ごとの自由選択リスト。リストのない項目は Nothing</summary>
    Private mlst自由選択(23) As Ctl自由選択
    Private mgbxRbn(3) As GroupBox
    Private mrbn(3, 8) As RadioButton
    Private mgbxChk(2) As GroupBox
    Private mchk(2, 8) As CheckBox

    ''' <summary>
    ''' Creates every control once; place, visibility and text come from the definition arrays
    ''' when the form loads. Tag: the item number for boxes, 101..105 for the lists, N*100+M for
    ''' radio and check options.
    ''' </summary>
    Private Sub InitializeComponent()
        Dim intI As Integer
        Dim intM As Integer

        Me.SuspendLayout()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1018, 740)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.KeyPreview = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "Frmプリント範囲"

        mtxtFrom = New NnsTextBox.NnsTextBox() {Nothing, txt店舗From, txt年月From, txt日付From, _
            txt大分類From, txt分類From, txt部門From, txt仕入先From, txtメーカーFrom, txt商品From, txt得意先From, _
            txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom, txt品番From, txtカラーFrom, _
            txtサイズFrom, txt季節From, txt年月日From, txt年月日２From, txt年月日３From, txt年月日４From}
        mtxtTo = New NnsTextBox.NnsTextBox() {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, _
            txt部門To, txt仕入先To, txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, _
            txtレジTo, txt品番To, txtカラーTo, txtサイズTo, txt季節To, txt年月日To, txt年月日２To, txt年月日３To, _
            txt年月日４To}
        For intI = 1 To 23
            If intI = 2 Then
                mlbl項目(intI) = lbl年月
            Else
                mlbl項目(intI) = New Label
            End If
            mlbl項目(intI).TextAlign = ContentAlignment.MiddleRight
            mlbl項目(intI).Visible = False
            mlbl波(intI) = New Label
            mlbl波(intI).Text = "～"
            mlbl波(intI).AutoSize = True
            mlbl波(intI).Visible = False
            Me.Controls.Add(mlbl項目(intI))
            Me.Controls.Add(mlbl波(intI))
            Call subEntry_Add(mtxtFrom(intI), intI)
            Call subEntry_Add(mtxtTo(intI), intI)
            AddHandler mtxtFrom(intI).TextChanged, AddressOf subTxt_TextChanged
            AddHandler mtxtTo(intI).TextChanged, AddressOf subTxt_TextChanged
        Next

        mlst自由選択(1) = gFrm店舗選択
        mlst自由選択(6) = gFrm部門選択
        mlst自由選択(7) = gFrm仕入選択
        mlst自由選択(8) = gFrmメーカー選択
        mlst自由選択(19) = gFrm季節選択
        Call subEntry_Add(gFrm店舗選択, 101)
        Call subEntry_Add(gFrm部門選択, 102)
        Call subEntry_Add(gFrm仕入選択, 103)
        Call subEntry_Add(gFrmメーカー選択, 104)
        Call subEntry_Add(gFrm季節選択, 105)

        For intI = 1 To 3
            mgbxRbn(intI) = New GroupBox
            mgbxRbn(intI).Visible = False
            mgbxRbn(intI).TabIndex = 500 + intI
            For intM = 1 To 8
                mrbn(intI, intM) = New RadioButton
                mrbn(intI, intM).Tag = intI * 100 + intM
                mrbn(intI, intM).AutoSize = True
                AddHandler mrbn(intI, intM).CheckedChanged, AddressOf subRbn_CheckedChanged
                mgbxRbn(intI).Controls.Add(mrbn(intI, intM))
            Next
            Me.Controls.Add(mgbxRbn(intI))
        Next
        For intI = 1 To 2
            mgbxChk(intI) = New GroupBox
            mgbxChk(intI).Visible = False
            mgbxChk(intI).TabIndex = 600 + intI
            For intM = 1 To 8
                mchk(intI, intM) = New CheckBox
                mchk(intI, intM).Tag = intI * 100 + intM
                mchk(intI, intM).AutoSize = True
                AddHandler mchk(intI, intM).CheckedChanged, AddressOf subChk_CheckedChanged
                mgbxChk(intI).Controls.Add(mchk(intI, intM))
            Next
            Me.Controls.Add(mgbxChk(intI))
        Next
        rbn1_1 = mrbn(1, 1) : rbn1_2 = mrbn(1, 2) : rbn1_3 = mrbn(1, 3) : rbn1_4 = mrbn(1, 4)
        rbn1_5 = mrbn(1, 5) : rbn1_6 = mrbn(1, 6) : rbn1_7 = mrbn(1, 7) : rbn1_8 = mrbn(1, 8)
        rbn2_1 = mrbn(2, 1) : rbn2_2 = mrbn(2, 2) : rbn2_3 = mrbn(2, 3) : rbn2_4 = mrbn(2, 4)
        rbn2_5 = mrbn(2, 5) : rbn2_6 = mrbn(2, 6) : rbn2_7 = mrbn(2, 7) : rbn2_8 = mrbn(2, 8)
        rbn3_1 = mrbn(3, 1) : rbn3_2 = mrbn(3, 2) : rbn3_3 = mrbn(3, 3) : rbn3_4 = mrbn(3, 4)
        rbn3_5 = mrbn(3, 5) : rbn3_6 = mrbn(3, 6) : rbn3_7 = mrbn(3, 7) : rbn3_8 = mrbn(3, 8)
        chk1_1 = mchk(1, 1) : chk1_2 = mchk(1, 2) : chk1_3 = mchk(1, 3) : chk1_4 = mchk(1, 4)
        chk1_5 = mchk(1, 5) : chk1_6 = mchk(1, 6) : chk1_7 = mchk(1, 7) : chk1_8 = mchk(1, 8)
        chk2_1 = mchk(2, 1) : chk2_2 = mchk(2, 2) : chk2_3 = mchk(2, 3) : chk2_4 = mchk(2, 4)
        chk2_5 = mchk(2, 5) : chk2_6 = mchk(2, 6) : chk2_7 = mchk(2, 7) : chk2_8 = mchk(2, 8)

        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
        AddHandler CntFP.cntFP_Click, AddressOf subFkey_Exec
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>入力欄 (テキストボックス・自由選択リスト) を非表示で追加し、フォーカスと Enter を拾う</summary>
    Private Sub subEntry_Add(ByVal ctl As Control, ByVal intNo As Integer)
        ctl.Tag = intNo
        ctl.Visible = False
        AddHandler ctl.Enter, AddressOf subEntry_Enter
        AddHandler ctl.Leave, AddressOf subEntry_Leave
        AddHandler ctl.KeyDown, AddressOf subEntry_KeyDown
        Me.Controls.Add(ctl)
    End Sub

End Class
