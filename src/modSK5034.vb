''' <summary>
''' Globals of SK5034: the settings copied from the common settings file, the screen definition
''' arrays, the shared objects and sub-forms, and the work tables of the fetch.
''' </summary>
Public Module modSK5034

    ''' <summary>
    ''' Program ID of this screen, a constant unlike the name and version below it.
    ''' </summary>
    Public Const gstrPGMID As String = "SK5034"
    Public gstrName As String = "発注進行表"
    Public gstrVER As String = "Ver 1.00"
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String

    '--- 共通設定ファイルの値
    Public gintIni会社 As Integer
    ''' <summary>
    ''' Each gxxIni value matches the field of clsCommDB.Xml初期設定Data with the same suffix; the XML
    ''' keeps every field as a string, so the Integer, Long and Boolean ones here need converting
    ''' when copied.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    ''' <summary>
    ''' Matches the connection string field that pfcDBOpen passes to Npgsql.
    ''' </summary>
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    ''' <summary>
    ''' Matches Xml実行チェック, kept here as a Boolean.
    ''' </summary>
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer

    '--- 実行条件
    Public gint処理タイプ As Integer
    Public gintType_D As Integer
    Public gintType_S As Integer
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    ''' <summary>
    ''' mFrmRptPrint reads this: 1 shows the report, 2 prints it and 3 exports a PDF; any other
    ''' value runs the report and leaves the form open and empty.
    ''' </summary>
    Public gintPrintType As Integer
    ''' <summary>
    ''' Passed to Document.Print only when gintPrintType is 2.
    ''' </summary>
    Public gstrPrinterNm As String = ""

    '--- ファンクションキーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black

    '--- 共通オブジェクト
    Public mcnnMate As New Npgsql.NpgsqlConnection
    ''' <summary>
    ''' The single common object; mFrmRptPrint reads the print sequence and the output file name
    ''' from it.
    ''' </summary>
    Public gobjCommDB As New clsCommDB
    ''' <summary>
    ''' Plain clsMaster objects carry only the connection and gobjCommDB; only gobjBumon and
    ''' gobjSystm have query methods.
    ''' </summary>
    Public gobjTenpo As New clsMaster
    Public gobjDbnri As New clsMaster
    Public gobjBunri As New clsMaster
    Public gobjBumon As New clsBumon
    Public gobjTanto As New clsMaster
    Public gobjSiire As New clsMaster
    Public gobjMaker As New clsMaster
    Public gobjSyohn As New clsMaster
    Public gobjKmf As New clsMaster
    Public gobjClass As New clsMaster
    Public gobjRegmf As New clsMaster
    Public gobjSystm As New clsSystm
    Public gFrmMs_Get As New clsMaster
    ''' <summary>
    ''' One shared instance, so each range call overwrites its earlier results.
    ''' </summary>
    Public gobj日付管理 As New cls日付管理
    ''' <summary>
    ''' Both forms are created once, when the module is first used, and every later use gets the
    ''' same instance.
    ''' </summary>
    Public gFrm集計明細 As New Frm集計明細
    Public gFrmプリント範囲 As New Frmプリント範囲

    '--- 作業テーブル
    Public gdtbMain As New DataTable
    Public gdtbSUB As New DataTable
    Public gdtbBumon_Sub As New DataTable
    Public intHinban_Count As Integer
    Public intHinban_CountT As Integer
    Public intHinkubn_Back As Integer
    Public intBumon_Back As Integer

    '--- 画面定義
    Public gudt項目Data(23) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
    ''' <summary>
    ''' A single current row, overwritten for each fetched row before it is merged.
    ''' </summary>
    Public gItemData As udtItemData
    Public gFromToDate(7) As udtFromToDate

    ''' <summary>One entry of the range form (a row of the screen definition).</summary>
    Public Structure udt項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        ''' <summary>
        ''' The initial From/To values, kept in both string and Long form.
        ''' </summary>
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        ''' <summary>
        ''' Used the same way as NnsTextBox.mintNnsMaxByte when copied to it: a Shift_JIS byte
        ''' limit, 0 meaning none.
        ''' </summary>
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    ''' <summary>A check-box or radio-button group of the range form.</summary>
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' Eight numbered items follow, each with the same five fields: flag, X, Y, caption and
        ''' checked state.
        ''' </summary>
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
        Dim mblnchkNm7Flag As Boolean
        Dim mintchkNm7_X As Integer
        Dim mintchkNm7_Y As Integer
        Dim mstrchkNm7 As String
        Dim mblnchkNm7_Chk As Boolean
        Dim mblnchkNm8Flag As Boolean
        Dim mintchkNm8_X As Integer
        Dim mintchkNm8_Y As Integer
        Dim mstrchkNm8 As String
        Dim mblnchkNm8_Chk As Boolean
    End Structure

    ''' <summary>
    ''' Thirty header names, from mstrHeaderNm1 to mstrHeaderNm30.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    ''' <summary>One comma-separated part of the command line.</summary>
    Public Structure udtCommandData
        Dim mstrCommand As String
    End Structure

    ''' <summary>The fetched row being merged into gdtbSUB or gdtbMain.</summary>
    Public Structure udtItemData
        Dim intBumon As Integer
        Dim intHinkubn As Integer
        Dim strHinban As String
        ''' <summary>
        ''' Decimal, so sums of these amounts build up without binary floating-point rounding.
        ''' </summary>
        Dim decDkei As Decimal
        Dim decUkei As Decimal
    End Structure

    ''' <summary>One period (yyyyMMdd): its range, the range before it, and its closing month.</summary>
    Public Structure udtFromToDate
        ''' <summary>
        ''' Integer dates in yyyyMMdd form sort in the same order as the dates, so they can be
        ''' compared or used in a range directly.
        ''' </summary>
        Dim intDate_S As Integer
        Dim intDate_E As Integer
        Dim intDate_SS As Integer
        Dim intDate_SE As Integer
        Dim intMM As Integer
    End Structure

End Module
