''' <summary>
''' Builds an ActiveReports report of per-department, per-product-category figures from the shared
''' table gdtbMain, with seven period columns (0 to 6) and a total column (9). Each column shows 売上,
''' 値入額, 品番数 and a 粗利率 equal to 値入額 divided by 売上. DataInitialize runs first: it declares the
''' unbound fields, fills the header labels with the search conditions and period dates, and stamps
''' title, program id, version, sequence and print time. FetchData then supplies one gdtbMain row
''' per call, using mintI as a cursor and reporting progress to gFrmプリント範囲. Detail_Format shades
''' alternate rows and adds a bookmark, and GroupFooter_Format recomputes the rates from the footer
''' totals.
''' </summary>
Public Class RptSK5034_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Cursor into gdtbMain for FetchData: the index of the next row to hand out, advanced once per
    ''' record.
    ''' </summary>
    Dim mintI As Integer = 0
    ''' <summary>
    ''' Detail row counter for alternate shading; DataInitialize resets it to 0, so the first detail
    ''' row is shaded.
    ''' </summary>
    Dim i As Integer = 1
    Dim mintGyo As Integer
    ''' <summary>
    ''' Read once, when the report object is created, so only rows already in gdtbMain at that point
    ''' are printed.
    ''' </summary>
    Dim mintDetailMax As Integer = gdtbMain.Rows.Count
    Dim mintPage As Integer
    Dim mbln1LinePrint As Boolean

    ''' <summary>
    ''' Scratch values for the current column's sales and margin, reused for each rate in FetchData.
    ''' </summary>
    Dim decUkei As Decimal
    Dim decDkei As Decimal

    ''' <summary>
    ''' The gdtbMain row currently being copied into the report fields.
    ''' </summary>
    Dim Row_M As DataRow

    ''' <summary>
    ''' Runs once before any FetchData call, so the fields and header text exist before the first
    ''' record is requested.
    ''' </summary>
    Private Sub RptSK5034_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        '検索条件の設定
        sub検索条件設定処理()

        ' Sets the progress display's maximum to the row count; FetchData then raises its current
        ' value record by record.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = mintDetailMax

        ' These unbound fields are filled by hand in FetchData, since the report has no data
        ' source of its own.
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TITLE")

        Me.Fields.Add("BUMON")
        Me.Fields.Add("BUMONNM")
        Me.Fields.Add("HINKUBN")
        Me.Fields.Add("HINKUBNNM")

        ' Columns 0 to 6 are the individual periods and 9 is the total; every group below follows
        ' the same numbering.
        Me.Fields.Add("UKEI0")
        Me.Fields.Add("UKEI1")
        Me.Fields.Add("UKEI2")
        Me.Fields.Add("UKEI3")
        Me.Fields.Add("UKEI4")
        Me.Fields.Add("UKEI5")
        Me.Fields.Add("UKEI6")
        Me.Fields.Add("UKEI9")

        Me.Fields.Add("DKEI0")
        Me.Fields.Add("DKEI1")
        Me.Fields.Add("DKEI2")
        Me.Fields.Add("DKEI3")
        Me.Fields.Add("DKEI4")
        Me.Fields.Add("DKEI5")
        Me.Fields.Add("DKEI6")
        Me.Fields.Add("DKEI9")

        Me.Fields.Add("HIN0")
        Me.Fields.Add("HIN1")
        Me.Fields.Add("HIN2")
        Me.Fields.Add("HIN3")
        Me.Fields.Add("HIN4")
        Me.Fields.Add("HIN5")
        Me.Fields.Add("HIN6")
        Me.Fields.Add("HIN9")

        Me.Fields.Add("RITU0")
        Me.Fields.Add("RITU1")
        Me.Fields.Add("RITU2")
        Me.Fields.Add("RITU3")
        Me.Fields.Add("RITU4")
        Me.Fields.Add("RITU5")
        Me.Fields.Add("RITU6")
        Me.Fields.Add("RITU9")

        '-- 初期設定 --
        i = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        ' gintType_D = 0 selects monthly columns; any other value is labelled weekly. sub検索条件設定処理
        ' uses the same test to decide whether to show the month labels.
        If gintType_D = 0 Then
            Me.Fields("TITLE").Value = gHeaderTitle & "(月単位)"
        Else
            Me.Fields("TITLE").Value = gHeaderTitle & "(週単位)"
        End If
        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' The pattern drops leading zeros and prints at least one digit, so a sequence of 7 prints
        ' as "7".
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        Me.Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Called by ActiveReports once per detail record until EOF is set; each call copies one
    ''' gdtbMain row into the fields.
    ''' </summary>
    Private Sub RptSK5034_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        ' Stops once mintI passes the last row index; with an empty gdtbMain (mintDetailMax = 0)
        ' the first call ends the report.
        If mintI > mintDetailMax - 1 Then
            eArgs.EOF = True
            Exit Sub
        End If

        Row_M = gdtbMain.Rows(mintI)

        ' CInt raises on a DBNull value, so every numeric column read here must hold a value.
        ' Amounts are rounded to whole numbers and grouped, so 1234567 prints as "1,234,567".
        Me.Fields("BUMON").Value = Format(CInt(Row_M("BUMON")), "0")                '部門
        Me.Fields("BUMONNM").Value = CStr(Row_M("BNAME"))                           '部門名
        Me.Fields("HINKUBN").Value = Format(CInt(Row_M("HINKUBN")), "0")            '品番区分
        Me.Fields("HINKUBNNM").Value = CStr(Row_M("HNAME"))                         '品番区分名
        Me.Fields("UKEI0").Value = Format(CInt(Row_M("UKEI_0")), "#,##0")           '売上 0
        Me.Fields("DKEI0").Value = Format(CInt(Row_M("DKEI_0")), "#,##0")           '値入額 0
        Me.Fields("HIN0").Value = Format(CInt(Row_M("HIN_0")), "#,##0")             '品番数 0

        ' The rate is worked from Decimal values of the raw columns, not from the rounded text
        ' above, so fractions in the data still count.
        decUkei = CDec(Row_M("UKEI_0"))
        decDkei = CDec(Row_M("DKEI_0"))

        ' A zero sales value would make the division fail, so that column's rate is set to the
        ' number 0 instead. Otherwise 250 / 1000 = 0.25 prints as "25.00%".
        If decUkei = 0 Then
            Me.Fields("RITU0").Value = 0
        Else
            Me.Fields("RITU0").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        Me.Fields("UKEI1").Value = Format(CInt(Row_M("UKEI_1")), "#,##0")           '売上 1
        Me.Fields("DKEI1").Value = Format(CInt(Row_M("DKEI_1")), "#,##0")           '値入額 1
        Me.Fields("HIN1").Value = Format(CInt(Row_M("HIN_1")), "#,##0")             '品番数 1

        decUkei = CDec(Row_M("UKEI_1"))
        decDkei = CDec(Row_M("DKEI_1"))

        If decUkei = 0 Then
            Me.Fields("RITU1").Value = 0
        Else
            Me.Fields("RITU1").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        Me.Fields("UKEI2").Value = Format(CInt(Row_M("UKEI_2")), "#,##0")           '売上 2
        Me.Fields("DKEI2").Value = Format(CInt(Row_M("DKEI_2")), "#,##0")           '値入額 2
        Me.Fields("HIN2").Value = Format(CInt(Row_M("HIN_2")), "#,##0")             '品番数 2

        decUkei = CDec(Row_M("UKEI_2"))
        decDkei = CDec(Row_M("DKEI_2"))

        If decUkei = 0 Then
            Me.Fields("RITU2").Value = 0
        Else
            Me.Fields("RITU2").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        Me.Fields("UKEI3").Value = Format(CInt(Row_M("UKEI_3")), "#,##0")           '売上 3
        Me.Fields("DKEI3").Value = Format(CInt(Row_M("DKEI_3")), "#,##0")           '値入額 3
        Me.Fields("HIN3").Value = Format(CInt(Row_M("HIN_3")), "#,##0")             '品番数 3

        decUkei = CDec(Row_M("UKEI_3"))
        decDkei = CDec(Row_M("DKEI_3"))

        If decUkei = 0 Then
            Me.Fields("RITU3").Value = 0
        Else
            Me.Fields("RITU3").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        Me.Fields("UKEI4").Value = Format(CInt(Row_M("UKEI_4")), "#,##0")           '売上 4
        Me.Fields("DKEI4").Value = Format(CInt(Row_M("DKEI_4")), "#,##0")           '値入額 4
        Me.Fields("HIN4").Value = Format(CInt(Row_M("HIN_4")), "#,##0")             '品番数 4

        decUkei = CDec(Row_M("UKEI_4"))
        decDkei = CDec(Row_M("DKEI_4"))

        If decUkei = 0 Then
            Me.Fields("RITU4").Value = 0
        Else
            Me.Fields("RITU4").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        Me.Fields("UKEI5").Value = Format(CInt(Row_M("UKEI_5")), "#,##0")           '売上 5
        Me.Fields("DKEI5").Value = Format(CInt(Row_M("DKEI_5")), "#,##0")           '値入額 5
        Me.Fields("HIN5").Value = Format(CInt(Row_M("HIN_5")), "#,##0")             '品番数 5

        decUkei = CDec(Row_M("UKEI_5"))
        decDkei = CDec(Row_M("DKEI_5"))

        If decUkei = 0 Then
            Me.Fields("RITU5").Value = 0
        Else
            Me.Fields("RITU5").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        Me.Fields("UKEI6").Value = Format(CInt(Row_M("UKEI_6")), "#,##0")           '売上 6
        Me.Fields("DKEI6").Value = Format(CInt(Row_M("DKEI_6")), "#,##0")           '値入額 6
        Me.Fields("HIN6").Value = Format(CInt(Row_M("HIN_6")), "#,##0")             '品番数 6

        decUkei = CDec(Row_M("UKEI_6"))
        decDkei = CDec(Row_M("DKEI_6"))

        If decUkei = 0 Then
            Me.Fields("RITU6").Value = 0
        Else
            Me.Fields("RITU6").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        ' Column 9 is read from UKEI_9, DKEI_9 and HIN_9 as stored in the row; it is not summed
        ' from columns 0 to 6 here.
        Me.Fields("UKEI9").Value = Format(CInt(Row_M("UKEI_9")), "#,##0")           '売上 計
        Me.Fields("DKEI9").Value = Format(CInt(Row_M("DKEI_9")), "#,##0")           '値入額 計
        Me.Fields("HIN9").Value = Format(CInt(Row_M("HIN_9")), "#,##0")             '品番数 計

        ' The total rate is the stored total margin over the stored total sales, not an average of
        ' the seven period rates.
        decUkei = CDec(Row_M("UKEI_9"))
        decDkei = CDec(Row_M("DKEI_9"))

        If decUkei = 0 Then
            Me.Fields("RITU9").Value = 0
        Else
            Me.Fields("RITU9").Value = Format(decDkei / decUkei, "#0.00%")      '粗利率
        End If

        '１レコード読込毎にカウントアップ
        mintI = mintI + 1
        ' Sends the count of records fetched so far to the progress display, whose maximum was set
        ' in DataInitialize.
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = mintI                             'TMP値代入
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        eArgs.EOF = False

    End Sub

    ''' <summary>
    ''' Runs for each printed detail row, after FetchData has filled the fields for that record.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' The label text is joined into "部門 :code(name)\品番区分：code(name)", and the backslash splits
        ' it into a two-level bookmark entry, department over category.
        Me.Detail.AddBookmark("部門 :" & Me.lblBUMONCD.Text &
                              "(" & Me.lblBUMONNM.Text &
                              ")\" & "品番区分：" & Me.lblHinkubn.Text &
                              "(" & lblHinkubnNM.Text & ")")

        ' i starts at 0, so rows 1, 3, 5… in print order get a Gainsboro background, and the rows
        ' between them get none.
        If i Mod 2 = 0 Then
            Me.Detail.BackColor = Color.Gainsboro
        Else
            Me.Detail.BackColor = Nothing
        End If
        i += 1
    End Sub

    ''' <summary>
    ''' Recomputes each footer rate from the footer's own sales and margin totals, so the group rate
    ''' is total margin over total sales, not a sum of the row percentages.
    ''' </summary>
    Private Sub GroupFooter_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter.Format
        Dim decUkei As Decimal
        Dim decDkei As Decimal

        ' The totals are parsed back from the text boxes' displayed text, so each must hold text
        ' that CDec can convert.
        decUkei = CDec(Me.txtUkei0.Text)
        decDkei = CDec(Me.txtDkei0.Text)

        ' Unlike FetchData, a zero in either total gives the text "0" here. A zero margin with
        ' non-zero sales therefore shows "0", not "0.00%".
        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu0.Text = "0"
        Else
            Me.txtRitu0.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        decUkei = CDec(Me.txtUkei1.Text)
        decDkei = CDec(Me.txtDkei1.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu1.Text = "0"
        Else
            Me.txtRitu1.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        decUkei = CDec(Me.txtUkei2.Text)
        decDkei = CDec(Me.txtDkei2.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu2.Text = "0"
        Else
            Me.txtRitu2.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        decUkei = CDec(Me.txtUkei3.Text)
        decDkei = CDec(Me.txtDkei3.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu3.Text = "0"
        Else
            Me.txtRitu3.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        decUkei = CDec(Me.txtUkei4.Text)
        decDkei = CDec(Me.txtDkei4.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu4.Text = "0"
        Else
            Me.txtRitu4.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        decUkei = CDec(Me.txtUkei5.Text)
        decDkei = CDec(Me.txtDkei5.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu5.Text = "0"
        Else
            Me.txtRitu5.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        decUkei = CDec(Me.txtUkei6.Text)
        decDkei = CDec(Me.txtDkei6.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu6.Text = "0"
        Else
            Me.txtRitu6.Text = Format(decDkei / decUkei, "#0.00%")
        End If

        ' Column 9 uses the same rule as the period columns, again from the totals shown in the
        ' footer.
        decUkei = CDec(Me.txtUkei9.Text)
        decDkei = CDec(Me.txtDkei9.Text)

        If decUkei = 0 Or decDkei = 0 Then
            Me.txtRitu9.Text = "0"
        Else
            Me.txtRitu9.Text = Format(decDkei / decUkei, "#0.00%")
        End If
    End Sub

#Region "検索条件"
    ''' <summary>
    ''' Fills the page-header condition labels from gFrmプリント範囲, then sets the labels for the
    ''' radio-button choices and the period headings.
    ''' </summary>
    Private Sub sub検索条件設定処理()
        Dim dtbTitle As DataTable
        Dim dtbTitle_New As New DataTable
        Dim introw As Integer
        Dim intJ As Integer

        ' DataView sort on POSY, ascending by default, so conditions print in their on-screen
        ' vertical order.
        Dim strsort As String = " POSY "

        ' PageTitleにセットする検索条件の変数定義とデータテーブル生成 
        Call subdtbTitle_New_Set(dtbTitle_New)

        '指定された項目のタイトルをデータテーブルへ格納　
        intJ = -1
        Call Sub検索条件格納(dtbTitle_New, intJ)

        ' 項目順にソートする
        Dim dvTitle As DataView = dtbTitle_New.DefaultView
        ' Clone copies only the schema; the loop below then imports the rows in sorted view order,
        ' giving a table whose row indexes follow POSY.
        dtbTitle = dtbTitle_New.Clone

        dvTitle.Sort = strsort

        For Each drv As DataRowView In dvTitle
            dtbTitle.ImportRow(drv.Row)
        Next

        dtbTitle_New.Clear()
        ' From here on dtbTitle_New refers to the sorted copy, so Sub検索条件設定 reads rows by index in
        ' POSY order.
        dtbTitle_New = dtbTitle

        '条件データをテキストボックスに出力する　
        Call Sub検索条件設定(dtbTitle_New, intJ)

        dtbTitle_New = Nothing

        'RBRangeTypeセット
        '集計区分
        introw = 2
        If gudtラジオボックス項目Data(introw).mintFlag = 1 Then
            lbl11.Visible = True
            ' The chosen button number 1 to 8 picks mstrchkNm1 to mstrchkNm8; the label reads
            ' group name, two spaces, then choice name. Any other number makes the label visible
            ' but leaves its text unchanged.
            Select Case gintRbn2_Type
                Case 1
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm1
                Case 2
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm2
                Case 3
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm3
                Case 4
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm4
                Case 5
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm5
                Case 6
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm6
                Case 7
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm7
                Case 8
                    lbl11.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm8
            End Select
        End If

        '改頁区分
        introw = 1
        If gudtラジオボックス項目Data(introw).mintFlag = 1 Then
            lbl12.Visible = True
            Select Case gintRbn1_Type
                Case 1
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm1
                Case 2
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm2
                Case 3
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm3
                Case 4
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm4
                Case 5
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm5
                Case 6
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm6
                Case 7
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm7
                Case 8
                    lbl12.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm8
            End Select
        End If

        '項目選択1
        introw = 3
        If gudtラジオボックス項目Data(introw).mintFlag = 1 Then
            lbl13.Visible = True
            Select Case gintRbn3_Type
                Case 1
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm1
                Case 2
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm2
                Case 3
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm3
                Case 4
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm4
                Case 5
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm5
                Case 6
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm6
                Case 7
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm7
                Case 8
                    lbl13.Text = gudtラジオボックス項目Data(introw).mstrGbxNm & _
                               Space(2) & gudtラジオボックス項目Data(introw).mstrchkNm8
            End Select
        End If

        '月単位
        introw = 1
        ' The month headings are shown only in monthly mode; in weekly mode they stay hidden and
        ' only the start and end dates below appear.
        If gintType_D = 0 Then
            lblH10.Visible = True
            lblH11.Visible = True
            lblH12.Visible = True
            lblH13.Visible = True
            lblH14.Visible = True
            lblH15.Visible = True
            lblH16.Visible = True

            ' "00/00" puts a slash before the last two digits, so a value of 1204 prints as
            ' "12/04".
            lblH10.Text = Format(gFromToDate(0).intMM, "00/00")
            lblH11.Text = Format(gFromToDate(1).intMM, "00/00")
            lblH12.Text = Format(gFromToDate(2).intMM, "00/00")
            lblH13.Text = Format(gFromToDate(3).intMM, "00/00")
            lblH14.Text = Format(gFromToDate(4).intMM, "00/00")
            lblH15.Text = Format(gFromToDate(5).intMM, "00/00")
            lblH16.Text = Format(gFromToDate(6).intMM, "00/00")
        End If

        ' Labels H20 to H26 get each period's start and H30 to H36 its end, taken from gFromToDate
        ' entries 0 to 6. These are set in both modes, and 12345678 prints as "1234/56/78".
        lblH19.Text = "TTL"
        lblH20.Text = Format(gFromToDate(0).intDate_S, "0000/00/00")
        lblH21.Text = Format(gFromToDate(1).intDate_S, "0000/00/00")
        lblH22.Text = Format(gFromToDate(2).intDate_S, "0000/00/00")
        lblH23.Text = Format(gFromToDate(3).intDate_S, "0000/00/00")
        lblH24.Text = Format(gFromToDate(4).intDate_S, "0000/00/00")
        lblH25.Text = Format(gFromToDate(5).intDate_S, "0000/00/00")
        lblH26.Text = Format(gFromToDate(6).intDate_S, "0000/00/00")
        lblH30.Text = Format(gFromToDate(0).intDate_E, "0000/00/00")
        lblH31.Text = Format(gFromToDate(1).intDate_E, "0000/00/00")
        lblH32.Text = Format(gFromToDate(2).intDate_E, "0000/00/00")
        lblH33.Text = Format(gFromToDate(3).intDate_E, "0000/00/00")
        lblH34.Text = Format(gFromToDate(4).intDate_E, "0000/00/00")
        lblH35.Text = Format(gFromToDate(5).intDate_E, "0000/00/00")
        lblH36.Text = Format(gFromToDate(6).intDate_E, "0000/00/00")

    End Sub

    ''' <summary>
    ''' Builds the schema for the condition rows. The default values matter: rows that never get TO
    ''' or TOFLAG hold "" and 0 rather than DBNull, so Sub検索条件設定 can apply CInt to TOFLAG safely.
    ''' </summary>
    Private Sub subdtbTitle_New_Set(ByRef dtbtitle As DataTable)
        dtbtitle.Clear()

        dtbtitle.Columns.Add("NAME", GetType(String))
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        ' The column is named "To", while other code uses "TO"; DataRow lookup falls back to a
        ' case-insensitive match, so both refer to this column.
        dtbtitle.Columns.Add("To", GetType(String))
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))

        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("To").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Adds one row per active condition on gFrmプリント範囲 for items 1 to 20, incrementing intJ for
    ''' each row added. Each row holds the item name with "*" removed, its POSY, its from text and,
    ''' where used, its to text and TOFLAG.
    ''' </summary>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)
        Dim drowTitle As DataRow
        Dim i As Integer

        With gFrmプリント範囲
            For i = 1 To 20
                Select Case i

                    Case 1
                        '店舗区分指定で集品なし、個店以外の場合、または拡張コンボで建物選択の場合
                        If .gudt項目Data(i).mintFlag = 1 Or gintIni処理店舗 <> 99999 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt店舗From.Text            'DataItemコレクション

                            'これは分かんない
                            If gintIni処理店舗 = 99999 Then
                                drowTitle("TO") = gFrmプリント範囲.txt店舗To.Text
                                drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            End If

                            dtbTitle.Rows.Add(drowTitle)
                        End If

                        ' Flags 10 and 11 add a row whose from text is "自由選択" instead of a range.
                        ' Together with the test above, a flag of 10 or 11 and gintIni処理店舗 other
                        ' than 99999 adds two rows for item 1.
                        If .gudt項目Data(i).mintFlag = 10 Or .gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = "自由選択"            'DataItemコレクション
                            drowTitle("TO") = ""
                            drowTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 2
                        '年月指定
                        If gFrmプリント範囲.lbl年月.Visible = True Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt年月From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt年月To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 3
                        '日付範囲指定(売上明細のみ)
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt日付From.Text            'DataItemコレクション

                            ' The to value is copied only while the end-date box is visible;
                            ' otherwise the row keeps "" and TOFLAG 0, and only the from date
                            ' prints.
                            If gFrmプリント範囲.txt日付To.Visible = True Then
                                drowTitle("TO") = gFrmプリント範囲.txt日付To.Text
                                drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            End If

                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 4
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt大分類From.Text
                            drowTitle("TO") = gFrmプリント範囲.txt大分類To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 5
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt分類From.Text
                            drowTitle("TO") = gFrmプリント範囲.txt分類To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 6
                        '店別の時の部門自由選択
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt部門From.Text
                            drowTitle("TO") = gFrmプリント範囲.txt部門To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                        If .gudt項目Data(i).mintFlag = 10 Or .gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = "自由選択"
                            drowTitle("TO") = ""
                            drowTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 7
                        '店別の時の仕入先自由選択
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt仕入先From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt仕入先To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                        If .gudt項目Data(i).mintFlag = 10 Or .gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = "自由選択"
                            drowTitle("TO") = ""
                            drowTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 8
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txtメーカーFrom.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                        If .gudt項目Data(i).mintFlag = 10 Or .gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = "自由選択"
                            drowTitle("TO") = ""
                            drowTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 9
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            ' Each remaining item adds a range row only when its mintFlag is
                            ' exactly 1; other flag values add nothing.
                            drowTitle("FROM") = gFrmプリント範囲.txt商品From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt商品To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 10
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt得意先From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt得意先To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 11
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt担当者From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt担当者To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 12
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txtクラスFrom.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txtクラスTo.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 13
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt委託From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt委託To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 14
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txtレポートFrom.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txtレポートTo.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 15
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txtレジFrom.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txtレジTo.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 16
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt品番From.Text
                            drowTitle("TO") = gFrmプリント範囲.txt品番To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 17
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            drowTitle("TO") = gFrmプリント範囲.txtカラーTo.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 18
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            drowTitle("TO") = gFrmプリント範囲.txtサイズTo.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 19
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt季節From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt季節To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                        If .gudt項目Data(i).mintFlag = 10 Or .gudt項目Data(i).mintFlag = 11 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = "自由選択"            'DataItemコレクション
                            drowTitle("TO") = ""
                            drowTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 20
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt年月日From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt年月日To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 21
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt年月日２From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt年月日２To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 22
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt年月日３From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt年月日３To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                    Case 23
                        If .gudt項目Data(i).mintFlag = 1 Then
                            intJ = intJ + 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(i).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(i).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt年月日４From.Text            'DataItemコレクション
                            drowTitle("TO") = gFrmプリント範囲.txt年月日４To.Text
                            drowTitle("TOFLAG") = .gudt項目Data(i).mintToTxtFlag
                            dtbTitle.Rows.Add(drowTitle)
                        End If

                End Select
            Next
        End With
    End Sub

    ''' <summary>
    ''' Copies sorted condition rows 0 to intmax into the ten header label slots, in order. With
    ''' intmax = -1 the loop does not run, and rows past index 9 have no slot, so they are not
    ''' shown.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)
        With dtbTitle

            ' intmax must not exceed the last row index; the caller passes intJ, which is the row
            ' count minus 1.
            For i As Integer = 0 To intmax
                Dim dr As DataRow = .Rows(i)

                Select Case i
                    Case 0
                        ' TOFLAG 1 reveals the "から" separator label and the to label. With any
                        ' other value only the name and from labels appear, as for single values
                        ' or "自由選択".
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl1Kara.Visible = True
                            lbl1To.Visible = True
                            lbl1To.Text = dr("TO")
                        End If
                        lbl1.Visible = True
                        lbl1From.Visible = True
                        lbl1.Text = dr("NAME")
                        lbl1From.Text = dr("FROM")

                    Case 1
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl2Kara.Visible = True
                            lbl2To.Visible = True
                            lbl2To.Text = dr("TO")
                        End If
                        lbl2.Visible = True
                        lbl2From.Visible = True
                        lbl2.Text = dr("NAME")
                        lbl2From.Text = dr("FROM")

                    Case 2
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl3Kara.Visible = True
                            lbl3To.Visible = True
                            lbl3To.Text = dr("TO")
                        End If
                        lbl3.Visible = True
                        lbl3From.Visible = True
                        lbl3.Text = dr("NAME")
                        lbl3From.Text = dr("FROM")

                    Case 3
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl4Kara.Visible = True
                            lbl4To.Visible = True
                            lbl4To.Text = dr("TO")
                        End If
                        lbl4.Visible = True
                        lbl4From.Visible = True
                        lbl4.Text = dr("NAME")
                        lbl4From.Text = dr("FROM")

                    Case 4
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl5Kara.Visible = True
                            lbl5To.Visible = True
                            lbl5To.Text = dr("TO")
                        End If
                        lbl5.Visible = True
                        lbl5From.Visible = True
                        lbl5.Text = dr("NAME")
                        lbl5From.Text = dr("FROM")

                    Case 5
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl6Kara.Visible = True
                            lbl6To.Visible = True
                            lbl6To.Text = dr("TO")
                        End If
                        lbl6.Visible = True
                        lbl6From.Visible = True
                        lbl6.Text = dr("NAME")
                        lbl6From.Text = dr("FROM")

                    Case 6
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl7Kara.Visible = True
                            lbl7To.Visible = True
                            lbl7To.Text = dr("TO")
                        End If
                        lbl7.Visible = True
                        lbl7From.Visible = True
                        lbl7.Text = dr("NAME")
                        lbl7From.Text = dr("FROM")

                    Case 7
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl8Kara.Visible = True
                            lbl8To.Visible = True
                            lbl8To.Text = dr("TO")
                        End If
                        lbl8.Visible = True
                        lbl8From.Visible = True
                        lbl8.Text = dr("NAME")
                        lbl8From.Text = dr("FROM")


                    ' Slots 9 and 10 follow the same pattern as the first eight; the tenth sorted
                    ' condition is the last one that can be printed.
                    Case 8
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl9Kara.Visible = True
                            lbl9To.Visible = True
                            lbl9To.Text = dr("TO")
                        End If
                        lbl9.Visible = True
                        lbl9From.Visible = True
                        lbl9.Text = dr("NAME")
                        lbl9From.Text = dr("FROM")

                    Case 9
                        If CInt(dr("TOFLAG")) = 1 Then
                            lbl10Kara.Visible = True
                            lbl10To.Visible = True
                            lbl10To.Text = dr("TO")
                        End If
                        lbl10.Visible = True
                        lbl10From.Visible = True
                        lbl10.Text = dr("NAME")
                        lbl10From.Text = dr("FROM")

                End Select
            Next
        End With

    End Sub

#End Region


End Class
