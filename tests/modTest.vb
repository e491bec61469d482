''' <summary>
''' Shared setup of the tests: the test rows (department 901, year 2031), the one running program
''' (mFrmSK5034.Main on its own STA thread) and the plumbing to act on its forms from the test thread.
''' </summary>
Public Module modTest
    Public Const gstrCnn As String = "Host=localhost;Port=5432;Database=sk5034;Username=sk5034;Password=sk5034"
    Public ReadOnly gstrIniDir As String = Path.Combine(Application.StartupPath, "INI")
    Public ReadOnly gstrDefFile As String = Path.Combine(gstrIniDir, "SK5034_発注進行表.xml")
    Public ReadOnly gstrSetFile As String = Path.Combine(gstrIniDir, "共通設定.xml")

    ''' <summary>Department 901 (plus a supply row of 101 in P0 and an order of 101 in P4). Periods from 2031/01/05 with 締日 20:
    ''' P0 12/21–1/20, P1 1/21–2/20, P2 2/21–3/20 (holds the base date 2031/03/01), P3 3/21–4/20, P4 4/21–5/20.</summary>
    Private ReadOnly mstrData As String =
        "INSERT INTO mbumon VALUES (1, 901, 'テスト部門', 9, 90);" &
        "INSERT INTO tsiire (tenpo, dbnri, bunri, bumon, siire, maker, hinban, kisetu, hinkubn, sir_date, dkei, ukei) VALUES" &
        " (1,9,90,901,1001,5001,'Z-001',1,15,20310110,400,1000), (1,9,90,901,1001,5001,'Z-002',1,12,20310115,100,500)," &
        " (1,9,90,901,1001,5001,'Z-003',1,0,20310105,300,600), (1,9,90,901,1001,5001,'Z-004',1,35,20310301,800,2000)," &
        " (1,9,90,901,1001,5001,'Z-005',1,15,20310401,100,500), (1,1,10,101,1001,5001,'Z-101',1,15,20310112,100,200);" &
        "INSERT INTO thacyu (tenpo, dbnri, bunri, bumon, siire, maker, hinban, kisetu, hinkubn, tonyu_date, seihin_date, siend_date, dkei, ukei) VALUES" &
        " (1,9,90,901,1001,5001,'Z-011',1,15,20310110,20300101,NULL,2800,7000), (1,9,90,901,1001,5001,'Z-012',1,0,20310201,20300101,NULL,1000,4000)," &
        " (1,9,90,901,1001,5001,'Z-013',1,0,20310205,20300101,20310210,1,9000), (1,9,90,901,1001,5001,'Z-014',1,35,20310301,20300101,NULL,1200,3000)," &
        " (1,9,90,901,1001,5001,'Z-015',1,15,20310401,20300101,20310410,2000,5000), (1,9,90,901,1001,5001,'Z-016',1,15,20310405,20300101,NULL,3000,6000)," &
        " (1,9,90,901,1001,5001,'Z-017',1,15,20310501,20300101,20310505,2000,8000), (1,1,10,101,1001,5001,'Z-102',1,15,20310510,20300101,NULL,100,300);"
    Private Const cstrClean As String = "DELETE FROM tsiire WHERE hinban LIKE 'Z-%'; DELETE FROM thacyu WHERE hinban LIKE 'Z-%'; DELETE FROM mbumon WHERE bumon = 901;"

    Public Sub subSql(ByVal strSql As String)
        Using cnn As New Npgsql.NpgsqlConnection(gstrCnn), cmd As New Npgsql.NpgsqlCommand(strSql, cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A message of table mmsg, as the program reads it.</summary>
    Public Function Msg(ByVal intNo As Integer) As String
        Return UI(Function() If(gobjCommDB.FncGET_MSG(intNo, intNo), gobjCommDB.mstrMsg_1, "?"))
    End Function

    Public ReadOnly Property Frm As Frmプリント範囲
        Get
            Return gFrmプリント範囲
        End Get
    End Property

    ''' <summary>The running main form.</summary>
    Public Function MainForm() As mFrmSK5034
        Return Forms().OfType(Of mFrmSK5034)().First()
    End Function

    Public Function Forms() As Form()
        For intTry As Integer = 1 To 10
            Try
                Return Application.OpenForms.Cast(Of Form)().ToArray()
            Catch ex As InvalidOperationException
            End Try
        Next
        Return New Form() {}
    End Function

    Public Function UI(Of T)(ByVal fnc As Func(Of T)) As T
        Return CType(Frm.Invoke(fnc), T)
    End Function

    Public Sub UI(ByVal sub1 As Action)
        Frm.Invoke(sub1)
    End Sub

    ''' <summary>Calls a private member of obj (on the caller's thread).</summary>
    Public Function Priv(ByVal obj As Object, ByVal strName As String, ByVal ParamArray args() As Object) As Object
        Dim mi = obj.GetType().GetMethod(strName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        Try
            Return mi.Invoke(obj, args)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Presses function key intKey (Shift+Fn = n + 12) through the range form, without waiting.</summary>
    Public Function Press(ByVal intKey As Integer) As IAsyncResult
        Return Frm.BeginInvoke(New MethodInvoker(Sub() Priv(Frm, "subFkey_Exec", intKey)))
    End Function

    Public Sub WaitDone(ByVal ar As IAsyncResult)
        Dim dtEnd = Now.AddSeconds(180)
        While Not ar.IsCompleted AndAlso Now < dtEnd
            Threading.Thread.Sleep(100)
        End While
        Assert.True(ar.IsCompleted, "the action did not end")
        Frm.EndInvoke(ar)
    End Sub

    ''' <summary>Waits for a shown form that matches fnc (a modal window of the program).</summary>
    Public Function WaitForm(ByVal fnc As Func(Of Form, Boolean)) As Form
        Dim dtEnd = Now.AddSeconds(120)
        Do
            Dim frmFound = Forms().FirstOrDefault(Function(f) f.Visible AndAlso fnc(f))
            If frmFound IsNot Nothing Then Return frmFound
            Threading.Thread.Sleep(100)
        Loop While Now < dtEnd
        Throw New TimeoutException("no such window")
    End Function

    ''' <summary>Every control under ctl.</summary>
    Public Function All(ByVal ctl As Control) As IEnumerable(Of Control)
        Return ctl.Controls.Cast(Of Control)().SelectMany(Function(c) (New Control() {c}).Concat(All(c)))
    End Function

    ''' <summary>Fills a Mono file dialog with strFile and clicks its save button; waits for the action.</summary>
    Public Sub subSaveAs(ByVal ar As IAsyncResult, ByVal strFile As String)
        Dim dlg = WaitForm(Function(f) f.GetType().Name = "DialogForm")
        dlg.Invoke(New MethodInvoker(Sub()
                                         All(dlg).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
                                         All(dlg).OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                                     End Sub))
        WaitDone(ar)
    End Sub

    ''' <summary>The dates (yyyy/MM/dd) the fetch uses: 開始日付 and 基準日付.</summary>
    Public Sub subDates(ByVal strStart As String, ByVal strBase As String)
        UI(Sub()
               Frm.txt日付From.Text = strStart
               Frm.txt年月日From.Text = strBase
           End Sub)
    End Sub

    ''' <summary>Ticks only the given departments in the free-selection list (102).</summary>
    Public Sub subDepts(ByVal ParamArray intCd() As Integer)
        UI(Sub()
               For intI As Integer = 0 To Frm.gFrm部門選択.mintBumon_Max - 1
                   Frm.gFrm部門選択.SetItemChecked(intI, intCd.Contains(Frm.gFrm部門選択.mudtBUMON_SET(intI).intCd))
               Next
           End Sub)
    End Sub

    ''' <summary>The standard case: department 901, month periods from 2031/01/05, base date 2031/03/01.</summary>
    Public Sub subCase901()
        subDepts(901)
        subDates("2031/01/05", "2031/03/01")
        UI(Sub()
               Frm.rbn1_1.Checked = True
               Frm.rbn2_1.Checked = True
           End Sub)
    End Sub

    ''' <summary>Runs the program's own fetch (Sub条件把握, Fncデータ取得実行) for the entries on the form.</summary>
    Public Sub subFetch()
        UI(Sub()
               Priv(MainForm(), "Sub条件把握")
               Assert.True(CBool(Priv(MainForm(), "Fncデータ取得実行")))
           End Sub)
    End Sub

    ''' <summary>Runs one query of gFrm集計明細 grouped by 品番 (sums of 売価) after sub1 sets it; the 品番 in order.</summary>
    Public Function Hinbans(ByVal sub1 As Action(Of Frm集計明細)) As String()
        Return UI(Function()
                      With gFrm集計明細
                          .subPara_new()
                          .gPara基本(26).intGroup = 0
                          .gPara明細(3).blnGetFlag = True
                          sub1(gFrm集計明細)
                          .ShowDialog()
                          Return .gudtOutTable_1.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("GHINBAN"))).ToArray()
                      End With
                  End Function)
    End Function

    Public Sub subRange(ByVal f As Frm集計明細, ByVal intNo As Integer, ByVal lngFrom As Long, ByVal lngTo As Long)
        f.gPara基本(intNo).blnWhereFlag = True
        f.gPara基本(intNo).lngFrom = lngFrom
        f.gPara基本(intNo).lngTo = lngTo
    End Sub

    ''' <summary>Reads an XML file of the program (Shift_JIS) as type T.</summary>
    Public Function ReadXml(Of T)(ByVal strFile As String) As T
        Using sr As New StreamReader(strFile, Text.Encoding.GetEncoding("Shift_JIS"))
            Return CType(New Xml.Serialization.XmlSerializer(GetType(T)).Deserialize(sr), T)
        End Using
    End Function

    Public Function Row(ByVal intBumon As Integer, ByVal intKubn As Integer) As DataRow
        Return gdtbMain.Rows.Find(New Object() {intBumon, intKubn})
    End Function

    ''' <summary>The fixture's part: test rows in, settings file in place, the program started once.</summary>
    Public Sub subStart()
        subSql(cstrClean & mstrData)
        Directory.CreateDirectory(gstrIniDir)
        File.Copy(Path.Combine(Path.GetDirectoryName(New Uri(GetType(modTest).Assembly.CodeBase).LocalPath), "INI", "共通設定.xml"), gstrSetFile, True)
        File.Delete(gstrDefFile)
        Dim thd As New Threading.Thread(AddressOf mFrmSK5034.Main)
        thd.SetApartmentState(Threading.ApartmentState.STA)
        thd.IsBackground = True
        thd.Start()
        Dim dtEnd = Now.AddSeconds(60)
        ' touch no global before the range form shows: the module's forms must be created on the program's thread
        While Not Forms().OfType(Of Frmプリント範囲)().Any(Function(f) f.Visible AndAlso f.gFrm店舗選択.mintTenpo_Max > 0)
            If Now > dtEnd Then Throw New TimeoutException("the program did not start")
            Threading.Thread.Sleep(100)
        End While
        ' the lists 部門 (102) and 季節 (105) load on their first focus: raise Got as focus would
        UI(Sub()
               Priv(Frm, "subEntry_Enter", Frm.gFrm部門選択, EventArgs.Empty)
               Priv(Frm, "subEntry_Enter", Frm.gFrm季節選択, EventArgs.Empty)
           End Sub)
    End Sub

    Public Sub subStop()
        subSql(cstrClean)
        Try
            Directory.Delete(gstrIniDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Module

''' <summary>The one running program, shared by every test of the class.</summary>
Public Class ProgramFixture
    Implements IDisposable
    Public Sub New()
        subStart()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        subStop()
    End Sub
End Class

''' <summary>Runs the tests of a class in the order of their names (the F1 test, Z…, last).</summary>
Public Class ByNameOrderer
    Implements Xunit.Sdk.ITestCaseOrderer
    Public Function OrderTestCases(Of TTestCase As Xunit.Abstractions.ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements Xunit.Sdk.ITestCaseOrderer.OrderTestCases
        Return testCases.OrderBy(Function(t) t.TestMethod.Method.Name, StringComparer.Ordinal)
    End Function
End Class
