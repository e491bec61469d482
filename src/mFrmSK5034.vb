' Runs a purchase-order progress report as a Windows Forms startup form. Load starts the shared
' services and the database connection. Shown sets up the range-entry form, opens it modally and
' handles its events. Screen item, checkbox, radio and report-header definitions come from a
' Shift_JIS XML file under the application folder; the file is written with defaults when it is
' missing, and its lines are parsed into global arrays that the range form receives. A display,
' print, PDF or CSV request validates the inputs and splits the start date into seven monthly or
' weekly periods. Each period's query results, taken through gFrm集計明細, are merged into gdtbMain by
' department and category, and the sorted table then feeds the report form or the CSV writer.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Startup form whose Load and Shown handlers drive the whole run; after the range form's modal
''' dialog returns, it closes itself, which raises FormClosed and ends the program.
''' </summary>
Public Class mFrmSK5034
    ''' <summary>
    ''' True only when Load opened the connection itself; FormClosed closes the connection only in
    ''' that case and leaves an already-open connection it was handed untouched.
    ''' </summary>
    Dim mblnDBOpen As Boolean

	''' <summary>
	''' Relative to gstrAPL_PATH; the same value is also passed to the range form in Shown.
	''' </summary>
	Private mstr画面定義_File As String = "\INI\SK5034_発注進行表.xml"
	''' <summary>
	''' Full path built in subXml_画面定義_Read; subXML_NoFile writes its defaults to this path, so it
	''' must be set before that call.
	''' </summary>
	Private mstrXml画面定義_File As String                      '--- Xml名称

    ''' <summary>
    ''' Used both to read and to write the definition file, so a file saved in another encoding may
    ''' not read back as written.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the definitions last read or defaulted; after parsing, only Xmlプリンター is read from it
    ''' again, in Shown.
    ''' </summary>
    Public mXml画面定義 As New XmlData

	''' <summary>
	''' Serializes the public fields of XmlData as elements named after them. Renaming a field
	''' therefore changes the file format: an existing file would leave the renamed field unset, and
	''' the parsing step would then fail inside the Try of the read routine.
	''' </summary>
	Private serializer As New XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Gate for every output. Each fetch adds to it, and Fncデータ取得実行 finally sets it to the row
    ''' count of gdtbMain, or to 0 on failure. The output cases in gFrmプリント範囲_Out act only when it
    ''' is above zero.
    ''' </summary>
    Private mdecRec_Cnt As Decimal
    ''' <summary>
    ''' Raw command line. It is split on commas into gudtCommandData while the definitions are
    ''' parsed, so Load must set it before reading the XML.
    ''' </summary>
    Private mstrCommand As String
    ''' <summary>
    ''' Id of the last control reported by the Got event; a repeated event for the same id is
    ''' ignored.
    ''' </summary>
    Private mintBakGot_e As Integer
    ''' <summary>
    ''' These three flags record that the department, maker and season free-selection lists have
    ''' been loaded, so each load happens only on the first focus of its field.
    ''' </summary>
    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnKisetuFree_Get As Boolean = False
    ''' <summary>
    ''' Each field holds one comma-separated definition line. The first element is a placeholder
    ''' that is never read, because the parsers start at index 1. Item lines use the column layout
    ''' named in Xml名称. Checkbox and radio lines use a group header followed by eight flag, X, Y and
    ''' label blocks. Report header lines hold thirty labels.
    ''' </summary>
    Public Structure XmlData
        ''' <summary>
        ''' A label row for the item layout only; it is written with the defaults but never parsed.
        ''' </summary>
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        ''' <summary>
        ''' Header lines need at least 31 comma-separated elements because the parser reads indexes
        ''' 1 to 30; the trailing empty fields in the defaults supply them.
        ''' </summary>
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        ''' <summary>
        ''' Stored printer name. When it is not blank it is shown in header slot 11, and it also
        ''' becomes gstrPrinterNm.
        ''' </summary>
        Dim Xmlプリンター As String
    End Structure
    ''' <summary>
    ''' Entry point: runs this form as the main form, so closing it ends the message loop.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New mFrmSK5034)
    End Sub

#Region "Handles インスタンスイベント"
    ''' <summary>
    ''' Writes the current operator, operator level and last CSV folder back into the shared
    ''' settings object before the common shutdown call, so values changed during this run are in
    ''' place when that call runs. An example is a folder picked in subＣＳＶ書出処理. The operator is
    ''' formatted as five digits, so 42 becomes 00042.
    ''' </summary>
    Private Sub mFrmSK5034_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


        ' ---------------------------------------------------------------------------
        '   終了処理
        ' ---------------------------------------------------------------------------
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        gobjCommDB.psb共通終了()

        ' Only a connection that this form opened in Load is closed here.
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing
        ' Under Mono, closing this form from inside the range form's modal loop does not end
        ' Application.Run, so the message loops are ended here.
        Application.Exit()

    End Sub
    ''' <summary>
    ''' Order matters here. Common startup must succeed before the connection is opened. Every
    ''' helper object needs the connection and gobjCommDB before the XML and the system master are
    ''' read. mstrCommand must be set before subXml_画面定義_Read, which splits it. A failed startup or
    ''' connection shows a message and ends the process with End.
    ''' </summary>
    Private Sub mFrmSK5034_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' gstrAPL_PATH is also the base of the definition file path, so it must be set before
        ' subXml_画面定義_Read.
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        If gobjCommDB.pfc共通開始() = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' mcnnMate is a connection held outside this class. If it is already open, it is reused
        ' and mblnDBOpen stays False; otherwise gobjCommDB opens a new connection, which this form
        ' later closes.
        If mcnnMate.State = ConnectionState.Closed Then
            '------------------------------------------------------------------------------------
            '   データベースをオープンする
            '------------------------------------------------------------------------------------
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every helper object and both sub-forms get the same connection object, so all their
        ' queries go through it.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' The helpers also get the same gobjCommDB instance that this form uses.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        '------------------------------------------------------------------------------------
        'サーバー日付の取得       
        '------------------------------------------------------------------------------------
        gobjCommDB.pfcGetSysdate()
        ' The date and time returned by pfcGetSysdate are kept as the start stamp of this run.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time


        '------------------------------------------------------------------------------------
        'ini項目取得
        '------------------------------------------------------------------------------------
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        ' Settings are converted with CInt, CLng and CBool, so an empty or non-numeric value in
        ' the settings file raises an exception during Load.
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintIni複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast

        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast

        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター

        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)
        ' Command returns all arguments as one string. For example, a command line of 2,x later
        ' gives gudtCommandData(1) = "2" and gint処理タイプ = 2 in Shown.
        mstrCommand = Command()
        Call subXml_画面定義_Read()
        ' The system record is cleared and keyed by company before the read, so fncシステム_get fills
        ' index 0 for that company.
        Call gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        Call gobjSystm.fncシステム_get()
        '------------------------------------------------------------------------------------
        '期首取得
        '------------------------------------------------------------------------------------
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        ' 期首 and 締日 from the system record feed the date manager in Sub日付範囲取得, so they must be
        ' read before any fetch.
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        ' Both tables are built only once, here; later runs clear their rows and keep their
        ' columns and primary keys.
        Call subMain_MDataTable_Set()
        Call subSUBDataTable_Set()
    End Sub
    ''' <summary>
    ''' Hands the parsed definitions to the range form, sets its header and function-key bar, and
    ''' then blocks in ShowDialog. Every user action arrives through one of the events wired below.
    ''' When the dialog returns, this form closes, which triggers FormClosed.
    ''' </summary>
    Private Sub mFrmSK5034_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '------------------------------------------------------------------------------------
        '項目定義の初期化
        '------------------------------------------------------------------------------------
        Dim intI As Integer

        With gFrmプリント範囲
            ' Handlers are attached once here; the range form raises these events for its own
            ' display, focus, input, radio, checkbox and key actions.
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_TxtChg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2Chg, AddressOf gFrmプリント範囲_Chk2Chg

            ' The range form receives the same definition file name and the four definition arrays
            ' that subXml_to_項目Data filled.
            .mstr画面定義_File = mstr画面定義_File
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)
            .gudt項目Data = gudt項目Data
            ' The report title is the Memo1 column of definition row 0, with trailing spaces
            ' trimmed.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            ' Both half-width and full-width spaces are removed for the window text, so the
            ' default title 発 注 進 行 表 becomes 発注進行表 after gstrPGMID.
            .Text = gstrPGMID & (Replace(Replace(gHeaderTitle, "　", ""), " ", ""))
            ' ■■■ コントロール初期設定
            .CntHP.mcntHP_Init()                                    ' プロジェクト名設定
            .CntHP.mcntHP_NAME(0) = gHeaderTitle                    ' プロジェクト名
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"                       ' [店舗コード] 設定
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")      ' [店舗コード] 設定
            .CntHP.mcntHP_NAME(5) = "端末番号:"                       ' [端末番号]   設定
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")      ' [端末番号]   設定
            .CntHP.mcntHP_NAME(7) = "担当者:"                         ' [担当者]   設定
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")    ' [担当者]     設定
            ' Slot 11 keeps its initial value unless the definition file names a printer.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()                                    ' ■■■ プロジェクト名表示

            ' ■■■ コントロール初期設定
            .CntFP.mcntFP_Init()                                    ' ファンクションキー名設定

            ' The F_FUNC flags set here are copied into Fkey by the loop below, and several are
            ' overridden afterwards, so the later Fkey assignments decide which keys are active.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(9) = True
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "詳細実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black


            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Copies slots 1 to 24, so mcntFPintF_FUNC must hold at least 25 entries.
            For intI = 1 To 24
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next

            .CntFP.cntsubFP_Disp(1)                                 ' ■■■ ファンクションキー名表示
            .mblnChk_Cancel = False

            ' The operator is shown again with leading zeros, for example 42 as 00042, replacing
            ' the unpadded value set above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()                                    ' ■■■ 担当者表示


            ' Final key states: F3, slot 13 and slot 17 become active even though their F_FUNC
            ' flags were False, and F9 is turned off even though its flag was True.
            ' subFkey_Function applies these states.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(9) = False
            .Fkey(12) = False
            .Fkey(13) = True
            .Fkey(17) = True

            .subFkey_Function()
            ' The first option of radio groups 1 and 2 starts checked. Sub条件把握 reads this as
            ' monthly periods and Rbn2 type 1.
            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtラジオボックス項目Data(2).mblnchkNm1_Chk = True
            ' Sets gint処理タイプ from the command line before the dialog opens.
            Call subCommand_処理()

            ' Blocks until the range form closes; everything the user does happens inside this
            ' call, through the handlers attached above.
            .ShowDialog()
            ' Closing here raises FormClosed, which releases the shared objects and ends the
            ' application.
            Me.Close()

        End With

    End Sub
#End Region

    ''' <summary>
    ''' An empty first argument gives type 0. Otherwise Val reads the leading number, so "3" gives 3
    ''' and a non-numeric value gives 0.
    ''' </summary>
    Private Sub subCommand_処理()

        If gudtCommandData(1).mstrCommand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrCommand))
        End If
    End Sub
#Region "Sub Xml画面定義_Read Xml画面定義_Read"
    ''' <summary>
    ''' Reads the definition file, or writes the defaults when the file is missing, then parses the
    ''' result into the global arrays. Any exception while reading or parsing shows message 90 and
    ''' closes the form; in that path the command line is not parsed.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        If File.Exists(mstrXml画面定義_File) Then
            ' The reader is closed explicitly on both the success path and the failure path.
            Dim sr As New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' Deserialize throws on malformed XML. Parsing errors, such as a non-numeric
                ' field, also reach the Catch, because the parse call is inside the Try.
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()
                Call subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                Me.Close()
            End Try
        Else
            ' The defaults are written to disk first and then parsed exactly like a file that was
            ' read, so the next start reads the same values back.
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub
#End Region

#Region "Sub Xml_NoFile"
    ''' <summary>
    ''' Builds the default definitions and saves them to mstrXml画面定義_File. In an item line, the
    ''' element after Dummy is the label. Then come the flag, key, X and Y position, index, tab
    ''' stop, home, order, note flag, note text, range-to flag, initial from and to, maximum bytes,
    ''' copy flag and two memo texts, in the order sub各項目定義変換処理 reads them.
    ''' </summary>
    Private Sub subXML_NoFile()

        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Title line: only its Memo1 text is used afterwards, as gHeaderTitle.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,発 注 進 行 表                                             ,                  ,"

        ' A flag of 0010 parses to 10. sub集計明細_共通項目作成 treats 10 as a free selection list instead
        ' of From and To boxes; the store, 部門 and 季節 lines here use it.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0010,003,0220,0110,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,開始日付*:     ,0001,001,0220,0175,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000088888888,0000000010,00000000,レポート開始日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0265,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,アイテム*:     ,0010,006,0220,0260,0004,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,アイテムを設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"

        mXml画面定義.Xmlメーカー = "Dummy,ブランド*: ,0000,008,0220,0265,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,ブランドを設定してください。　０－９９９９９９９９９       ,                  ,"


        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　累積構成比(Ａランク)　　　　　累積構成比(Ｂランク)    ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,015,0220,0520,0000,0000,0999,00001,0001,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Element 13 is empty and element 14 is letters. This parses only because row 16 keeps its
        ' initial range as strings. The same letters also serve as the upper bound that counts as
        ' no input.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0315,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"

        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0436,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0486,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0010,021,0220,0310,0005,0001,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"

        mXml画面定義.Xml年月日 = "Dummy,  基準日付*: ,0001,001,0220,0215,0003,0001,0900,00001,0002,年月日                ,000000000,0000000000000,0000099999999,0000000010,00000000,基準日付を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,年月日２*: ,0000,001,0220,0436,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"


        ' Checkbox and radio lines: after Dummy come a flag, the group caption, X, Y, width and
        ' height, then eight blocks of enabled flag, X, Y and label. Each line therefore needs at
        ' least 39 elements.
        mXml画面定義.Xmlチェック1 = "Dummy,0,プリント店舗,220,430,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        ' Radio group 1 offers 月単位 and 週単位; Sub条件把握 reads rbn1_1 to choose monthly or weekly
        ' periods.
        mXml画面定義.Xmlラジオ1 = "　Dummy,1,対象期間　　,220,370,590,062,1,152,024,月単位  　,1,388,024,週単位  　,0,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"
        ' Radio group 2 offers 投入予定日 and 製品上がり; Sub条件把握 reads rbn2_1 to set gintType_S for the
        ' order queries.
        mXml画面定義.Xmlラジオ2 = "　Dummy,1,発注対象　  ,220,440,590,062,1,152,024,投入予定日,1,388,024,製品上がり,0,040,120,月　次  ,0,040,160,４半期  ,0,040,200,年　次  ,0,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,0,040,055,売上額  ,0,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"

        ' Each report header line supplies thirty labels to one row of gudt帳票ヘッダー項目Data.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,縦ランク,横ランク,品番,品番名称,ブランド,仕入数量,仕入金額,売上数量,売上金額,粗利益率,粗利益額,在庫数量,在庫金額,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,ｱｲﾃﾑ,ｱｲﾃﾑ名称,ﾌﾞﾗﾝﾄﾞ,ﾌﾞﾗﾝﾄﾞ名称,分類小計,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves the printer slot of the header unchanged in Shown.
        mXml画面定義.Xmlプリンター = ""


        ' Overwrites any existing file and writes in Shift_JIS, the same encoding used to read it.
        Dim sr As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(sr, mXml画面定義)
        sr.Close()
    End Sub
#End Region

#Region "Sub Xml_to_項目Data Xml項目_to_項目Data"
    ''' <summary>
    ''' Maps the XML fields to array rows in a fixed order. Item definitions go to gudt項目Data rows 0
    ''' to 23, checkboxes to rows 1 and 2, radio groups to rows 1 to 3 and report headers to rows 1
    ''' to 4; then come the printer name and the command line. Other code addresses items by these
    ''' row numbers, for example row 6 for the department and row 16 for the item number, so
    ''' reordering these calls changes which screen field each row drives.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strData() As String

        gudt項目Data(0).mintHome = 14
        '-------------------------------------
        '   一行目：タイトル部，有り無し無し
        '-------------------------------------
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        '-------------------------------------
        '   二行目：店舗コード
        '-------------------------------------
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)

        '-------------------------------------
        '   三行目：年月
        '-------------------------------------
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)

        '-------------------------------------
        '   四行目：開始日付
        '-------------------------------------
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)


        '-------------------------------------
        '   五行目：大分類
        '-------------------------------------
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)

        '-------------------------------------
        '   六行目：分類
        '-------------------------------------
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)

        '-------------------------------------
        '   七行目：部門
        '-------------------------------------
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)

        '-------------------------------------
        '   八行目：仕入先
        '-------------------------------------
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)

        '-------------------------------------
        '   九行目：メーカー
        '-------------------------------------
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)

        '-------------------------------------
        '   十行目：商品
        '-------------------------------------
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)

        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)

        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)

        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)

        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)

        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)

        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)

        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)

        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)

        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)

        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)

        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)

        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)

        '-------------------------------------
        '   チェックボックス定義設定
        '-------------------------------------
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        '-------------------------------------
        '   ラジオボックス定義設定
        '-------------------------------------
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)
        '-------------------------------------
        '   帳票ヘッダー項目定義変換処理
        '-------------------------------------
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Splitting an empty command line gives one empty element, so gudtCommandData(1) becomes
        ' empty and gint処理タイプ later becomes 0.
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)
    End Sub
#End Region

#Region "チェックボック定義変換  Sub チェックボック定義変換処理(ByVal strData() As String, ByVal intI As Integer)"
    ''' <summary>
    ''' Index 0 is skipped. CInt and CBool throw when a field is not numeric; for flags, "0" reads
    ''' as False and "1" as True. Labels are trimmed, but the group caption is not.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        gudtチェックボックス項目Data(intI).mintFlag = CInt(strData(1))
        gudtチェックボックス項目Data(intI).mstrGbxNm = strData(2)
        gudtチェックボックス項目Data(intI).mintLocationX = CInt(strData(3))
        gudtチェックボックス項目Data(intI).mintLocationY = CInt(strData(4))
        gudtチェックボックス項目Data(intI).mintSizeWidth = CInt(strData(5))
        gudtチェックボックス項目Data(intI).mintSizeHeight = CInt(strData(6))

        gudtチェックボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))
        gudtチェックボックス項目Data(intI).mintchkNm1_X = CInt(strData(8))
        gudtチェックボックス項目Data(intI).mintchkNm1_Y = CInt(strData(9))
        gudtチェックボックス項目Data(intI).mstrchkNm1 = strData(10).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))
        gudtチェックボックス項目Data(intI).mintchkNm2_X = CInt(strData(12))
        gudtチェックボックス項目Data(intI).mintchkNm2_Y = CInt(strData(13))
        gudtチェックボックス項目Data(intI).mstrchkNm2 = strData(14).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))
        gudtチェックボックス項目Data(intI).mintchkNm3_X = CInt(strData(16))
        gudtチェックボックス項目Data(intI).mintchkNm3_Y = CInt(strData(17))
        gudtチェックボックス項目Data(intI).mstrchkNm3 = strData(18).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))
        gudtチェックボックス項目Data(intI).mintchkNm4_X = CInt(strData(20))
        gudtチェックボックス項目Data(intI).mintchkNm4_Y = CInt(strData(21))
        gudtチェックボックス項目Data(intI).mstrchkNm4 = strData(22).Trim

        gudtチェックボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))
        gudtチェックボックス項目Data(intI).mintchkNm5_X = CInt(strData(24))
        gudtチェックボックス項目Data(intI).mintchkNm5_Y = CInt(strData(25))
        gudtチェックボックス項目Data(intI).mstrchkNm5 = strData(26).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))
        gudtチェックボックス項目Data(intI).mintchkNm6_X = CInt(strData(28))
        gudtチェックボックス項目Data(intI).mintchkNm6_Y = CInt(strData(29))
        gudtチェックボックス項目Data(intI).mstrchkNm6 = strData(30).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))
        gudtチェックボックス項目Data(intI).mintchkNm7_X = CInt(strData(32))
        gudtチェックボックス項目Data(intI).mintchkNm7_Y = CInt(strData(33))
        gudtチェックボックス項目Data(intI).mstrchkNm7 = strData(34).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))
        gudtチェックボックス項目Data(intI).mintchkNm8_X = CInt(strData(36))
        gudtチェックボックス項目Data(intI).mintchkNm8_Y = CInt(strData(37))
        gudtチェックボックス項目Data(intI).mstrchkNm8 = strData(38).Trim

    End Sub
#End Region
#Region "Sub ラジオボックス定義変換  Sub ラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)"
    ''' <summary>
    ''' Same layout and conversions as the checkbox parser, writing to gudtラジオボックス項目Data; a line
    ''' with fewer than 39 elements raises IndexOutOfRangeException.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        gudtラジオボックス項目Data(intI).mintFlag = CInt(strData(1))
        gudtラジオボックス項目Data(intI).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(intI).mintLocationX = CInt(strData(3))
        gudtラジオボックス項目Data(intI).mintLocationY = CInt(strData(4))
        gudtラジオボックス項目Data(intI).mintSizeWidth = CInt(strData(5))
        gudtラジオボックス項目Data(intI).mintSizeHeight = CInt(strData(6))

        gudtラジオボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))
        gudtラジオボックス項目Data(intI).mintchkNm1_X = CInt(strData(8))
        gudtラジオボックス項目Data(intI).mintchkNm1_Y = CInt(strData(9))
        gudtラジオボックス項目Data(intI).mstrchkNm1 = strData(10).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(intI).mintchkNm2_X = CInt(strData(12))
        gudtラジオボックス項目Data(intI).mintchkNm2_Y = CInt(strData(13))
        gudtラジオボックス項目Data(intI).mstrchkNm2 = strData(14).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(intI).mintchkNm3_X = CInt(strData(16))
        gudtラジオボックス項目Data(intI).mintchkNm3_Y = CInt(strData(17))
        gudtラジオボックス項目Data(intI).mstrchkNm3 = strData(18).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(intI).mintchkNm4_X = CInt(strData(20))
        gudtラジオボックス項目Data(intI).mintchkNm4_Y = CInt(strData(21))
        gudtラジオボックス項目Data(intI).mstrchkNm4 = strData(22).Trim

        gudtラジオボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(intI).mintchkNm5_X = CInt(strData(24))
        gudtラジオボックス項目Data(intI).mintchkNm5_Y = CInt(strData(25))
        gudtラジオボックス項目Data(intI).mstrchkNm5 = strData(26).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))
        gudtラジオボックス項目Data(intI).mintchkNm6_X = CInt(strData(28))
        gudtラジオボックス項目Data(intI).mintchkNm6_Y = CInt(strData(29))
        gudtラジオボックス項目Data(intI).mstrchkNm6 = strData(30).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))
        gudtラジオボックス項目Data(intI).mintchkNm7_X = CInt(strData(32))
        gudtラジオボックス項目Data(intI).mintchkNm7_Y = CInt(strData(33))
        gudtラジオボックス項目Data(intI).mstrchkNm7 = strData(34).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))
        gudtラジオボックス項目Data(intI).mintchkNm8_X = CInt(strData(36))
        gudtラジオボックス項目Data(intI).mintchkNm8_Y = CInt(strData(37))
        gudtラジオボックス項目Data(intI).mstrchkNm8 = strData(38).Trim

    End Sub
#End Region

#Region "項目定義変換Sub 項目定義変換処理(ByVal strData() As String, intI As Integer)"
    ''' <summary>
    ''' Converts one item line into gudt項目Data(intI) by column position. Numeric columns go through
    ''' CInt or CLng, so leading zeros are accepted: 0010 becomes 10.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        gudt項目Data(intI).mstrName = strData(1)
        gudt項目Data(intI).mintFlag = CInt(strData(2))
        gudt項目Data(intI).mintKey = CInt(strData(3))
        gudt項目Data(intI).mintPosX = CInt(strData(4))
        gudt項目Data(intI).mintPosY = CInt(strData(5))
        gudt項目Data(intI).mintIndex = CInt(strData(6))
        gudt項目Data(intI).mintTabStop = CInt(strData(7))
        gudt項目Data(intI).mintHome = CInt(strData(8))
        gudt項目Data(intI).mintOrder = CInt(strData(9))
        gudt項目Data(intI).mintNoteFlag = CInt(strData(10))
        gudt項目Data(intI).mstrNoteContents = strData(11)
        ' The range-to flag is kept only for flag 1. Any other flag, including 10 for a free list,
        ' forces 0, and sub集計明細_共通項目作成 then uses the From value for both ends.
        If gudt項目Data(intI).mintFlag = 1 Then
            gudt項目Data(intI).mintToTxtFlag = CInt(strData(12))
        Else
            gudt項目Data(intI).mintToTxtFlag = 0
        End If
        ' Row 16 holds item numbers, which are text, so its initial bounds stay strings. Every
        ' other row parses its bounds as Long and fails on an empty value or letters.
        If intI = 16 Then
            gudt項目Data(intI).mstrInitFrom = strData(13)
            ' Only the upper bound is trimmed; the lower bound keeps its padding.
            gudt項目Data(intI).mstrInitTo = strData(14).Trim
        Else
            gudt項目Data(intI).mlngInitFrom = CLng(strData(13))
            gudt項目Data(intI).mlngInitTo = CLng(strData(14))
        End If
        gudt項目Data(intI).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intI).mintCopyFlag = CInt(strData(16))
        gudt項目Data(intI).mstrMemo1 = strData(17)
        gudt項目Data(intI).mstrMemo2 = strData(18)

    End Sub
#End Region

#Region "項目定義変換Sub 処理(ByVal str() As String)"
    ''' <summary>
    ''' Copies the first five command-line values into gudtCommandData(1) to (5). Extra values are
    ''' ignored, and missing ones leave the earlier contents untouched.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next

    End Sub
#End Region

#Region " Sub 帳票ヘッダー項目定義変換処理"
    ''' <summary>
    ''' Copies labels 1 to 30 without trimming, so padding in the file reaches the report headers.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm10 = strData(10)

        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm30 = strData(30)

    End Sub
#End Region

#Region "Sub gFrmプリント範囲_TxtIn"
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

    End Sub

#End Region
#Region "Sub gFrmプリント範囲_ShownGo"
    ''' <summary>
    ''' Runs when the range form is shown. It restores the header title and puts today's date in the
    ''' base-date box; Fncデータ取得実行 later reads that box as the cut-off between purchase periods and
    ''' order periods.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()

            ' Today's date in yyyy/MM/dd form; the fetch strips the slashes to get an eight-digit
            ' integer.
            .txt年月日From.Text = Format(Now(), "yyyy/MM/dd")
            .txt店舗From.Focus()

        End With
    End Sub

#End Region
#Region "Sub gFrmプリント範囲_Disp_New_Go()"
    ''' <summary>
    ''' Chooses where input starts after a reset. With gintIni処理店舗 = 99999, any store may be chosen:
    ''' a store field with flag 1 gets focus, otherwise the free store list is prepared. With a
    ''' fixed store, the store is not entered and focus goes to the start date.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gFrmプリント範囲
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()
                    .Sub店舗自由選択()
                End If
            Else
                .txt日付From.Focus()

            End If
        End With
    End Sub
#End Region

#Region "Sub gFrmプリント範囲_TxtChg"
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲

        End With
    End Sub

#End Region

#Region "Sub gFrmプリント範囲_Lost"
    ''' <summary>
    ''' Clears the cancel flag after every focus loss, so a cancel set while leaving one field does
    ''' not carry into the next field.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        If gFrmプリント範囲 Is Nothing Then Exit Sub


        With gFrmプリント範囲
            If Not .mblnChk_Cancel Then
                '処理なし
            End If
            .mblnChk_Cancel = False

        End With
    End Sub

#End Region

#Region "Sub gFrmプリント範囲_Rbn1Chg"
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

#End Region

#Region "Sub gFrmプリント範囲_Rbn2Chg"
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

#End Region

#Region "Sub gFrmプリント範囲_Rbn3Chg"
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

#End Region
#Region "Sub gFrmプリント範囲_Chk1Chg"
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

#End Region

#Region "Sub gFrmプリント範囲_Chk2Chg"
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select

    End Sub

#End Region
#Region "Sub gFrmプリント範囲_Got(e)"
    ''' <summary>
    ''' Loads the department, maker and season free-selection lists lazily, the first time their
    ''' fields (ids 102, 104 and 105) receive focus. The id check skips repeated events for the
    ''' field that already has focus. The three flags make each load happen once for the life of
    ''' this form.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        If mintBakGot_e <> e Then
            mintBakGot_e = e
            With gFrmプリント範囲

                Select Case e
                    Case 102
                        If mblnBumonFree_Get = False Then
                            .Sub部門自由選択()
                            mblnBumonFree_Get = True
                        End If
                    Case 104
                        If mblnMakerFree_Get = False Then
                            .Subメーカー自由選択()
                            mblnMakerFree_Get = True
                        End If
                    Case 105
                        If mblnKisetuFree_Get = False Then
                            .Sub季節自由選択()
                            mblnKisetuFree_Get = True
                        End If
                End Select

            End With
        End If

        Exit Sub

    End Sub
#End Region
    ''' <summary>
    ''' Shows message 26, puts the save-dialog details into gobjCommDB and lets pfcCSV_Write_Main
    ''' choose the file. On status 0 it writes the heading lines and then the data rows. Status 1
    ''' maps to message 21, status 2 to message 22 and any other value to message 20; nothing is
    ''' written in those cases.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        Dim intWRITE_STATUS As Integer

        '-----------------------------------------------------------------------
        '   ＣＳＶ書込み確認メッセージ
        '-----------------------------------------------------------------------
        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '-----------------------------------------------------------------------
        '   ＣＳＶ書込みファイル情報設定
        '-----------------------------------------------------------------------
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        'ini項目取得
        If gintIniCSV_WRITE_Last = 1 Then
            ' With the last-used option set to 1, the dialog starts in the folder of the previous
            ' export. That folder is updated below after a successful write and saved on exit.
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        ' The default file name is the title without spaces, an underscore and the program id,
        ' with a .csv extension.
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        '-----------------------------------------------------------------------
        '   ＣＳＶ書込みファイル名取得
        '-----------------------------------------------------------------------
        gobjCommDB.pfcCSV_Write_Main()
        ' The status is read from gobjCommDB after the call, not returned by it.
        intWRITE_STATUS = gobjCommDB.mintCSV_Write_Status

        '-----------------------------------------------------------------------
        '   ＣＳＶファイル作成の成否チェック
        '-----------------------------------------------------------------------
        Select Case intWRITE_STATUS
            ' The header and item writes stop at the first failure; the success message and the
            ' remembered folder change only when both succeed.
            Case 0
                '------------------------------------------------------------------------
                '   ＣＳＶヘッダー項目書込み
                '------------------------------------------------------------------------
                If fncCSV_Write_Head() = True Then
                    '------------------------------------------------------------------------
                    '   ＣＳＶ項目書込み
                    '------------------------------------------------------------------------
                    If fncCSV_Write_Item() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' ini項目書込み
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

                    End If

                End If

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End Select

    End Sub
    ''' <summary>
    ''' Writes the title line, which is the spaceless title followed by gstrPGMID in parentheses,
    ''' and then the two heading rows through fncCSV_Write_Title. This first call passes False as
    ''' its second argument; every later write in this form passes True.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean

        Dim strCSV_DATA As String

        strCSV_DATA = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strCSV_DATA) = True Then
            If fncCSV_Write_Title() = True Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If

    End Function

    ''' <summary>
    ''' Builds two heading rows that line up with the data rows. Four blank cells cover the
    ''' department and category columns, then each period takes three cells. The first row holds
    ''' each period's year-month, start date and end date as eight digits. The second row repeats
    ''' 上代, 品番数 and 原価率 for each of the seven periods. If the first row fails, the second is
    ''' skipped.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim intI As Integer
        Dim strCSV_DATA As String

        strCSV_DATA = ""
        strCSV_DATA = strCSV_DATA & ",,,,"
        For intI = 0 To 6
            ' gintType_D comes from Sub条件把握. With 0 (monthly), intMM holds the year-month from the
            ' date manager; with 1 (weekly), this cell stays empty.
            If gintType_D = 0 Then
                strCSV_DATA = strCSV_DATA & Format(gFromToDate(intI).intMM, "0000")
            End If
            strCSV_DATA = strCSV_DATA & ","
            strCSV_DATA = strCSV_DATA & Format(gFromToDate(intI).intDate_S, "00000000") & ","
            strCSV_DATA = strCSV_DATA & Format(gFromToDate(intI).intDate_E, "00000000") & ","
        Next intI

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strCSV_DATA) = True Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If
        If fncCSV_Write_Title = True Then
            strCSV_DATA = ""
            strCSV_DATA = strCSV_DATA & "部門,部門名称,品番区分,品番区分名称,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            strCSV_DATA = strCSV_DATA & "上代,品番数,原価率,"
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strCSV_DATA) = True Then
                fncCSV_Write_Title = True
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                fncCSV_Write_Title = False
            End If

        End If

    End Function

#Region "Function fncCSV_Write_Item() As Boolean"
    '------------------------------------------------------------------------------
    '   SHEET「商品別」対象データ出力
    '------------------------------------------------------------------------------
    Private Function fncCSV_Write_Item() As Boolean

        ' Writes one CSV row per gdtbMain row, in the current sorted order. Each row holds the
        ' department, its name, the category and its name, then for each period the retail total,
        ' the item count and the cost ratio. The totals row is written after all data rows, and
        ' any failed write returns False at once.
        Dim intLOOP_CNT As Integer          ' ループ数
        Dim intI As Integer                 ' Index:I

        Dim dtrows As DataRow
        Dim strCSV_DATA As String
        Dim decUKEI As Decimal
        Dim decDKEI As Decimal

        With gFrmプリント範囲
            ' ■■■ 開始行数（Max）
            intLOOP_CNT = gdtbMain.Rows.Count

            ' ■■■ Index:I ＝ 行数
            intI = 0

            ' ■■■ 処理行数（Max）
            gFrmプリント範囲.CntFP.mcntFPintPbar(0) = intLOOP_CNT - 1

            ' ■■■ 開始行
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0

            ' Starts as True and stays True unless a write fails, so an empty gdtbMain still
            ' reports success and writes only the totals row.
            fncCSV_Write_Item = True

            ' Only periods 0 to 6 are written, so the _9 totals are not in the CSV.
            ' The progress bar maximum is the row count minus 1 because the index starts at 0.
            For intI = 0 To (intLOOP_CNT - 1)

                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intI
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

                dtrows = gdtbMain.Rows(intI)
                strCSV_DATA = ""

                ' Department and category are written without padding, for example 7 as 7.
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("BUMON")), "#0") & ","
                strCSV_DATA = strCSV_DATA & CStr(dtrows("BNAME")) & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HINKUBN")), "#0") & ","
                strCSV_DATA = strCSV_DATA & CStr(dtrows("HNAME")) & ","

                ' Period 0 columns; the same three-column pattern repeats below for periods 1 to
                ' 6.
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_0")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_0")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_0"))
                decDKEI = CDec(dtrows("DKEI_0"))
                ' The cost ratio is DKEI over UKEI as a percentage with two decimals: DKEI 4,500
                ' over UKEI 10,000 gives 45.00%. A zero UKEI writes 0 instead of dividing.
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_1")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_1")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_1"))
                decDKEI = CDec(dtrows("DKEI_1"))
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_2")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_2")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_2"))
                decDKEI = CDec(dtrows("DKEI_2"))
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_3")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_3")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_3"))
                decDKEI = CDec(dtrows("DKEI_3"))
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_4")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_4")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_4"))
                decDKEI = CDec(dtrows("DKEI_4"))
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_5")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_5")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_5"))
                decDKEI = CDec(dtrows("DKEI_5"))
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("UKEI_6")), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CInt(dtrows("HIN_6")), "#0") & ","

                decUKEI = CDec(dtrows("UKEI_6"))
                decDKEI = CDec(dtrows("DKEI_6"))
                If decUKEI = 0 Then
                    strCSV_DATA = strCSV_DATA + "0,"
                Else
                    strCSV_DATA = strCSV_DATA & Format(decDKEI / decUKEI, "#0.00%") & ","
                End If


                ' Each row is written on its own. A failure shows message 20 inside FncCSV_Write
                ' and stops the export.
                If FncCSV_Write(strCSV_DATA) = False Then
                    Return False
                End If

            Next intI

        End With

        ' Reached only after every data row has been written.
        If FncCSV_Total_Write() = False Then
            Return False
        End If
    End Function

#End Region
    ''' <summary>
    ''' Writes one closing row whose first cell is empty and whose second cell is ＴＴＬ, and returns
    ''' False if that write fails.
    ''' </summary>
    Private Function FncCSV_Total_Write() As Boolean
        '------------------------------
        '   ＣＳＶトータル書込み
        '------------------------------
        '-------------------------------------------------------------------
        '   分類トータル書込み
        '-------------------------------------------------------------------

        Dim strCSV_DATA As String

        FncCSV_Total_Write = True


        strCSV_DATA = ""

        strCSV_DATA = strCSV_DATA & ","
        strCSV_DATA = strCSV_DATA & "ＴＴＬ,"

        If FncCSV_Write(strCSV_DATA) = False Then
            FncCSV_Total_Write = False
        End If

    End Function

#Region "Function FncCSV_Write(strData As String) As Boolean "
    '------------------------------------------------------------------------------
    '  データファイル書込み
    '------------------------------------------------------------------------------
    Private Function FncCSV_Write(ByVal strData As String) As Boolean

        ' Common single-line writer: appends strData through pfcCSV_Write_Item with True; on
        ' failure it shows message 20 and returns False.
        FncCSV_Write = True

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = False Then
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            FncCSV_Write = False
        End If


    End Function

#End Region
    ''' <summary>
    ''' The per-category count is reset for each source table, but intHinkubn_Back and intBumon_Back
    ''' carry over from the previous call.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intType As Integer, intYoko As Integer)
        Dim intI As Integer
        Dim intRowMAX As Integer
        With gFrm集計明細
            ' Type 1 merges the purchase rows of gFrm集計明細.gudtOutTable_1 directly; type 2 merges
            ' the staged rows of gdtbSUB. intYoko is the period column, 0 to 6, that receives the
            ' figures; any other type does nothing.
            Select Case intType
                Case 1
                    intHinban_Count = 0
                    intRowMAX = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intRowMAX - 1
                        Call subRowData_Syori(intYoko, .gudtOutTable_1.Rows(intI))
                    Next
                Case 2
                    intHinban_Count = 0
                    intRowMAX = gdtbSUB.Rows.Count
                    For intI = 0 To intRowMAX - 1
                        Call subRowData_Syori(intYoko, gdtbSUB.Rows(intI))
                    Next

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Adds one source row into the gdtbMain row for its department and derived category, creating
    ''' that row when Sub基本テーブル作成 did not. Both the period column and total column 9 are updated.
    ''' Example: rows 10/31/A and then 10/35/B in period 2 both map to category 3, so HIN_2 of row
    ''' (10, 3) ends at 2 and UKEI_2 holds their summed UKEI.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intYoko As Integer, ByVal dROW As DataRow)
        Dim intNO() As Object
        Dim DrBumon_FIND As DataRow
        ' Two-element key in primary-key order, department then category, as Rows.Find requires.
        ReDim intNO(1)
        gItemData.intBumon = CInt(dROW("GBUMON"))
        If CInt(dROW("GHINKUBN")) = 0 Then
            gItemData.intHinkubn = 8
        Else
            ' GHINKUBN is cut to its tens digit by integer division: 15 gives 1, 35 gives 3. Zero
            ' is mapped to 8 so it lands in the その他 row. A result other than 0 to 6 or 8 has no
            ' pre-built row and is added by subMain_Insert.
            gItemData.intHinkubn = CInt(dROW("GHINKUBN")) \ 10
        End If
        ' The count restarts when the category or the department differs from the previous row's, so
        ' rows must arrive sorted by department and category for HIN_n to count one department and category.
        If gItemData.intHinkubn = intHinkubn_Back And gItemData.intBumon = intBumon_Back Then
        Else
            intHinban_Count = 0
        End If
        intHinban_Count = intHinban_Count + 1
        intHinban_CountT = intHinban_CountT + 1
        intNO(0) = gItemData.intBumon
        intNO(1) = gItemData.intHinkubn
        ' Find works because subMain_MDataTable_Set set a primary key on gdtbMain, and the sorted
        ' copy made with Clone keeps that key.
        DrBumon_FIND = gdtbMain.Rows.Find(intNO)
        If DrBumon_FIND Is Nothing Then
            ' subMain_Insert updates both the period column and the total column itself, so both
            ' branches leave the row in the same state.
            subMain_Insert(intYoko, dROW)
        Else
            subMain_Update(intYoko, DrBumon_FIND, dROW)
            subMain_Update(9, DrBumon_FIND, dROW)
        End If
        ' Kept for the next row's comparison, including across calls.
        intHinkubn_Back = gItemData.intHinkubn
        intBumon_Back = gItemData.intBumon

    End Sub
    ''' <summary>
    ''' Creates a gdtbMain row for a department and category pair that has no pre-built row. It
    ''' takes the department name from the master when the department is found, and names categories
    ''' 0 to 6 and 8; any other category keeps an empty name from the column default. The row is
    ''' filled before Rows.Add, so it enters the table complete.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intYoko As Integer, ByVal dRow As DataRow)


        Dim drInsert As DataRow
        drInsert = gdtbMain.NewRow()
        drInsert("BUMON") = gItemData.intBumon
        drInsert("HINKUBN") = gItemData.intHinkubn
        gobjBumon.mintKaisya = gintIni会社
        gobjBumon.mintCd = gItemData.intBumon
        ' BNAME stays at its empty default when the department lookup fails.
        If gobjBumon.fncBumon_Check = True Then
            drInsert("BNAME") = gobjBumon.mstrBumon_Name
        End If
        Select Case gItemData.intHinkubn
            Case 0
                drInsert("HNAME") = "中国ＯＲＧ"
            Case 1
                drInsert("HNAME") = "韓国ＯＲＧ"
            Case 2
                drInsert("HNAME") = "ＱＯＥＭ"
            Case 3
                drInsert("HNAME") = "国内ＯＲＧ"
            Case 4
                drInsert("HNAME") = "ＯＥＭ"
            Case 5
                drInsert("HNAME") = "Ｖ／ＢＡＹ"
            Case 6
                drInsert("HNAME") = "Ｕ／ＢＡＹ"
            Case 8
                drInsert("HNAME") = "その他"
        End Select
        subMain_Update(intYoko, drInsert, dRow)
        subMain_Update(9, drInsert, dRow)
        gdtbMain.Rows.Add(drInsert)
    End Sub
    ''' <summary>
    ''' Adds the source row's SIRALL_UKEI and SIRALL_DKEI to the period columns chosen by intYoko.
    ''' HIN_n is set to the current running count rather than added to, so the last row of a run
    ''' leaves the length of that run. intYoko 9 updates the row totals, and values other than 0 to
    ''' 6 and 9 change nothing. Example: UKEI_3 at 5,000 plus a row of 1,200 becomes 6,200.
    ''' </summary>
    Private Sub subMain_Update(ByVal intYoko As Integer, ByVal rowFind As System.Data.DataRow, ByVal dRow As DataRow)

        Dim decDKEI As Decimal
        Dim decUKEI As Decimal
        ' Only the SIRALL columns are read, so purchase rows and staged gdtbSUB rows must both
        ' carry them.
        decDKEI = CDec(dRow("SIRALL_DKEI"))
        decUKEI = CDec(dRow("SIRALL_UKEI"))
        Select Case intYoko
            Case 0
                rowFind("UKEI_0") = CDec(rowFind("UKEI_0")) + decUKEI
                rowFind("DKEI_0") = CDec(rowFind("DKEI_0")) + decDKEI
                rowFind("HIN_0") = intHinban_Count
            Case 1
                rowFind("UKEI_1") = CDec(rowFind("UKEI_1")) + decUKEI
                rowFind("DKEI_1") = CDec(rowFind("DKEI_1")) + decDKEI
                rowFind("HIN_1") = intHinban_Count
            Case 2
                rowFind("UKEI_2") = CDec(rowFind("UKEI_2")) + decUKEI
                rowFind("DKEI_2") = CDec(rowFind("DKEI_2")) + decDKEI
                rowFind("HIN_2") = intHinban_Count
            Case 3
                rowFind("UKEI_3") = CDec(rowFind("UKEI_3")) + decUKEI
                rowFind("DKEI_3") = CDec(rowFind("DKEI_3")) + decDKEI
                rowFind("HIN_3") = intHinban_Count
            Case 4
                rowFind("UKEI_4") = CDec(rowFind("UKEI_4")) + decUKEI
                rowFind("DKEI_4") = CDec(rowFind("DKEI_4")) + decDKEI
                rowFind("HIN_4") = intHinban_Count
            Case 5
                rowFind("UKEI_5") = CDec(rowFind("UKEI_5")) + decUKEI
                rowFind("DKEI_5") = CDec(rowFind("DKEI_5")) + decDKEI
                rowFind("HIN_5") = intHinban_Count
            Case 6
                rowFind("UKEI_6") = CDec(rowFind("UKEI_6")) + decUKEI
                rowFind("DKEI_6") = CDec(rowFind("DKEI_6")) + decDKEI
                rowFind("HIN_6") = intHinban_Count
            Case 9
                rowFind("UKEI_9") = CDec(rowFind("UKEI_9")) + decUKEI
                rowFind("DKEI_9") = CDec(rowFind("DKEI_9")) + decDKEI
                ' HIN_9 is recomputed from the seven period counts rather than accumulated.
                rowFind("HIN_9") = CInt(rowFind("HIN_0")) + CInt(rowFind("HIN_1")) + CInt(rowFind("HIN_2")) + CInt(rowFind("HIN_3")) + CInt(rowFind("HIN_4")) + CInt(rowFind("HIN_5")) + CInt(rowFind("HIN_6"))
        End Select

    End Sub
    ''' <summary>
    ''' Merges every row of gFrm集計明細.gudtOutTable_1 into gdtbSUB; intType chooses which source
    ''' columns supply the amounts.
    ''' </summary>
    Private Sub subdtbData_To_dtbSUB_Syori(ByVal intType As Integer)
        Dim intI As Integer
        Dim intRowMAX As Integer
        With gFrm集計明細
            intRowMAX = .gudtOutTable_1.Rows.Count
            For intI = 0 To intRowMAX - 1
                Call subRowData_Syori_Sub(intType, .gudtOutTable_1.Rows(intI))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Stages one query row in gdtbSUB, keyed by department, raw category and item number. Types 1
    ''' and 2 are order results and read the HACYU_S columns; type 3 is purchases and reads the
    ''' SIRALL columns. All amounts are summed into the SIRALL columns of gdtbSUB, so an item number
    ''' found in the previous-span orders, the current orders and the purchases ends up as one row
    ''' with combined amounts.
    ''' </summary>
    Private Sub subRowData_Syori_Sub(ByVal intType As Integer, ByVal dROW As DataRow)
        Dim intNO() As Object
        Dim DrBumon_FIND As DataRow
        ReDim intNO(2)
        gItemData.intBumon = CInt(dROW("GBUMON"))
        ' Unlike in subRowData_Syori, the category stays raw here, so categories 31 and 35 remain
        ' separate keys until they are merged into gdtbMain.
        gItemData.intHinkubn = CInt(dROW("GHINKUBN"))
        gItemData.strHinban = CStr(dROW("GHINBAN"))
        Select Case intType
            Case 1
                gItemData.decDkei = CDec(dROW("HACYU_S_DKEI"))
                gItemData.decUkei = CDec(dROW("HACYU_S_UKEI"))
            Case 2
                gItemData.decDkei = CDec(dROW("HACYU_S_DKEI"))
                gItemData.decUkei = CDec(dROW("HACYU_S_UKEI"))
            Case 3
                gItemData.decDkei = CDec(dROW("SIRALL_DKEI"))
                gItemData.decUkei = CDec(dROW("SIRALL_UKEI"))

        End Select
        intNO(0) = gItemData.intBumon
        intNO(1) = gItemData.intHinkubn
        intNO(2) = gItemData.strHinban
        DrBumon_FIND = gdtbSUB.Rows.Find(intNO)
        ' A new key is inserted with its first amounts; an existing key has the amounts added.
        If DrBumon_FIND Is Nothing Then
            subSub_Insert()
        Else
            subSub_Update(DrBumon_FIND)
        End If

    End Sub
    ''' <summary>
    ''' Builds the row from gItemData. Its SIRALL columns start at their default of 0, so the
    ''' addition in subSub_Update leaves exactly the first amounts.
    ''' </summary>
    Private Sub subSub_Insert()


        Dim drInsert As DataRow
        drInsert = gdtbSUB.NewRow()
        drInsert("GBUMON") = gItemData.intBumon
        drInsert("GHINKUBN") = gItemData.intHinkubn
        drInsert("GHINBAN") = gItemData.strHinban
        subSub_Update(drInsert)
        gdtbSUB.Rows.Add(drInsert)
    End Sub
    ''' <summary>
    ''' Adds the amounts in gItemData to the row; the column defaults ensure the SIRALL values of
    ''' rows created here are never DBNull.
    ''' </summary>
    Private Sub subSub_Update(ByVal rowFind As System.Data.DataRow)


        rowFind("SIRALL_DKEI") = CDec(rowFind("SIRALL_DKEI")) + gItemData.decDkei
        rowFind("SIRALL_UKEI") = CDec(rowFind("SIRALL_UKEI")) + gItemData.decUkei


    End Sub

    ''' <summary>
    ''' Builds the columns of gdtbMain once: the key pair BUMON and HINKUBN, the two names, and
    ''' UKEI, DKEI and HIN for periods 0 to 6 plus total slot 9. Every amount defaults to 0, so the
    ''' additions in subMain_Update never meet DBNull.
    ''' </summary>
    Private Sub subMain_MDataTable_Set()
        gdtbMain.Clear()
        '------------------------------------------------
        '   キー設定
        '------------------------------------------------
        Dim colKey(1) As DataColumn

        '------------------------------------------------
        '   項目名, データ型, デフォルト値 設定
        '------------------------------------------------
        colKey(0) = gdtbMain.Columns.Add("BUMON", GetType(Integer))
        gdtbMain.Columns("BUMON").DefaultValue = 0
        colKey(1) = gdtbMain.Columns.Add("HINKUBN", GetType(Integer))
        gdtbMain.Columns("HINKUBN").DefaultValue = 0

        '------------------------------------------------
        '   主キー設定
        '------------------------------------------------
        gdtbMain.PrimaryKey = colKey

        gdtbMain.Columns.Add("BNAME", GetType(String))
        gdtbMain.Columns("BNAME").DefaultValue = ""
        gdtbMain.Columns.Add("HNAME", GetType(String))
        gdtbMain.Columns("HNAME").DefaultValue = ""

        gdtbMain.Columns.Add("UKEI_0", GetType(Decimal))
        gdtbMain.Columns("UKEI_0").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_0", GetType(Decimal))
        gdtbMain.Columns("DKEI_0").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_0", GetType(Decimal))
        gdtbMain.Columns("HIN_0").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_1", GetType(Decimal))
        gdtbMain.Columns("UKEI_1").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_1", GetType(Decimal))
        gdtbMain.Columns("DKEI_1").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_1", GetType(Decimal))
        gdtbMain.Columns("HIN_1").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_2", GetType(Decimal))
        gdtbMain.Columns("UKEI_2").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_2", GetType(Decimal))
        gdtbMain.Columns("DKEI_2").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_2", GetType(Decimal))
        gdtbMain.Columns("HIN_2").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_3", GetType(Decimal))
        gdtbMain.Columns("UKEI_3").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_3", GetType(Decimal))
        gdtbMain.Columns("DKEI_3").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_3", GetType(Decimal))
        gdtbMain.Columns("HIN_3").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_4", GetType(Decimal))
        gdtbMain.Columns("UKEI_4").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_4", GetType(Decimal))
        gdtbMain.Columns("DKEI_4").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_4", GetType(Decimal))
        gdtbMain.Columns("HIN_4").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_5", GetType(Decimal))
        gdtbMain.Columns("UKEI_5").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_5", GetType(Decimal))
        gdtbMain.Columns("DKEI_5").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_5", GetType(Decimal))
        gdtbMain.Columns("HIN_5").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_6", GetType(Decimal))
        gdtbMain.Columns("UKEI_6").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_6", GetType(Decimal))
        gdtbMain.Columns("DKEI_6").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_6", GetType(Decimal))
        gdtbMain.Columns("HIN_6").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI_9", GetType(Decimal))
        gdtbMain.Columns("UKEI_9").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI_9", GetType(Decimal))
        gdtbMain.Columns("DKEI_9").DefaultValue = 0
        gdtbMain.Columns.Add("HIN_9", GetType(Decimal))
        gdtbMain.Columns("HIN_9").DefaultValue = 0

    End Sub
    ''' <summary>
    ''' Staging table for order periods, keyed by GBUMON, GHINKUBN and GHINBAN, with summed SIRALL
    ''' amounts. Its column names match what subRowData_Syori reads from query rows, so its rows
    ''' merge into gdtbMain the same way.
    ''' </summary>
    Private Sub subSUBDataTable_Set()
        gdtbSUB.Clear()
        '------------------------------------------------
        '   キー設定
        '------------------------------------------------
        Dim colKey(2) As DataColumn

        '------------------------------------------------
        '   項目名, データ型, デフォルト値 設定
        '------------------------------------------------
        colKey(0) = gdtbSUB.Columns.Add("GBUMON", GetType(Integer))
        gdtbSUB.Columns("GBUMON").DefaultValue = 0
        colKey(1) = gdtbSUB.Columns.Add("GHINKUBN", GetType(Integer))
        gdtbSUB.Columns("GHINKUBN").DefaultValue = 0
        colKey(2) = gdtbSUB.Columns.Add("GHINBAN", GetType(String))
        gdtbSUB.Columns("GHINBAN").DefaultValue = ""

        '------------------------------------------------
        '   主キー設定
        '------------------------------------------------
        gdtbSUB.PrimaryKey = colKey
        gdtbSUB.Columns.Add("SIRALL_DKEI", GetType(Decimal))
        gdtbSUB.Columns("SIRALL_DKEI").DefaultValue = 0
        gdtbSUB.Columns.Add("SIRALL_UKEI", GetType(Decimal))
        gdtbSUB.Columns("SIRALL_UKEI").DefaultValue = 0
    End Sub
    ''' <summary>
    ''' Runs the function-key action chosen on the range form. 17 opens the settings dialog, and 1
    ''' saves the operator and closes both forms. 5 to 8 each check the inputs, read the radio
    ''' choices and fetch the data, then preview (print type 1), print (type 2), print after a PDF
    ''' file is chosen (type 3) or write a CSV. Output happens only when the fetch leaves
    ''' mdecRec_Cnt above zero.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        ' A new report form is created for each event, and it is disposed after ShowDialog.
        Dim frmPrintOut As New mFrmRptPrint
        Dim intSTATUS As Integer
        Dim frmSetting As FrmSK5034_設定
        With gFrmプリント範囲
            Select Case e
                Case 17
                    frmSetting = New FrmSK5034_設定
                    frmSetting.ShowDialog()
                    frmSetting.Dispose()
                    frmSetting = Nothing
                    ' Redraws the key bar after the settings dialog closes.
                    .CntFP.cntsubFP_Disp(1)
                Case 1
                    ' Copied back so that FormClosed saves the operator chosen on the range form.
                    glngIni担当者 = .glngIni担当者
                    ' Closing the range form ends its ShowDialog in Shown; Me.Close then raises
                    ' FormClosed.
                    .Close()
                    Me.Close()

                Case 12
                Case 5
                    'データチェック
                    If fnc実行条件チェック() = True Then
                        Call Sub条件把握()
                        Call Fncデータ取得実行()
                        If mdecRec_Cnt > 0 Then
                            ' The shared print type is set before the report form opens: 1 here, 2
                            ' for F6 and 3 for F7.
                            gintPrintType = 1
                            frmPrintOut.ShowDialog()
                            frmPrintOut.Dispose()
                            frmPrintOut = Nothing
                        End If
                    End If
                Case 6

                    'データチェック
                    If fnc実行条件チェック() = True Then
                        Call Sub条件把握()
                        Call Fncデータ取得実行()
                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                ' Messages 24 and 25 come before and after the print. Refresh
                                ' makes each message appear before the blocking dialog opens or
                                ' right after it closes.
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()

                            gintPrintType = 2
                            frmPrintOut.ShowDialog()
                            frmPrintOut.Dispose()
                            frmPrintOut = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()
                        End If
                    End If
                Case 7
                    'データチェック
                    If fnc実行条件チェック() = True Then
                        Call Sub条件把握()
                        Call Fncデータ取得実行()
                        If mdecRec_Cnt > 0 Then

                            '-----------------------------------------------------------------------
                            '   .PDF書出確認メッセージ
                            '-----------------------------------------------------------------------
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' The report form opens only when a file was chosen successfully,
                            ' which is status 0.
                            intSTATUS = fncPDFFile_Out()

                            If intSTATUS = 0 Then
                                gintPrintType = 3
                                frmPrintOut.ShowDialog()
                                frmPrintOut.Dispose()
                                frmPrintOut = Nothing
                            End If
                        Else
                            With gobjCommDB
                                ' With no rows, the message line is cleared.
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            '-----------------------------------------------------------------------
                            '   データなしの場合のメッセージ
                            '-----------------------------------------------------------------------
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        End If
                    End If
                Case 8
                    'データチェック
                    If fnc実行条件チェック() = True Then
                        Call Sub条件把握()
                        Call Fncデータ取得実行()
                        If mdecRec_Cnt > 0 Then
                            Call subＣＳＶ書出処理()
                        Else

                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            '-----------------------------------------------------------------------
                            '   データなしの場合のメッセージ
                            '-----------------------------------------------------------------------
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If
            End Select
        End With
        e = 0
    End Sub
#Region "Function fnc実行条件チェック, Sub 条件把握,,"
    '------------------------------
    '   実行条件チェック
    '------------------------------
    Private Function fnc実行条件チェック() As Boolean

        '------------------------------------
        '   初期設定
        '------------------------------------
        fnc実行条件チェック = True

        ' Only the error flag of the range form is checked: while a field is in error, message 17
        ' is shown and the run is refused.
        With gFrmプリント範囲
            If .mblnERR_On Then

                '------------------------------------
                ' メッセージ表示
                '------------------------------------
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If
        End With


    End Function
#End Region

#Region " Sub 条件把握"
    ''' <summary>
    ''' Turns the two radio groups into globals. rbn2_1 gives gintType_S 0 (Rbn2 type 1), otherwise
    ''' 1 (type 2); this value goes to the order queries as gintH_Type. rbn1_1 gives gintType_D 0
    ''' for monthly periods, otherwise 1 for weekly periods. It must run before Fncデータ取得実行, because
    ''' Sub日付範囲取得 and the order queries read these values.
    ''' </summary>
    Private Sub Sub条件把握()

        With gFrmプリント範囲

            If .rbn2_1.Checked Then

                gintType_S = 0
                gintRbn2_Type = 1
            Else
                gintType_S = 1
                gintRbn2_Type = 2
            End If
            If .rbn1_1.Checked Then

                gintType_D = 0
                gintRbn1_Type = 1
            Else
                gintType_D = 1
                gintRbn1_Type = 2
            End If
        End With

    End Sub
#End Region


#Region "Sub 集計明細_共通項目作成"
    ''' <summary>
    ''' Copies the filters of the range form into gFrm集計明細.gPara基本 for the next query. Each screen
    ''' row maps to a fixed slot, for example item 12 to slot 9, item 9 to slot 10, item 10 to slot
    ''' 12, item 14 to slot 15, item 15 to slot 20 and items 16 to 19 to slots 26 to 29. A From of 0
    ''' with a To at or above the field maximum counts as no input and leaves the slot flag
    ''' unchanged. Otherwise the flag is set, and the range-to flag decides between both bounds or
    ''' From alone.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        With gFrm集計明細

            ' Store filter: with gintIni処理店舗 = 99999 the user's choice applies, either the free
            ' list for flags 10 and 11 or the From and To boxes; with any other value the query is
            ' fixed to that one store.
            If gudt項目Data(1).mintFlag <> 0 Then
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then

                        Call sub店舗_範囲_To_集計()
                    Else

                        ' From 0 with To at 99999 or above means every store, so the store filter
                        ' is switched off.
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True

                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    End If
                Else
                    ' Example: gintIni処理店舗 = 12 gives slot 3 the range 12 to 12.
                    .gPara基本(3).blnWhereFlag = True

                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If
            '大分類
            If gudt項目Data(4).mintFlag = 1 Then
                ' CLng throws on an empty or non-numeric box, so every box read here must hold a
                ' number.
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then

                    '入力なし
                Else
                    .gPara基本(4).blnWhereFlag = True

                    ' With range-to flag 1, both boxes form the range. Otherwise From is used for
                    ' both ends, so From 5 gives 5 to 5 whatever To holds.
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)

                    End If


                End If
            End If
            '分類
            If gudt項目Data(5).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then

                    '入力なし
                Else
                    .gPara基本(5).blnWhereFlag = True

                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)

                    End If


                End If
            End If
            '
            '部門指定があった時

            If gudt項目Data(6).mintFlag <> 0 Then
                ' Flags 10 and 11 mean a free selection list; sub部門_範囲_To_集計 passes those codes to
                ' gFrm集計明細 instead of a From and To range.
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then

                    Call sub部門_範囲_To_集計()
                Else

                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then

                        '入力なし
                    Else
                        .gPara基本(6).blnWhereFlag = True

                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)

                        End If


                    End If
                End If
            End If
            '仕入先
            If gudt項目Data(7).mintFlag <> 0 Then
                If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then

                    Call sub仕入先_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then

                        '入力なし
                    Else
                        .gPara基本(7).blnWhereFlag = True

                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)

                        End If


                    End If
                End If
            End If
            '
            If gudt項目Data(8).mintFlag <> 0 Then
                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                    Call subメーカー_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then

                        '入力なし
                    Else
                        .gPara基本(8).blnWhereFlag = True

                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)

                        End If


                    End If
                End If
            End If
            '
            'クラス
            If gudt項目Data(12).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then

                    '入力なし
                Else
                    .gPara基本(9).blnWhereFlag = True

                    If gudt項目Data(12).mintToTxtFlag = 1 Then
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)


                    End If


                End If
            End If

            If gudt項目Data(9).mintFlag <> 0 Then
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then

                    '入力なし
                Else
                    .gPara基本(10).blnWhereFlag = True

                    If gudt項目Data(9).mintToTxtFlag = 1 Then
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)


                    End If


                End If
            End If
            '担当者
            If gudt項目Data(11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then

                    '入力なし
                Else
                    .gPara基本(11).blnWhereFlag = True

                    If gudt項目Data(11).mintToTxtFlag = 1 Then
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)


                    End If


                End If
            End If


            If gudt項目Data(10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then

                    '入力なし
                Else
                    .gPara基本(12).blnWhereFlag = True

                    If gudt項目Data(10).mintToTxtFlag = 1 Then
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)


                    End If


                End If
            End If
            '
            If gudt項目Data(14).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then

                    '入力なし
                Else
                    .gPara基本(15).blnWhereFlag = True

                    If gudt項目Data(14).mintToTxtFlag = 1 Then
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                    Else
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートFrom.Text)


                    End If


                End If
            End If
            If gudt項目Data(15).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then

                    '入力なし
                Else
                    .gPara基本(20).blnWhereFlag = True


                    If gudt項目Data(15).mintToTxtFlag = 1 Then
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                    Else
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジFrom.Text)


                    End If


                End If
            End If

            If gudt項目Data(16).mintFlag = 1 Then
                ' Item numbers are text. An empty From together with a To that sorts at or above
                ' fifteen z's counts as no input. The range goes into gstrHINBANFrom and
                ' gstrHINBANTo rather than lngFrom and lngTo.
                If gFrmプリント範囲.txt品番From.Text.Trim = "" And gFrmプリント範囲.txt品番To.Text >= "zzzzzzzzzzzzzzz" Then
                    '入力なし
                Else
                    .gPara基本(26).blnWhereFlag = True

                    If gudt項目Data(16).mintToTxtFlag = 1 Then
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番To.Text
                    Else
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番From.Text

                    End If


                End If
            End If

            'カラー
            If gudt項目Data(17).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then

                    '入力なし
                Else
                    .gPara基本(27).blnWhereFlag = True


                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーTo.Text)
                    Else
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーFrom.Text)


                    End If


                End If
            End If
            'サイズ
            If gudt項目Data(18).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then

                    '入力なし
                Else
                    .gPara基本(28).blnWhereFlag = True

                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズTo.Text)
                    Else
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズFrom.Text)


                    End If


                End If
            End If
            If gudt項目Data(19).mintFlag <> 0 Then
                If gudt項目Data(19).mintFlag = 10 Or gudt項目Data(19).mintFlag = 11 Then
                    Call sub季節_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt季節From.Text) = 0 And CLng(gFrmプリント範囲.txt季節To.Text) >= 999 Then

                        '入力なし
                    Else
                        .gPara基本(29).blnWhereFlag = True

                        If gudt項目Data(19).mintToTxtFlag = 1 Then
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節To.Text)
                        Else
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節From.Text)

                        End If


                    End If
                End If
            End If
        End With
    End Sub
#End Region

#Region "Sub 店舗_範囲_To_集計"
    '店舗範囲をセット
    Private Sub sub店舗_範囲_To_集計()
        ' Rebuilds the free store list from the store selection form. The array is emptied and
        ' then grows by one for each ticked store, so mintTENPO_Free_MAX ends at the number
        ' ticked. Example: five stores with the second and fourth ticked give a two-element array
        ' of their codes and a maximum of 2.
        Dim intMax As Integer
        Dim intI As Integer
        Dim intWK As Integer
        intMax = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max
        With gFrm集計明細
            intWK = -1
            .gPara基本(3).blnWhereFlag = True        '範囲指定


            ' ReDim to -1 gives an empty array, so when nothing is ticked there are no codes and
            ' the maximum is 0.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0

            .mblnTenpoFree = True               '自由選択

            For intI = 0 To intMax - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                    intWK = intWK + 1
                    .mintTENPO_Free_MAX = intWK + 1
                    ReDim Preserve .mudtTENPO_SET(intWK)
                    .mudtTENPO_SET(intWK) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).intCd
                End If
            Next intI
        End With

    End Sub
#End Region

#Region "Sub 部門_範囲_To_集計"
    '部門範囲をセット
    Private Sub sub部門_範囲_To_集計()
        ' Same rebuild as for stores, for the departments ticked in gFrm部門選択, into mudtBUMON_SET
        ' and mintBUMON_Free_MAX.
        Dim intMax As Integer
        Dim intI As Integer
        Dim intWK As Integer
        intMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max
        With gFrm集計明細
            intWK = -1
            .gPara基本(6).blnWhereFlag = True        '範囲指定


            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0

            .mblnBumonFree = True               '自由選択

            For intI = 0 To intMax - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                    intWK = intWK + 1
                    .mintBUMON_Free_MAX = intWK + 1
                    ReDim Preserve .mudtBUMON_SET(intWK)
                    .mudtBUMON_SET(intWK) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                End If
            Next intI
        End With

    End Sub
#End Region

#Region "Sub 仕入先_範囲_To_集計"
    '仕入先範囲をセット
    Private Sub sub仕入先_範囲_To_集計()
        ' Same rebuild for the suppliers ticked in gFrm仕入選択, into mudtSIIRE_SET and
        ' mintSIIRE_Free_MAX.
        Dim intMax As Integer
        Dim intI As Integer
        Dim intWK As Integer
        intMax = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max
        With gFrm集計明細
            intWK = -1
            .gPara基本(7).blnWhereFlag = True        '範囲指定


            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0

            .mblnSiireFree = True               '自由選択

            For intI = 0 To intMax - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).blnSEL = True Then
                    intWK = intWK + 1
                    .mintSIIRE_Free_MAX = intWK + 1
                    ReDim Preserve .mudtSIIRE_SET(intWK)
                    .mudtSIIRE_SET(intWK) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intI).intCd
                End If
            Next intI
        End With

    End Sub
#End Region

#Region "Sub メーカー_範囲_To_集計"
    'メーカー範囲をセット
    Private Sub subメーカー_範囲_To_集計()
        ' Same rebuild for the makers ticked in gFrmメーカー選択, into mudtMAKER_SET and
        ' mintMAKER_Free_MAX.
        Dim intMax As Integer
        Dim intI As Integer
        Dim intWK As Integer
        intMax = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max
        With gFrm集計明細
            intWK = -1
            .gPara基本(8).blnWhereFlag = True        '範囲指定


            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0

            .mblnMakerFree = True               '自由選択

            For intI = 0 To intMax - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).blnSEL = True Then
                    intWK = intWK + 1
                    .mintMAKER_Free_MAX = intWK + 1
                    ReDim Preserve .mudtMAKER_SET(intWK)
                    .mudtMAKER_SET(intWK) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intI).intCd
                End If
            Next intI
        End With

    End Sub
#End Region
#Region "Sub 季節_範囲_To_集計"
    '季節範囲をセット
    Private Sub sub季節_範囲_To_集計()
        ' Same rebuild for the seasons ticked in gFrm季節選択, into mudtKISETU_SET and
        ' mintKISETU_Free_MAX.
        Dim intMax As Integer
        Dim intI As Integer
        Dim intWK As Integer
        intMax = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max
        With gFrm集計明細
            intWK = -1
            .gPara基本(29).blnWhereFlag = True        '範囲指定


            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0

            .mblnKisetuFree = True               '自由選択

            For intI = 0 To intMax - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intI).blnSEL = True Then
                    intWK = intWK + 1
                    .mintKISETU_Free_MAX = intWK + 1
                    ReDim Preserve .mudtKISETU_SET(intWK)
                    .mudtKISETU_SET(intWK) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intI).intCd
                End If
            Next intI
        End With

    End Sub
#End Region
#Region "Function fncPDFFile_Out() As Integer"
    ''' <summary>
    ''' Fills in the save-dialog details with the PDF folder from the settings and a name built like
    ''' the CSV name but ending in .PDF, then lets pfcCSV_Write_Main choose the file. Status 0 shows
    ''' message 29; statuses 1 and 2 show messages 22 and 23, and any other value shows message 20.
    ''' The status is returned, and the caller prints only on 0.
    ''' </summary>
    Private Function fncPDFFile_Out() As Integer

        Dim intWRITE_STATUS As Integer


        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        ' Unlike the CSV export, the PDF dialog always starts in the configured folder, and the
        ' chosen folder is not remembered.
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        '-----------------------------------------------------------------------
        '   書込みファイル名取得
        '-----------------------------------------------------------------------
        gobjCommDB.pfcCSV_Write_Main()
        intWRITE_STATUS = gobjCommDB.mintCSV_Write_Status


        Select Case intWRITE_STATUS
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End Select
        fncPDFFile_Out = intWRITE_STATUS

    End Function
#End Region
#Region "Function Fncデータ取得実行() As Boolean"
    ''' <summary>
    ''' Runs the whole fetch. The start-date box gives the first period and the base-date box gives
    ''' the cut-off. Sub日付範囲取得 builds the periods and Sub基本テーブル作成 seeds zero rows for each chosen
    ''' department. Then each of periods 0 to 6 takes purchases if it ends before the base date,
    ''' orders plus purchases if it contains the base date, and orders only after that. Example: a
    ''' base date in period 2 gives purchases for 0 and 1, Fnc発注データ取得 for 2, Fnc発注データ取得_1 for 3 and
    ''' Fnc発注データ取得_2 for 4 to 6. A cancelled query stops the loop and returns False.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean
        Dim strSort As String
        Dim intSIRADate_E As Integer
        Dim intI As Integer

        Dim intGetDate As Integer

        Dim dtbTEMP As DataTable
        Dim dvwSORT As DataView
        Dim drSORT As DataRowView

        ' Final row order of gdtbMain, which both the report and the CSV follow.
        strSort = "BUMON" & " , " & "HINKUBN" & " "
        With gFrmプリント範囲


            '-----------------------------------------------------------------------
            '   処理実行確認メッセージ出力
            '-----------------------------------------------------------------------
            Fncデータ取得実行 = True
            ' The progress bar runs 0 to 13. Steps 1 to 3 cover setup, 4 to 10 cover the seven
            ' periods (intI + 4), 12 is the sort and 13 is done.
            .CntFP.mcntFPintPbar(0) = 13
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            ' The slashes are removed and the rest is read as an eight-digit yyyyMMdd integer;
            ' CInt throws if the box holds anything else.
            intGetDate = CInt(Replace(.txt日付From.Text, "/", ""))
            intSIRADate_E = CInt(Replace(.txt年月日From.Text, "/", ""))
            ' Reset before each run, so the first row of period 0 starts a new count.
            intHinkubn_Back = 0
            intBumon_Back = 0
            intHinban_Count = 0
            ' Clear keeps the columns and the primary key, so Sub基本テーブル作成 can refill the table.
            gdtbMain.Clear()
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)
            Call Sub日付範囲取得(intGetDate)
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)
            Call Sub基本テーブル作成()
            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)
            Dim intLASTSIRE As Integer
            ' 9999 means that no period containing the base date has been reached yet. While it
            ' stands, intLASTSIRE + 1 matches no period index, so no order-only fetch runs. If the
            ' base date lies before period 0, nothing is fetched at all, because no period ends
            ' before it either.
            intLASTSIRE = 9999
            ' Seven periods are fetched, one for each period column 0 to 6 of gdtbMain.
            For intI = 0 To 6
                .CntFP.mcntFPintPbar(1) = intI + 4
                .CntFP.cntsubFP_Disp(6)
                '仕入数
                If gFromToDate(intI).intDate_E < intSIRADate_E Then

                    ' Reached only for periods that end before the base date. Dates compare as
                    ' yyyyMMdd integers, which sort in the same order as the dates.
                    If Fnc仕入データ取得(intI, 0) = False Then
                        Fncデータ取得実行 = False
                        Exit For
                    End If
                End If
                ' This branch and the purchase branch exclude each other: the purchase branch
                ' needs the period end before the base date, this one needs it on or after the
                ' base date.
                If gFromToDate(intI).intDate_S <= intSIRADate_E And gFromToDate(intI).intDate_E >= intSIRADate_E Then
                    intLASTSIRE = intI
                    If Fnc発注データ取得(intI) = False Then
                        Fncデータ取得実行 = False
                        Exit For
                    End If

                End If
                ' The first period after the base period queries orders with gblnSIEndDate True;
                ' later periods pass False.
                If intI = intLASTSIRE + 1 Then
                    If Fnc発注データ取得_1(intI) = False Then
                        Fncデータ取得実行 = False
                        Exit For
                    End If
                End If
                If intI > intLASTSIRE + 1 Then
                    If Fnc発注データ取得_2(intI) = False Then
                        Fncデータ取得実行 = False
                        Exit For
                    End If
                End If
            Next intI
        End With


        If Fncデータ取得実行 = True Then
            ' On success the running count is replaced by the row count of gdtbMain.
            ' Sub基本テーブル作成 adds eight zero rows per department, so this count is above zero
            ' whenever any department was chosen, even when no data matched. On failure (中止) the
            ' count is 0, so no output follows on the part that was fetched.
            mdecRec_Cnt = CDec(gdtbMain.Rows.Count)
            ' Zero rows means no department was seeded and nothing matched. Message 15 is shown
            ' and focus returns to the first field that can take input.
            If mdecRec_Cnt = 0 Then
                With gobjCommDB
                    If .FncGET_MSG(15, 15) = True Then
                        MsgBox(.mstrMsg_1)
                        If gFrmプリント範囲.txt店舗From.Enabled Then
                            gFrmプリント範囲.txt店舗From.Focus()

                        Else
                            gFrmプリント範囲.txt日付From.Focus()

                        End If

                        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                    End If
                End With
            Else
                With gFrmプリント範囲
                    .CntFP.mcntFPintPbar(1) = 12
                    .CntFP.cntsubFP_Disp(6)
                End With
                ' Sorts by copying the rows through a sorted view into a Clone, which keeps the
                ' schema and the primary key, and then replacing gdtbMain with the copy.
                dvwSORT = gdtbMain.DefaultView
                dtbTEMP = gdtbMain.Clone()
                dvwSORT.Sort = strSort
                For Each drSORT In dvwSORT
                    dtbTEMP.ImportRow(drSORT.Row)
                Next
                gdtbMain.Clear()
                gdtbMain = dtbTEMP
                With gFrmプリント範囲
                    .CntFP.mcntFPintPbar(1) = 13
                    .CntFP.cntsubFP_Disp(6)
                End With
            End If
        Else
            mdecRec_Cnt = 0
        End If
        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()
        Exit Function
    End Function

    ''' <summary>
    ''' Base period: stages in gdtbSUB the previous span's orders (gblnSIEndDate True), this
    ''' period's orders (False) and this period's purchases. It then sorts gdtbSUB by department,
    ''' category and item number and merges it into period column intI of gdtbMain. A cancel at any
    ''' step skips the rest and returns False.
    ''' </summary>
    Private Function Fnc発注データ取得(ByVal intI As Integer) As Boolean
        Dim strSort As String
        Dim dtbSORT As DataTable
        Dim dvwSORT As DataView
        Dim drSORT As DataRowView
        Dim blnFlag As Boolean = True
        strSort = "GBUMON" & " , " & "GHINKUBN　,GHINBAN" & " "
        ' gdtbSUB is emptied for each period, so staged amounts never cross into another period's
        ' column.
        gdtbSUB.Clear()

        With gFrm集計明細

            If Fnc発注データ取得_前月(intI, True) Then

                If Fnc発注データ取得_当月(intI, False) Then
                    If Fnc仕入データ取得(intI, 1) Then
                        dvwSORT = gdtbSUB.DefaultView
                        dtbSORT = gdtbSUB.Clone()
                        dvwSORT.Sort = strSort
                        For Each drSORT In dvwSORT
                            dtbSORT.ImportRow(drSORT.Row)
                        Next
                        gdtbSUB.Clear()
                        ' The sorted copy replaces gdtbSUB, and subRowData_Syori relies on this
                        ' order to count item numbers per department and category.
                        gdtbSUB = dtbSORT
                        mdecRec_Cnt = mdecRec_Cnt + CDec(gdtbSUB.Rows.Count)
                        Call subdtbData_To_dtbMain_Syori(2, intI)
                    Else
                        blnFlag = False
                    End If
                Else
                    blnFlag = False
                End If
            Else
                blnFlag = False
            End If

            Fnc発注データ取得 = blnFlag
        End With

    End Function
    ''' <summary>
    ''' The period right after the base period: stages only this period's orders, with gblnSIEndDate
    ''' True, then sorts them and merges them into column intI.
    ''' </summary>
    Private Function Fnc発注データ取得_1(ByVal intI As Integer) As Boolean
        Dim strSort As String
        Dim dtbSORT As DataTable
        Dim dvwSORT As DataView
        Dim drSORT As DataRowView
        Dim blnFlag As Boolean = True
        strSort = "GBUMON" & " , " & "GHINKUBN　,GHINBAN" & " "
        gdtbSUB.Clear()

        With gFrm集計明細


            If Fnc発注データ取得_当月(intI, True) Then
                dvwSORT = gdtbSUB.DefaultView
                dtbSORT = gdtbSUB.Clone()
                dvwSORT.Sort = strSort
                For Each drSORT In dvwSORT
                    dtbSORT.ImportRow(drSORT.Row)
                Next
                gdtbSUB.Clear()
                gdtbSUB = dtbSORT
                mdecRec_Cnt = mdecRec_Cnt + CDec(gdtbSUB.Rows.Count)
                Call subdtbData_To_dtbMain_Syori(2, intI)
            Else

                blnFlag = False
            End If
            Fnc発注データ取得_1 = blnFlag
        End With

    End Function
    ''' <summary>
    ''' Later periods: the same as Fnc発注データ取得_1 but with gblnSIEndDate False.
    ''' </summary>
    Private Function Fnc発注データ取得_2(ByVal intI As Integer) As Boolean
        Dim strSort As String
        Dim dtbSORT As DataTable
        Dim dvwSORT As DataView
        Dim drSORT As DataRowView
        Dim blnFlag As Boolean = True
        strSort = "GBUMON" & " , " & "GHINKUBN　,GHINBAN" & " "
        gdtbSUB.Clear()

        With gFrm集計明細


            If Fnc発注データ取得_当月(intI, False) Then
                dvwSORT = gdtbSUB.DefaultView
                dtbSORT = gdtbSUB.Clone()
                dvwSORT.Sort = strSort
                For Each drSORT In dvwSORT
                    dtbSORT.ImportRow(drSORT.Row)
                Next
                gdtbSUB.Clear()
                gdtbSUB = dtbSORT
                mdecRec_Cnt = mdecRec_Cnt + CDec(gdtbSUB.Rows.Count)
                Call subdtbData_To_dtbMain_Syori(2, intI)
            Else

                blnFlag = False
            End If
            Fnc発注データ取得_2 = blnFlag
        End With

    End Function
    ''' <summary>
    ''' Sets up gFrm集計明細 for an order query over intDate_SS to intDate_SE of period intI, runs it as
    ''' a modal dialog and, on success, stages the rows in gdtbSUB as type 1. The settings start
    ''' from subPara_new, followed by this query's own options, the shared screen filters and
    ''' finally the date range in slot 1.
    ''' </summary>
    Private Function Fnc発注データ取得_前月(ByVal intI As Integer, ByVal blnSIEnddate As Boolean) As Boolean
        Dim blnFlag As Boolean = True
        With gFrm集計明細
            'パラメータクリア
            .subPara_new()

            .gintDataTableNo = 1            　　             '出力明細No.1	  
            .gintBaraType = 0	                             '売単価制御 
            .gblnFrmDisp = True            　                 '画面表示ありのモード
            .gintTanaDate = 0	             　              '棚卸日付   
            ' Order queries use the period basis chosen in radio group 2 (gintType_S).
            .gintH_Type = gintType_S          　　           '期間区分   
            .gblnSIEndDate = blnSIEnddate                    '仕入終了日基準
            '基本パラメータ 
            .gPara基本(6).intGroup = 0	             　　   '出力順位   
            .gPara基本(30).intGroup = 1		                 '出力順位   
            .gPara基本(26).intGroup = 2         　　　　		 '出力順位   

            '表示項目パラメータ
            .gPara取得(66).blnGetFlag = True    　　　 '自由計		 '表示区分   

            '抽出項目パラメータ
            .gPara明細(2).blnGetFlag = True    　　　　 '自由計	   '抽出項目   
            .gPara明細(3).blnGetFlag = True	             '自由計	   '抽出項目   



            '---------------------------------------------------------------------------------------------
            sub集計明細_共通項目作成()
            .gPara基本(1).blnWhereFlag = True	             '範囲指定
            ' intDate_SS and intDate_SE come from the second date-manager call in Sub日付範囲取得; the
            ' span ends the day before the period starts.
            .gPara基本(1).lngFrom = gFromToDate(intI).intDate_SS
            .gPara基本(1).lngTo = gFromToDate(intI).intDate_SE

            '------------------------------------------------------------------------
            'Form表示
            .ShowDialog()
            '------------------------------------------------------------------------



            If .gblnCancel = False Then
                ' Rows are counted and staged only on success; a cancel returns False and the
                ' caller stops.
                mdecRec_Cnt = mdecRec_Cnt + CDec(.gudtOutTable_1.Rows.Count)
                Call subdtbData_To_dtbSUB_Syori(1)     '問題の取得

            Else

                blnFlag = False
            End If

        End With
        Fnc発注データ取得_前月 = blnFlag

    End Function
    ''' <summary>
    ''' Same setup as the previous-span query, but over intDate_S to intDate_E and staged as type 2;
    ''' blnSIEnddate is passed through as gblnSIEndDate.
    ''' </summary>
    Private Function Fnc発注データ取得_当月(ByVal intI As Integer, ByVal blnSIEnddate As Boolean) As Boolean
        Dim blnFlag As Boolean = True

        With gFrm集計明細
            'パラメータクリア
            .subPara_new()

            .gintDataTableNo = 1            　　             '出力明細No.1	  
            .gintBaraType = 0	                             '売単価制御 
            .gblnFrmDisp = True            　                 '画面表示ありのモード
            .gintTanaDate = 0	             　              '棚卸日付   
            .gintH_Type = gintType_S          　　           '期間区分   
            .gblnSIEndDate = blnSIEnddate                    '仕入終了日基準
            '基本パラメータ 
            .gPara基本(6).intGroup = 0	             　　   '出力順位   
            .gPara基本(30).intGroup = 1		                 '出力順位   
            .gPara基本(26).intGroup = 2         　　　　		 '出力順位   

            '表示項目パラメータ
            .gPara取得(66).blnGetFlag = True    　　　 '自由計		 '表示区分   

            '抽出項目パラメータ
            .gPara明細(2).blnGetFlag = True    　　　　 '自由計	   '抽出項目   
            .gPara明細(3).blnGetFlag = True	             '自由計	   '抽出項目   


            '---------------------------------------------------------------------------------------------
            sub集計明細_共通項目作成()
            .gPara基本(1).blnWhereFlag = True	             '範囲指定
            .gPara基本(1).lngFrom = gFromToDate(intI).intDate_S
            .gPara基本(1).lngTo = gFromToDate(intI).intDate_E

            '------------------------------------------------------------------------
            'Form表示
            '------------------------------------------------------------------------

            .ShowDialog()

            If .gblnCancel = False Then
                mdecRec_Cnt = mdecRec_Cnt + CDec(.gudtOutTable_1.Rows.Count)
                Call subdtbData_To_dtbSUB_Syori(2)     '問題の取得

            Else
                blnFlag = False
            End If
        End With
        Fnc発注データ取得_当月 = blnFlag

    End Function
    ''' <summary>
    ''' Sets up a purchase query over the period: display slot 53 instead of 66, no period basis,
    ''' sorted by GBUMON, GHINKUBN and GHINBAN. Type 0 merges the result straight into column intI
    ''' of gdtbMain and relies on that sort for the item counts; type 1 stages the result in gdtbSUB
    ''' for the base period.
    ''' </summary>
    Private Function Fnc仕入データ取得(ByVal intI As Integer, ByVal intType As Integer) As Boolean
        Dim blnFlag As Boolean = True
        With gFrm集計明細
            'パラメータクリア
            .subPara_new()

            .gintDataTableNo = 1            　　             '出力明細No.1	  
            .gintBaraType = 0	                             '売単価制御 
            .gblnFrmDisp = True            　                 '画面表示ありのモード
            .gintTanaDate = 0	             　              '棚卸日付   

            '基本パラメータ 
            .gPara基本(6).intGroup = 0	             　　   '出力順位   
            .gPara基本(30).intGroup = 1		                 '出力順位   
            .gPara基本(26).intGroup = 2         　　　　		 '出力順位   

            '抽出項目パラメータ
            .gPara取得(53).blnGetFlag = True    　　　　 '自由計	   '抽出項目   

            .gPara明細(2).blnGetFlag = True    　　　　 '自由計	   '抽出項目   
            .gPara明細(3).blnGetFlag = True	             '自由計	   '抽出項目   

            '---------------------------------------------------------------------------------------------
            sub集計明細_共通項目作成()
            .gPara基本(1).blnWhereFlag = True	             '範囲指定
            .gPara基本(1).lngFrom = gFromToDate(intI).intDate_S
            .gPara基本(1).lngTo = gFromToDate(intI).intDate_E

            'ソート順パラメータ

            .gParaソート(1).blnSort_Flag = True
            .gParaソート(1).strSort_Name = "GBUMON"
            .gParaソート(1).intSort_Type = 0

            .gParaソート(2).blnSort_Flag = True
            .gParaソート(2).strSort_Name = "GHINKUBN"
            .gParaソート(2).intSort_Type = 0

            .gParaソート(3).blnSort_Flag = True
            .gParaソート(3).strSort_Name = "GHINBAN"
            .gParaソート(3).intSort_Type = 0

            '------------------------------------------------------------------------
            'Form表示
            .ShowDialog()
            '------------------------------------------------------------------------

            If .gblnCancel = False Then
                mdecRec_Cnt = mdecRec_Cnt + CDec(.gudtOutTable_1.Rows.Count)
                If intType = 0 Then

                    Call subdtbData_To_dtbMain_Syori(1, intI)
                Else

                    Call subdtbData_To_dtbSUB_Syori(3)     '問題の取得
                End If

            Else
                blnFlag = False
            End If
        End With
        Fnc仕入データ取得 = blnFlag

    End Function
    ''' <summary>
    ''' Fills gFromToDate entries 0 to 7 from the start date intDate, given as yyyyMMdd. Monthly
    ''' mode moves one month per entry and weekly mode seven days. For each step, the date manager
    ''' gets that day as both start and end, and the month or week start and end it reports become
    ''' intDate_S and intDate_E. A second call starting one step earlier gives intDate_SS, while
    ''' intDate_SE is the day before intDate_S.
    ''' </summary>
    Private Sub Sub日付範囲取得(ByVal intDate As Integer)


        Dim dtStart As DateTime             '開始日
        Dim dtEnd As DateTime               '終了日
        Dim dtBase As DateTime
        Dim intWK As Integer

        With gobj日付管理
            .mint週開始 = gintIni週開始曜日
            .mint期首 = gint期首
            .mint締日 = gint締日
            For intWK = 0 To 7
                If gintType_D = 0 Then
                    ' The yyyyMMdd integer is formatted with the mask 0000/00/00 so that CDate can
                    ' parse it, then moved forward by intWK months.
                    dtStart = CDate(Format(intDate, "0000/00/00")).AddMonths(intWK)
                    dtBase = dtStart.AddMonths(-1)
                    .mintStartDate = CInt(Format(dtStart, "yyyyMMdd"))
                    .mintEndDate = CInt(Format(dtStart, "yyyyMMdd"))
                    .Fnc日付範囲取得()
                    .Fnc年月範囲取得()
                    gFromToDate(intWK).intDate_S = .mintStart月日付
                    gFromToDate(intWK).intDate_E = .mintEnd月日付
                    ' intMM is the reported year-month; fncCSV_Write_Title prints it in monthly
                    ' mode.
                    gFromToDate(intWK).intMM = .mintEnd年月度
                    ' dtEnd must be taken before the second call below, because that call
                    ' overwrites mintStart月日付.
                    dtEnd = CDate(Format(.mintStart月日付, "0000/00/00")).AddDays(-1)
                    gobj日付管理.mintStartDate = CInt(Format(dtBase, "yyyyMMdd"))
                    gobj日付管理.mintEndDate = CInt(Format(dtStart, "yyyyMMdd"))
                    gobj日付管理.Fnc日付範囲取得()
                    gobj日付管理.Fnc年月範囲取得()
                    ' Read after the second call, so this start comes from the range computed from
                    ' dtBase, not from the current period.
                    gFromToDate(intWK).intDate_SS = .mintStart月日付
                    gFromToDate(intWK).intDate_SE = CInt(Format(dtEnd, "yyyyMMdd"))
                Else
                    dtStart = CDate(Format(intDate, "0000/00/00")).AddDays(intWK * 7)
                    dtBase = dtStart.AddDays(-7)
                    .mintStartDate = CInt(Format(dtStart, "yyyyMMdd"))
                    .mintEndDate = CInt(Format(dtStart, "yyyyMMdd"))
                    .Fnc日付範囲取得()
                    .Fnc年月範囲取得()
                    gFromToDate(intWK).intDate_S = .mintStart週日付
                    gFromToDate(intWK).intDate_E = .mintEnd週日付
                    ' Weekly periods have no year-month, and the CSV heading leaves that cell
                    ' empty.
                    gFromToDate(intWK).intMM = 0
                    dtEnd = CDate(Format(.mintStart週日付, "0000/00/00")).AddDays(-1)
                    gobj日付管理.mintStartDate = CInt(Format(dtBase, "yyyyMMdd"))
                    gobj日付管理.mintEndDate = CInt(Format(dtStart, "yyyyMMdd"))
                    gobj日付管理.Fnc日付範囲取得()
                    gobj日付管理.Fnc年月範囲取得()
                    gFromToDate(intWK).intDate_SS = .mintStart週日付
                    gFromToDate(intWK).intDate_SE = CInt(Format(dtEnd, "yyyyMMdd"))
                End If
            Next
        End With

    End Sub
    ''' <summary>
    ''' Seeds gdtbMain with empty rows for the departments in scope, so departments without data
    ''' still appear. With department flag 1, the departments come from the master within the From
    ''' and To boxes; otherwise they come from the ticks in the department selection form.
    ''' </summary>
    Private Sub Sub基本テーブル作成()
        Dim intBumon_S As Integer
        Dim intBumon_E As Integer
        ' Both boxes are converted even when the free list is used, so they must hold numbers in
        ' either mode.
        intBumon_S = CInt(gFrmプリント範囲.txt部門From.Text)
        intBumon_E = CInt(gFrmプリント範囲.txt部門To.Text)
        Dim intI As Integer
        Dim intLoopMax As Integer
        Dim intBumon As Integer
        With gFrm集計明細

            If gudt項目Data(6).mintFlag = 1 Then
                gdtbBumon_Sub.Clear()
                With gobjBumon
                    .mintKaisya = gintIni会社
                    .FncBUMON_DataTable_Get_1(gdtbBumon_Sub, 0, 9999, 0, 9999, intBumon_S, intBumon_E)
                End With
                intLoopMax = gdtbBumon_Sub.Rows.Count
                For intI = 0 To intLoopMax - 1
                    intBumon = CInt(gdtbBumon_Sub.Rows(intI)("BUMON"))
                    Call SubMain_Table_Insert(intBumon)
                Next intI
            Else
                intLoopMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max
                For intI = 0 To intLoopMax - 1
                    If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                        intBumon = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                        Call SubMain_Table_Insert(intBumon)
                    End If
                Next intI
            End If



        End With

    End Sub
    ''' <summary>
    ''' Adds eight zero rows for one department: categories 0 to 6 and 8 with their names, skipping
    ''' 7. Categories in the data that fall outside these are added later by subMain_Insert. Adding
    ''' the same department twice would break the primary key, and Rows.Add would throw.
    ''' </summary>
    Private Sub SubMain_Table_Insert(ByVal intBumon As Integer)
        Dim intI As Integer
        Dim rowDep As DataRow
        Dim strBUMON As String
        With gobjBumon
            .mintKaisya = gintIni会社
            .mintCd = intBumon
            ' The name is read from gobjBumon after the check, whatever the check returned.
            .fncBumon_Check()
            strBUMON = .mstrBumon_Name
        End With

        For intI = 0 To 8
            If intI <> 7 Then
                rowDep = gdtbMain.NewRow

                rowDep("BUMON") = intBumon
                rowDep("BNAME") = strBUMON
                rowDep("HINKUBN") = intI
                Select Case intI
                    Case 0
                        rowDep("HNAME") = "中国ＯＲＧ"
                    Case 1
                        rowDep("HNAME") = "韓国ＯＲＧ"
                    Case 2
                        rowDep("HNAME") = "ＱＯＥＭ"
                    Case 3
                        rowDep("HNAME") = "国内ＯＲＧ"
                    Case 4
                        rowDep("HNAME") = "ＯＥＭ"
                    Case 5
                        rowDep("HNAME") = "Ｖ／ＢＡＹ"
                    Case 6
                        rowDep("HNAME") = "Ｕ／ＢＡＹ"
                    Case 8
                        rowDep("HNAME") = "その他"
                End Select

                gdtbMain.Rows.Add(rowDep)
            End If

        Next intI

    End Sub
#End Region
End Class
