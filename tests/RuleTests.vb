''' <summary>
''' The rules that the program's work rests on: the periods, the base-date split of the fetch, the
''' 品番区分 rows and 品番数, the filters of the aggregation dialog, the report's department totals,
''' message 90.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>gFromToDate(i): S, E, SS, SE, MM.</summary>
    Private Sub subPeriod(ByVal intI As Integer, ByVal ParamArray intExp() As Integer)
        ' Compares the five fields as one array in the order S, E, SS, SE, MM, so a failure shows
        ' every field at once.
        With gFromToDate(intI)
            Assert.Equal(intExp, New Integer() {.intDate_S, .intDate_E, .intDate_SS, .intDate_SE, .intMM})
        End With
    End Sub

    <Fact> Public Sub R01_月の期間_締日20()
        UI(Sub()
               gintType_D = 0
               ' 20310125 with 締日 20 falls in 1/21–2/20, which becomes period 0; SS–SE is the
               ' period before it and MM the month of its end, 203102.
               Priv(MainForm(), "Sub日付範囲取得", 20310125)
           End Sub)
        subPeriod(0, 20310121, 20310220, 20301221, 20310120, 203102)
        subPeriod(1, 20310221, 20310320, 20310121, 20310220, 203103)
        ' Period 7 is seven months on: 8/21–9/20, month 203109.
        subPeriod(7, 20310821, 20310920, 20310721, 20310820, 203109)
    End Sub

    <Fact> Public Sub R02_週の期間_月曜始まり()
        UI(Sub()
               gintType_D = 1
               ' 20310108 is a Wednesday; its week from Monday 1/6 to Sunday 1/12 is period 0,
               ' SS–SE is the week before, and MM stays 0 for weeks.
               Priv(MainForm(), "Sub日付範囲取得", 20310108)
           End Sub)
        subPeriod(0, 20310106, 20310112, 20301230, 20310105, 0)
        ' Seven weeks on: 1/6 + 49 days = 2/24, to 3/2.
        subPeriod(7, 20310224, 20310302, 20310217, 20310223, 0)
    End Sub

    <Fact> Public Sub R03_基準日付_前は仕入_以後は発注()
        subCase901()
        subFetch()
        Assert.Equal(1500D, CDec(Row(901, 1)("UKEI_0")))   ' P0: supply only (its order Z-011 left out)
        ' P1 has only orders (Z-012, Z-013) and no supply, so its column is zero in every row.
        Assert.Equal(0D, gdtbMain.Rows.Cast(Of DataRow)().Sum(Function(r) CDec(r("UKEI_1"))))
        Assert.Equal(5000D, CDec(Row(901, 3)("UKEI_2")))   ' base period: its supply and its orders
        Assert.Equal(4000D, CDec(Row(901, 8)("UKEI_2")))   ' and the orders before it still open (Z-013 finished)
        Assert.Equal(6000D, CDec(Row(901, 1)("UKEI_3")))   ' next: orders open at its end, no supply
        Assert.Equal(8000D, CDec(Row(901, 1)("UKEI_4")))   ' later: every order
        ' Row total: 1,500 + 0 + 0 + 6,000 + 8,000 = 15,500.
        Assert.Equal(15500D, CDec(Row(901, 1)("UKEI_9")))
        ' Z-101 of department 101 is left out because only 901 is ticked.
        Assert.Null(Row(101, 1))
    End Sub

    <Fact> Public Sub R04_品番区分の行と品番数()
        subCase901()
        subFetch()
        ' Eight 品番区分 rows are made for the department although its data falls in only three of
        ' them.
        Assert.Equal(8, gdtbMain.Rows.Count)
        Assert.Equal("韓国ＯＲＧ", Row(901, 1)("HNAME"))      ' GHINKUBN 12 and 15
        ' Distinct 品番: Z-001 and Z-002.
        Assert.Equal(2D, CDec(Row(901, 1)("HIN_0")))
        Assert.Equal("国内ＯＲＧ", Row(901, 3)("HNAME"))      ' 35
        ' Z-004 from supply and Z-014 from orders.
        Assert.Equal(2D, CDec(Row(901, 3)("HIN_2")))
        Assert.Equal("その他", Row(901, 8)("HNAME"))          ' 0
        Assert.Equal(600D, CDec(Row(901, 8)("UKEI_0")))
        Assert.Equal(1D, CDec(Row(901, 8)("HIN_0")))
    End Sub

    <Fact> Public Sub R04_品番数は部門が変われば数え直す()
        subCase901()
        ' Ticking 101 too brings Z-102, in P4 and 区分 1 like Z-017, into the same fetch.
        subDepts(101, 901)
        subFetch()
        Assert.Equal(1D, CDec(Row(901, 1)("HIN_4")))          ' Z-017, right after 101's Z-102 of the same 品番区分
    End Sub

    <Fact> Public Sub R05_集計_範囲()
        ' January 2031 and department 901 leave Z-001, Z-002 and Z-003, listed by 品番 rather than
        ' by date (Z-003 is the earliest); Z-011, also January, is not among them.
        Assert.Equal(New String() {"Z-001", "Z-002", "Z-003"}, Hinbans(Sub(f)
                                                                        f.gPara取得(53).blnGetFlag = True
                                                                        subRange(f, 1, 20310101, 20310131)
                                                                        subRange(f, 6, 901, 901)
                                                                    End Sub))
    End Sub

    <Fact> Public Sub R06_集計_自由選択が空なら行なし()
        Dim fnc = Function(intCd() As Integer) Hinbans(Sub(f)
                                                           f.gPara取得(53).blnGetFlag = True
                                                           subRange(f, 1, 20310101, 20310131)
                                                           f.mblnKisetuFree = True
                                                           f.mintKISETU_Free_MAX = intCd.Length
                                                           f.mudtKISETU_SET = intCd
                                                       End Sub)
        ' 季節 code 1 matches all four January rows, Z-101 included, since no department range is
        ' set here.
        Assert.Equal(4, fnc(New Integer() {1}).Length)
        ' An empty free selection yields no rows rather than all rows.
        Assert.Empty(fnc(New Integer() {}))
    End Sub

    <Fact> Public Sub R07_集計_品番の文字範囲()
        ' No date range here: the text range Z-002 to Z-004 is inclusive at both ends, leaving out
        ' Z-001 and Z-005.
        Assert.Equal(New String() {"Z-002", "Z-003", "Z-004"}, Hinbans(Sub(f)
                                                                        f.gPara取得(53).blnGetFlag = True
                                                                        subRange(f, 6, 901, 901)
                                                                        f.gPara基本(26).blnWhereFlag = True
                                                                        f.gstrHINBANFrom = "Z-002"
                                                                        f.gstrHINBANTo = "Z-004"
                                                                    End Sub))
    End Sub

    <Fact> Public Sub R08_集計_仕入終了日基準()
        Dim fnc = Function(bln As Boolean) Hinbans(Sub(f)
                                                       f.gPara取得(66).blnGetFlag = True
                                                       f.gintH_Type = 0
                                                       subRange(f, 1, 20310321, 20310420)
                                                       f.gblnSIEndDate = bln
                                                   End Sub)
        ' Both orders start within 3/21–4/20; with the flag set, Z-015, whose siend_date 20310410
        ' lies in the range, drops out, and Z-016, which has none, stays.
        Assert.Equal(New String() {"Z-016"}, fnc(True))
        Assert.Equal(New String() {"Z-015", "Z-016"}, fnc(False))
    End Sub

    <Fact> Public Sub R09_帳票_部門計と率()
        subCase901()
        subFetch()
        Dim strText = UI(Function()
                             ' Built and run on the program's thread; the texts of all items on
                             ' all pages are gathered for searching.
                             Dim rpt As New RptSK5034_Out
                             rpt.Run()
                             Return rpt.Document.Pages.SelectMany(Function(p) p.Items).Select(Function(i) i.Text).ToArray()
                         End Function)
        Assert.Contains("2,100", strText)       ' P0: 1,500 + 600
        Assert.Contains("38.10%", strText)      ' 800 / 2,100, not the mean 41.67% of the row rates
        Assert.DoesNotContain("41.67%", strText)
        Assert.Contains("25,100", strText)      ' TTL: 15,500 + 5,000 + 4,600
        Assert.Contains("35.06%", strText)      ' 8,800 / 25,100
    End Sub

    <Fact> Public Sub R10_画面定義の誤り_メッセージ90()
        Dim frmMain = MainForm()
        Dim bytKeep = File.ReadAllBytes(gstrDefFile)
        ' the read closes the main form after the message: cancel that, the later tests need the program
        Dim hnd As FormClosingEventHandler = Sub(s, e) e.Cancel = True
        UI(Sub() AddHandler frmMain.FormClosing, hnd)
        Try
            File.WriteAllText(gstrDefFile, "<broken")
            ' Started with BeginInvoke because the read does not return while its message box is
            ' open.
            Dim ar = Frm.BeginInvoke(New MethodInvoker(Sub() Priv(frmMain, "subXml_画面定義_Read")))
            Dim box = WaitForm(Function(f) f.GetType().Name = "MessageBoxForm")
            ' The message text is taken from a private field of Mono's message box form.
            Dim strText = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box))
            box.Invoke(New MethodInvoker(AddressOf box.Close))
            WaitDone(ar)
            Assert.Equal(Msg(90), strText)
        Finally
            UI(Sub() RemoveHandler frmMain.FormClosing, hnd)
            ' Restored in Finally so the later tests find a valid screen definition.
            File.WriteAllBytes(gstrDefFile, bytKeep)
        End Try
    End Sub
End Class
