''' <summary>
''' The range form (gFrmプリント範囲): the working screen of the program. The caller sets the
''' definition arrays, the header and the function keys, adds its handlers and calls ShowDialog;
''' on Load the form lays itself out from gudt項目Data and the box definitions, on Shown it raises
''' ShownGo then Disp_New_Go. Every event argument is an item or option number.
''' </summary>
Public Class Frmプリント範囲

#Region "イベント"
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    ''' <summary>有効なファンクションキー e (1..24, Shift+Fn = n+12) が押された</summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>入力欄で Enter が押された (この後、次の入力欄へ移る)</summary>
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    ''' <summary>フォーカス喪失・取得: e = 項目番号 1..23、自由選択 101 店舗 102 部門 103 仕入 104 メーカー 105 季節</summary>
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtChg(ByVal e As Integer)
    ''' <summary>ラジオ・チェックの変更: e = 選択肢番号</summary>
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2Chg(ByVal e As Integer)
#End Region

#Region "呼び出し側が設定する項目"
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public gobjCommDB As clsCommDB
    Public mstr画面定義_File As String
    Public gudt項目Data() As udt項目Data
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudtCommandData() As udtCommandData
    ''' <summary>担当者。表示時に共通設定の担当者から始まり、Shift+F1 で変わる</summary>
    Public glngIni担当者 As Long
    Public mblnChk_Cancel As Boolean
    ''' <summary>F5..F8 の入力チェックで誤りがあったとき True</summary>
    Public mblnERR_On As Boolean
    ''' <summary>ファンクションキーの有効 (1..24)。subFkey_Function でボタンに反映する</summary>
    Public Fkey(24) As Boolean
#End Region

    Private Const cint見出し幅 As Integer = 200
    Private Const cint自由選択幅 As Integer = 590
    Private Const cint自由選択高 As Integer = 46

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "表示"
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        Call sub画面配置()
        Call sub初期値設定()
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        RaiseEvent Frmプリント範囲_ShownGo()
        RaiseEvent Frmプリント範囲_Disp_New_Go()
    End Sub

    ''' <summary>
    ''' Flag 1: label at the left of PosX, From box at PosX/PosY, "～" and To box beside it when
    ''' ToTxtFlag is 1. Flag 10/11 on an item that has a list: the list instead of the boxes.
    ''' Tab order follows mintIndex.
    ''' </summary>
    Private Sub sub画面配置()
        Dim intI As Integer
        Dim blnShow As Boolean
        Dim blnList As Boolean
        Dim blnTo As Boolean
        Dim intW As Integer

        For intI = 1 To 23
            With gudt項目Data(intI)
                blnShow = (.mintFlag = 1)
                blnList = (mlst自由選択(intI) IsNot Nothing AndAlso (.mintFlag = 10 OrElse .mintFlag = 11))
                blnTo = blnShow AndAlso .mintToTxtFlag = 1

                mlbl項目(intI).Text = Trim(.mstrName)
                mlbl項目(intI).SetBounds(.mintPosX - cint見出し幅 - 6, .mintPosY, cint見出し幅, 22)
                mlbl項目(intI).Visible = blnShow OrElse blnList

                mtxtFrom(intI).mintNnsMaxByte = .mintNnsMaxByte
                mtxtTo(intI).mintNnsMaxByte = .mintNnsMaxByte
                If .mintNoteFlag = 2 Then
                    ' 日付は yyyy/MM/dd の 10 バイトが入るようにする
                    mtxtFrom(intI).mintNnsMaxByte = Math.Max(.mintNnsMaxByte, 10)
                    mtxtTo(intI).mintNnsMaxByte = Math.Max(.mintNnsMaxByte, 10)
                End If
                intW = TextRenderer.MeasureText(New String("0"c, Math.Max(mtxtFrom(intI).mintNnsMaxByte, 3)), Me.Font).Width + 20

                mtxtFrom(intI).SetBounds(.mintPosX, .mintPosY, intW, 22)
                mtxtFrom(intI).TabIndex = .mintIndex * 10
                mtxtFrom(intI).Visible = blnShow
                mtxtFrom(intI).Enabled = blnShow

                mlbl波(intI).Location = New Point(.mintPosX + intW + 6, .mintPosY + 3)
                mlbl波(intI).Visible = blnTo
                mtxtTo(intI).SetBounds(.mintPosX + intW + 30, .mintPosY, intW, 22)
                mtxtTo(intI).TabIndex = .mintIndex * 10 + 1
                mtxtTo(intI).Visible = blnTo
                mtxtTo(intI).Enabled = blnTo

                If mlst自由選択(intI) IsNot Nothing Then
                    mlst自由選択(intI).SetBounds(.mintPosX, .mintPosY, cint自由選択幅, cint自由選択高)
                    mlst自由選択(intI).TabIndex = .mintIndex * 10
                    mlst自由選択(intI).Visible = blnList
                End If
            End With
        Next

        For intI = 1 To 3
            Call subBox配置(mgbxRbn(intI), gudtラジオボックス項目Data(intI), intI, True)
        Next
        For intI = 1 To 2
            Call subBox配置(mgbxChk(intI), gudtチェックボックス項目Data(intI), intI, False)
        Next
    End Sub

    ''' <summary>
    ''' A radio (blnRadio) or check group: the group box at its location and size when Flag is 1,
    ''' option M shown at its X/Y inside it when mblnchkNmMFlag is True, checked by mblnchkNmM_Chk.
    ''' </summary>
    Private Sub subBox配置(ByVal gbx As GroupBox, ByVal udtBox As udtボックス項目Data, ByVal intN As Integer, ByVal blnRadio As Boolean)
        Dim intM As Integer
        Dim btn As ButtonBase
        Dim blnChk As Boolean

        gbx.Text = Trim(udtBox.mstrGbxNm)
        gbx.SetBounds(udtBox.mintLocationX, udtBox.mintLocationY, udtBox.mintSizeWidth, udtBox.mintSizeHeight)
        gbx.Visible = (udtBox.mintFlag = 1)

        For intM = 1 To 8
            If blnRadio Then
                btn = mrbn(intN, intM)
            Else
                btn = mchk(intN, intM)
            End If
            btn.Text = Trim(CStr(fncBox項目(udtBox, "mstrchkNm" & intM)))
            btn.Location = New Point(CInt(fncBox項目(udtBox, "mintchkNm" & intM & "_X")), CInt(fncBox項目(udtBox, "mintchkNm" & intM & "_Y")))
            btn.Visible = CBool(fncBox項目(udtBox, "mblnchkNm" & intM & "Flag"))
            blnChk = CBool(fncBox項目(udtBox, "mblnchkNm" & intM & "_Chk"))
            If blnRadio Then
                mrbn(intN, intM).Checked = blnChk
            Else
                mchk(intN, intM).Checked = blnChk
            End If
        Next
    End Sub

    ''' <summary>選択肢 N の項目 (mblnchkNmNFlag など) を名前で読む</summary>
    Private Function fncBox項目(ByVal udtBox As udtボックス項目Data, ByVal strField As String) As Object
        Return GetType(udtボックス項目Data).GetField(strField).GetValue(udtBox)
    End Function

    ''' <summary>
    ''' Every From/To box of the 23 items, shown or not, gets its initial value: 品番 (16) the
    ''' text, dates (NoteFlag 2) yyyy/MM/dd or empty for 0, others the number.
    ''' </summary>
    Private Sub sub初期値設定()
        Dim intI As Integer

        For intI = 1 To 23
            With gudt項目Data(intI)
                If intI = 16 Then
                    mtxtFrom(intI).Text = Trim(.mstrInitFrom)
                    mtxtTo(intI).Text = Trim(.mstrInitTo)
                ElseIf .mintNoteFlag = 2 Then
                    mtxtFrom(intI).Text = fnc日付表示(.mlngInitFrom)
                    mtxtTo(intI).Text = fnc日付表示(.mlngInitTo)
                Else
                    mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(.mlngInitTo)
                End If
            End With
        Next
    End Sub

    Private Function fnc日付表示(ByVal lngDate As Long) As String
        If lngDate = 0 Then
            Return ""
        End If
        Return Format(lngDate, "0000/00/00")
    End Function
#End Region

#Region "ファンクションキー"
    ''' <summary>Fkey をファンクションキーのボタンに反映する</summary>
    Public Sub subFkey_Function()
        CntFP.cntsubFP_Enabled(Fkey)
    End Sub

    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            e.SuppressKeyPress = True
            If e.Shift Then
                Call subFkey_Exec(e.KeyCode - Keys.F1 + 13)
            Else
                Call subFkey_Exec(e.KeyCode - Keys.F1 + 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key or button intKey. A disabled key does nothing. 3 puts the entries back, 5..8 check
    ''' them (mblnERR_On), 13 changes the operator; then Out(intKey) is raised for every key.
    ''' </summary>
    Private Sub subFkey_Exec(ByVal intKey As Integer)
        If intKey < 1 OrElse intKey > 24 OrElse Not Fkey(intKey) Then
            Exit Sub
        End If

        Select Case intKey
            Case 3
                Call sub初期値設定()
            Case 5 To 8
                mblnERR_On = Not fnc入力チェック()
            Case 13
                Call sub担当者変更()
        End Select

        RaiseEvent Frmプリント範囲_Out(intKey)
    End Sub

    ''' <summary>担当者コード (0..99999) を入力させ、ヘッダーに表示する。取消や誤りは変更なし</summary>
    Private Sub sub担当者変更()
        Dim strIn As String
        Dim lngTanto As Long

        strIn = InputBox("担当者コードを入力してください。", "担当者", Format(glngIni担当者, "00000"))
        If Long.TryParse(Trim(strIn), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, lngTanto) _
            AndAlso lngTanto <= 99999 Then
            glngIni担当者 = lngTanto
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
        End If
    End Sub
#End Region

#Region "入力チェック"
    ''' <summary>
    ''' Checks the shown entries (Flag 1) in item order. The first wrong one gets the focus and
    ''' its mstrMemo1 goes to the message line; False then.
    ''' </summary>
    Private Function fnc入力チェック() As Boolean
        Dim intI As Integer

        For intI = 1 To 23
            If gudt項目Data(intI).mintFlag = 1 Then
                If Not fnc項目チェック(intI, mtxtFrom(intI)) Then
                    Return fncエラー表示(intI, mtxtFrom(intI))
                End If
                If gudt項目Data(intI).mintToTxtFlag = 1 Then
                    If Not fnc項目チェック(intI, mtxtTo(intI)) Then
                        Return fncエラー表示(intI, mtxtTo(intI))
                    End If
                    If Not fnc大小チェック(intI) Then
                        Return fncエラー表示(intI, mtxtFrom(intI))
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Dates: a real date yyyy/MM/dd (yyyyMMdd is rewritten), empty only when the name has no
    ''' "*". 品番: text, required ("*") except for From, whose blank means "from the first".
    ''' Others: digits only.
    ''' </summary>
    Private Function fnc項目チェック(ByVal intI As Integer, ByVal txt As NnsTextBox.NnsTextBox) As Boolean
        Dim strText As String
        Dim dtmDate As DateTime
        Dim lngValue As Long
        Dim blnRequired As Boolean

        strText = Trim(txt.Text)
        blnRequired = (InStr(gudt項目Data(intI).mstrName, "*") > 0)

        If gudt項目Data(intI).mintNoteFlag = 2 Then
            Call sub日付変換(txt)
            strText = Trim(txt.Text)
            If strText = "" Then
                Return Not blnRequired
            End If
            Return DateTime.TryParseExact(strText, "yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture,
                                          Globalization.DateTimeStyles.None, dtmDate)
        ElseIf intI = 16 Then
            Return strText <> "" OrElse Not blnRequired OrElse txt Is mtxtFrom(intI)
        Else
            Return Long.TryParse(strText, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, lngValue)
        End If
    End Function

    ''' <summary>From ≤ To (日付・品番は文字順、他は数値)。どちらかが空なら比べない</summary>
    Private Function fnc大小チェック(ByVal intI As Integer) As Boolean
        Dim strFrom As String = Trim(mtxtFrom(intI).Text)
        Dim strTo As String = Trim(mtxtTo(intI).Text)

        If strFrom = "" OrElse strTo = "" Then
            Return True
        End If
        If intI = 16 OrElse gudt項目Data(intI).mintNoteFlag = 2 Then
            Return String.CompareOrdinal(strFrom, strTo) <= 0
        End If
        Return CLng(strFrom) <= CLng(strTo)
    End Function

    Private Function fncエラー表示(ByVal intI As Integer, ByVal txt As NnsTextBox.NnsTextBox) As Boolean
        CntFP.mcntFPstrMsg = Trim(gudt項目Data(intI).mstrMemo1)
        CntFP.cntsubFP_Disp(5)
        txt.Focus()
        txt.SelectAll()
        Return False
    End Function

    ''' <summary>yyyyMMdd と入力された正しい日付を yyyy/MM/dd に直す</summary>
    Private Sub sub日付変換(ByVal txt As TextBox)
        Dim dtmDate As DateTime
        If DateTime.TryParseExact(Trim(txt.Text), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.None, dtmDate) Then
            txt.Text = dtmDate.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub
#End Region

#Region "入力欄のイベント"
    Private Sub subEntry_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Frmプリント範囲_Got(CInt(CType(sender, Control).Tag))
    End Sub

    Private Sub subEntry_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intNo As Integer = CInt(CType(sender, Control).Tag)
        If intNo <= 23 AndAlso gudt項目Data(intNo).mintNoteFlag = 2 Then
            Call sub日付変換(CType(sender, TextBox))
        End If
        RaiseEvent Frmプリント範囲_Lost(intNo)
    End Sub

    ''' <summary>Enter: TxtIn を上げてから次の入力欄へ</summary>
    Private Sub subEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            RaiseEvent Frmプリント範囲_TxtIn(CInt(CType(sender, Control).Tag))
            Me.SelectNextControl(CType(sender, Control), True, True, True, True)
        End If
    End Sub

    Private Sub subTxt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Frmプリント範囲_TxtChg(CInt(CType(sender, Control).Tag))
    End Sub

    ''' <summary>選ばれたラジオだけ RbnNChg(M) を上げる (Tag = N * 100 + M)</summary>
    Private Sub subRbn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rbn As RadioButton = CType(sender, RadioButton)
        Dim intM As Integer = CInt(rbn.Tag) Mod 100

        If Not rbn.Checked Then
            Exit Sub
        End If
        Select Case CInt(rbn.Tag) \ 100
            Case 1
                RaiseEvent Frmプリント範囲_Rbn1Chg(intM)
            Case 2
                RaiseEvent Frmプリント範囲_Rbn2Chg(intM)
            Case 3
                RaiseEvent Frmプリント範囲_Rbn3Chg(intM)
        End Select
    End Sub

    Private Sub subChk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intTag As Integer = CInt(CType(sender, CheckBox).Tag)

        Select Case intTag \ 100
            Case 1
                RaiseEvent Frmプリント範囲_Chk1Chg(intTag Mod 100)
            Case 2
                RaiseEvent Frmプリント範囲_Chk2Chg(intTag Mod 100)
        End Select
    End Sub
#End Region

#Region "自由選択"
    ''' <summary>店舗一覧を読み込み全件選択する</summary>
    Public Sub Sub店舗自由選択()
        gFrm店舗選択.sub読込(mcnnMate, "SELECT tenpo, tenpo_nm FROM mtenpo ORDER BY tenpo")
    End Sub

    ''' <summary>会社 gintIni会社 の部門一覧を読み込み全件選択する</summary>
    Public Sub Sub部門自由選択()
        gFrm部門選択.sub読込(mcnnMate, "SELECT bumon, bumon_nm FROM mbumon WHERE kaisya = @kaisya ORDER BY bumon",
                          New Npgsql.NpgsqlParameter("kaisya", CObj(gintIni会社)))
    End Sub

    ''' <summary>メーカー一覧を読み込み全件選択する</summary>
    Public Sub Subメーカー自由選択()
        gFrmメーカー選択.sub読込(mcnnMate, "SELECT maker, maker_nm FROM mmaker ORDER BY maker")
    End Sub

    ''' <summary>季節一覧を読み込み全件選択する</summary>
    Public Sub Sub季節自由選択()
        gFrm季節選択.sub読込(mcnnMate, "SELECT kisetu, kisetu_nm FROM mkisetu ORDER BY kisetu")
    End Sub
#End Region

End Class
