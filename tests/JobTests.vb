''' <summary>
''' One short test for each thing the program does, all against the one running program (tests run
''' in name order, F1 last).
''' </summary>
<TestCaseOrderer("SK5034.Tests.ByNameOrderer", "SK5034.Tests")>
Partial Public Class ProgramTests
    Implements IClassFixture(Of ProgramFixture)

    <Fact> Public Sub A01_起動_設定を読みDBを開き画面定義を書いて読む()
        ' gstrIniオラクル must match gstrCnn, the database subStart filled with the test rows; 担当者 1
        ' and 締日 20 are what the later period tests rely on.
        Assert.Equal(gstrCnn, gstrIniオラクル)
        Assert.Equal(1L, glngIni担当者)
        Assert.Equal(ConnectionState.Open, gobjCommDB.mcnnMate.State)
        Assert.Equal(20, gint締日)
        ' the fixture deleted the definition: Load wrote the defaults and read them into the items
        Dim xml = ReadXml(Of mFrmSK5034.XmlData)(gstrDefFile)
        ' Xml日付 is a comma list whose second field is the caption given to item 3, kept with its
        ' padding, so the next line trims before comparing.
        Assert.Equal(Split(xml.Xml日付, ",")(1), gudt項目Data(3).mstrName)
        Assert.Equal("開始日付*:", Trim(gudt項目Data(3).mstrName))
        Assert.Equal(10, gudt項目Data(6).mintFlag)
        Assert.Equal("発 注 進 行 表", gHeaderTitle)
    End Sub

    <Fact> Public Sub B05_F5_画面表示()
        subCase901()
        ' Press returns at once, so the report window is found by polling, and its Viewer is read
        ' through UI because it belongs to the program's thread.
        Dim ar = Press(5)
        Dim frmRpt = WaitForm(Function(f) TypeOf f Is mFrmRptPrint)
        Dim doc = UI(Function() All(frmRpt).OfType(Of DataDynamics.ActiveReports.Viewer)().Single().Document)
        ' The report window is modal, so the F5 call completes only after this Close; WaitDone
        ' must come after it.
        frmRpt.Invoke(New MethodInvoker(AddressOf frmRpt.Close))
        WaitDone(ar)
        Assert.Equal(1, gintPrintType)
        Assert.NotEmpty(doc.Pages)
        ' The bookmark text carries the department code and the name the fixture inserted into
        ' mbumon.
        Assert.Contains(doc.Bookmarks, Function(b) b.Text.StartsWith("部門 :901(テスト部門)"))
    End Sub

    <Fact> Public Sub B06_F6_即印字()
        subCase901()
        ' Jobs to the PDF printer land as files under ~/PDF; the files present before F6 are
        ' remembered so that only a new one counts.
        Dim strDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim fnc = Function() If(Directory.Exists(strDir), Directory.GetFiles(strDir), New String() {})
        Dim strBefore = fnc()
        WaitDone(Press(6))
        Assert.Equal(Msg(25), Frm.CntFP.mcntFPstrMsg)
        Dim dtEnd = Now.AddSeconds(60)
        Dim strNew As String() = {}
        ' Polls every half second for up to 60 seconds, since the file can appear after the F6
        ' call has completed.
        While strNew.Length = 0 AndAlso Now < dtEnd
            Threading.Thread.Sleep(500)
            strNew = fnc().Except(strBefore).ToArray()
        End While
        Assert.True(strNew.Length > 0, "no job reached the CUPS PDF printer")
        ' Removes the new files so the folder does not grow with each run.
        Array.ForEach(strNew, AddressOf File.Delete)
    End Sub

    <Fact> Public Sub B07_F7_PDFファイル()
        subCase901()
        Dim strFile = Path.Combine(Path.GetTempPath(), "sk5034_test.pdf")
        ' File.Delete does nothing for a missing file; removing it first means a file found later
        ' was written by this run.
        File.Delete(strFile)
        subSaveAs(Press(7), strFile)
        Assert.Equal(Msg(29), Frm.CntFP.mcntFPstrMsg)
        ' Every PDF file begins with the bytes %PDF.
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(strFile), 0, 4))
        File.Delete(strFile)
    End Sub

    <Fact> Public Sub B08_F8_CSVファイル()
        subCase901()
        Dim strFile = Path.Combine(Path.GetTempPath(), "sk5034_test.csv")
        File.Delete(strFile)
        subSaveAs(Press(8), strFile)
        Assert.Equal(Msg(27), Frm.CntFP.mcntFPstrMsg)
        ' The CSV is Shift_JIS; blank lines are dropped before the rows are counted and indexed.
        Dim strLine = File.ReadAllLines(strFile, Text.Encoding.GetEncoding("Shift_JIS")).Where(Function(s) s <> "").ToArray()
        File.Delete(strFile)
        Assert.Equal("発注進行表(SK5034)", strLine(0))
        ' Three columns per period: its month, first day and last day, so P0 (12/21–1/20) is
        ' labeled 203101 and P1 (1/21–2/20) 203102.
        Assert.StartsWith(",,,,203101,20301221,20310120,203102,20310121,20310220,203103,", strLine(1))
        Assert.StartsWith("部門,部門名称,品番区分,品番区分名称,上代,品番数,原価率,上代,", strLine(2))
        Assert.Equal(4 + 8, strLine.Length)              ' 901 has the rows 0–6 and 8
        ' Per period: 上代, 品番数, rate; P0 is Z-001 and Z-002, 1,000 + 500 = 1,500, two 品番, (400 +
        ' 100) / 1,500 = 33.33%; P3 is Z-016, 3,000 / 6,000 = 50.00%; P4 is Z-017, 2,000 / 8,000 =
        ' 25.00%.
        Assert.Equal("901,テスト部門,1,韓国ＯＲＧ,1500,2,33.33%,0,0,0,0,0,0,6000,1,50.00%,8000,1,25.00%,0,0,0,0,0,0,", strLine(4))
        Assert.Equal(",ＴＴＬ,", strLine.Last())
    End Sub

    <Fact> Public Sub C17_設定_プリンターを保存し読み戻す()
        ' Cleared first so that PDF afterwards can only come from the dialog.
        UI(Sub() gstrPrinterNm = "")
        Dim ar = Press(17)
        Dim dlg = WaitForm(Function(f) TypeOf f Is FrmSK5034_設定)
        dlg.Invoke(New MethodInvoker(Sub()
                                         All(dlg).OfType(Of ComboBox)().Single().SelectedItem = "PDF"
                                         All(dlg).OfType(Of Button)().Single(Function(b) b.Text = "ＯＫ").PerformClick()
                                     End Sub))
        WaitDone(ar)
        Assert.Equal("PDF", gstrPrinterNm)
        UI(Sub()
               gstrPrinterNm = ""
               ' Cleared again and the screen definition re-read, so PDF coming back shows that
               ' the dialog's OK saved it to the file.
               Priv(MainForm(), "subXml_画面定義_Read")
           End Sub)
        Assert.Equal("PDF", gstrPrinterNm)
    End Sub

    <Fact> Public Sub D01_自由選択_部門で行を絞る()
        subCase901()
        subDepts(101, 901)
        subFetch()
        Dim intBumon = gdtbMain.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("BUMON"))).ToArray()
        Assert.Equal(New Integer() {101, 901}, intBumon.Distinct().OrderBy(Function(i) i).ToArray())
        ' Eight 品番区分 rows per department, as R04 shows for 901, for two departments.
        Assert.Equal(16, intBumon.Length)
        ' Z-101, 101's only P0 supply row, 上代 200.
        Assert.Equal(200D, CDec(Row(101, 1)("UKEI_0")))
    End Sub

    <Fact> Public Sub H01_誤り_開始日付が空ならメッセージ17で取得しない()
        subCase901()
        subDates("", "2031/03/01")
        ' Emptied first, so zero rows afterwards shows that F5 fetched nothing.
        UI(Sub() gdtbMain.Clear())
        WaitDone(Press(5))
        Assert.Equal(Msg(17), Frm.CntFP.mcntFPstrMsg)
        Assert.Equal(0, gdtbMain.Rows.Count)
        Assert.DoesNotContain(Forms(), Function(f) TypeOf f Is mFrmRptPrint)
    End Sub

    <Fact> Public Sub H02_中止_取得の途中ならF5は帳票を出さない()
        subCase901()
        ' 中止 on the second query (P1's supply), after P0's supply has been fetched
        Dim intShown = 0
        ' Counts each time the aggregation dialog turns visible, once per query, and cancels
        ' during the second showing.
        Dim hnd As EventHandler = Sub(s, e)
                                      If Not gFrm集計明細.Visible Then Exit Sub
                                      intShown += 1
                                      If intShown = 2 Then Priv(gFrm集計明細, "sub中止")
                                  End Sub
        UI(Sub() AddHandler gFrm集計明細.VisibleChanged, hnd)
        Try
            Dim ar = Press(5)
            Dim dtEnd = Now.AddSeconds(60)
            Dim frmRpt As Form = Nothing
            ' Stops when F5 ends, a visible report window appears, or 60 seconds pass; a report
            ' found is closed so WaitDone cannot hang, and the Null assertion then fails.
            While Not ar.IsCompleted AndAlso frmRpt Is Nothing AndAlso Now < dtEnd
                Threading.Thread.Sleep(100)
                frmRpt = Forms().FirstOrDefault(Function(f) TypeOf f Is mFrmRptPrint AndAlso f.Visible)
            End While
            If frmRpt IsNot Nothing Then frmRpt.Invoke(New MethodInvoker(AddressOf frmRpt.Close))
            WaitDone(ar)
            Assert.Equal(2, intShown)
            Assert.Null(frmRpt)
        Finally
            ' Removed even on failure, so the handler does not stay attached to the shared dialog
            ' for the later tests.
            UI(Sub() RemoveHandler gFrm集計明細.VisibleChanged, hnd)
        End Try
    End Sub

    <Fact> Public Sub Z99_F1_担当者の変更を終了時に保存()
        ' 13 is Shift+F1 (1 + 12), which opens the 担当者 input box.
        Dim ar = Press(13)
        Dim box = WaitForm(Function(f) f.Text = "担当者")
        box.Invoke(New MethodInvoker(Sub()
                                         All(box).OfType(Of TextBox)().Single().Text = "00042"
                                         All(box).OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
                                     End Sub))
        WaitDone(ar)
        Assert.Equal("00042", Frm.CntHP.mcntHP_NAME(8))
        ' F1 ends the program, so this test sorts last and its call is not awaited.
        Press(1)
        ' FormClosed writes the settings file
        Dim dtEnd = Now.AddSeconds(30)
        Dim strTanto As String = ""
        ' Polls for up to 30 seconds; a read that fails while the file is missing or half written
        ' is ignored and retried.
        While strTanto <> "00042" AndAlso Now < dtEnd
            Threading.Thread.Sleep(200)
            Try
                strTanto = ReadXml(Of clsCommDB.Xml初期設定Data)(gstrSetFile).Xml担当者
            Catch ex As Exception
            End Try
        End While
        Assert.Equal("00042", strTanto)
    End Sub
End Class
