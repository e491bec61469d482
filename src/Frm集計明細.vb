''' <summary>
''' 集計明細: the aggregation dialog. The caller clears the parameters with subPara_new, sets the
''' grouping, the filters and the sums, then calls ShowDialog. The dialog shows 集計中, runs one
''' query on a background thread, puts the result in gudtOutTable_1 and closes itself. 中止 (F3)
''' sets gblnCancel, cancels the running command and closes the dialog when the query has stopped.
''' SQL is built only from the fixed column table below; every value goes in as a parameter.
''' </summary>
Public Class Frm集計明細

#Region "パラメータ"
    ''' <summary>基本パラメータ: filter From–To and group order (-1: not grouped).</summary>
    Public Structure udtPara基本
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
        Dim intGroup As Integer
    End Structure

    ''' <summary>取得・明細パラメータ: fetch this item.</summary>
    Public Structure udtPara取得
        Dim blnGetFlag As Boolean
    End Structure

    ''' <summary>ソート順パラメータ: output column name, 0 ascending / 1 descending.</summary>
    Public Structure udtParaソート
        Dim blnSort_Flag As Boolean
        Dim strSort_Name As String
        Dim intSort_Type As Integer
    End Structure

    Public gcnnMate As Npgsql.NpgsqlConnection

    Public gintDataTableNo As Integer                           '出力明細No.
    Public gintBaraType As Integer                              '売単価制御
    Public gblnFrmDisp As Boolean                               '画面表示
    Public gintTanaDate As Integer                              '棚卸日付
    Public gintH_Type As Integer                                '発注日付 0:投入予定日 1:製品上がり日
    Public gblnSIEndDate As Boolean                             '仕入終了日基準

    Public gPara基本(30) As udtPara基本
    Public gPara取得(66) As udtPara取得                          '53:仕入 66:発注
    Public gPara明細(3) As udtPara取得                           '2:原価(dkei) 3:売価(ukei)
    Public gParaソート(10) As udtParaソート
    Public gstrHINBANFrom As String = ""
    Public gstrHINBANTo As String = ""

    '--- 自由選択 (選ばれたコードの一覧)
    Public mblnTenpoFree As Boolean
    Public mintTENPO_Free_MAX As Integer
    Public mudtTENPO_SET() As Integer
    Public mblnBumonFree As Boolean
    Public mintBUMON_Free_MAX As Integer
    Public mudtBUMON_SET() As Integer
    Public mblnSiireFree As Boolean
    Public mintSIIRE_Free_MAX As Integer
    Public mudtSIIRE_SET() As Integer
    Public mblnMakerFree As Boolean
    Public mintMAKER_Free_MAX As Integer
    Public mudtMAKER_SET() As Integer
    Public mblnKisetuFree As Boolean
    Public mintKISETU_Free_MAX As Integer
    Public mudtKISETU_SET() As Integer

    Public gblnCancel As Boolean
    Public gudtOutTable_1 As New DataTable
#End Region

#Region "列テーブル"
    ''' <summary>
    ''' gPara基本 number → column of thacyu and tsiire. 1 is the date: sir_date for supply; for orders
    ''' Fnc列名 picks tonyu_date or seihin_date by gintH_Type.
    ''' </summary>
    Private Shared ReadOnly mdic列名 As New Dictionary(Of Integer, String) From {
        {1, "sir_date"}, {3, "tenpo"}, {4, "dbnri"}, {5, "bunri"}, {6, "bumon"}, {7, "siire"},
        {8, "maker"}, {9, "class_cd"}, {10, "syohin"}, {11, "tanto"}, {12, "tokui"}, {15, "report"},
        {20, "regi"}, {26, "hinban"}, {27, "color"}, {28, "size_cd"}, {29, "kisetu"}, {30, "hinkubn"}}

    Private mcmd集計 As Npgsql.NpgsqlCommand                     '実行中のコマンド (中止用)
    Private ReadOnly mobjLock As New Object
    Private mbln実行中 As Boolean

    Private Function Fnc列名(ByVal intNo As Integer, ByVal bln仕入 As Boolean) As String
        If intNo = 1 AndAlso Not bln仕入 Then
            Return If(gintH_Type = 1, "seihin_date", "tonyu_date")
        End If
        Return mdic列名(intNo)
    End Function

    Private Shared Function Fnc列型(ByVal strCol As String) As Type
        Select Case strCol
            Case "hinban" : Return GetType(String)
            Case "syohin" : Return GetType(Long)
            Case Else : Return GetType(Integer)
        End Select
    End Function

    ''' <summary>The ticked codes when the number has a free set switched on, else Nothing.</summary>
    Private Function Fnc自由選択(ByVal intNo As Integer) As Integer()
        Select Case intNo
            Case 3 : If mblnTenpoFree Then Return Fnc選択コード(mudtTENPO_SET, mintTENPO_Free_MAX)
            Case 6 : If mblnBumonFree Then Return Fnc選択コード(mudtBUMON_SET, mintBUMON_Free_MAX)
            Case 7 : If mblnSiireFree Then Return Fnc選択コード(mudtSIIRE_SET, mintSIIRE_Free_MAX)
            Case 8 : If mblnMakerFree Then Return Fnc選択コード(mudtMAKER_SET, mintMAKER_Free_MAX)
            Case 29 : If mblnKisetuFree Then Return Fnc選択コード(mudtKISETU_SET, mintKISETU_Free_MAX)
        End Select
        Return Nothing
    End Function

    Private Shared Function Fnc選択コード(ByVal intSet() As Integer, ByVal intMax As Integer) As Integer()
        Dim intCd(intMax - 1) As Integer
        If intMax > 0 Then Array.Copy(intSet, intCd, intMax)
        Return intCd
    End Function
#End Region

#Region "Sub subPara_new"
    ''' <summary>Resets every parameter: no filter, no group, nothing fetched, no sort, no free set.</summary>
    Public Sub subPara_new()
        Dim intI As Integer
        gintDataTableNo = 1
        gintBaraType = 0
        gblnFrmDisp = True
        gintTanaDate = 0
        gintH_Type = 0
        gblnSIEndDate = False
        For intI = 0 To UBound(gPara基本)
            gPara基本(intI).blnWhereFlag = False
            gPara基本(intI).lngFrom = 0
            gPara基本(intI).lngTo = 0
            gPara基本(intI).intGroup = -1
        Next
        For intI = 0 To UBound(gPara取得)
            gPara取得(intI).blnGetFlag = False
        Next
        For intI = 0 To UBound(gPara明細)
            gPara明細(intI).blnGetFlag = False
        Next
        For intI = 0 To UBound(gParaソート)
            gParaソート(intI).blnSort_Flag = False
            gParaソート(intI).strSort_Name = ""
            gParaソート(intI).intSort_Type = 0
        Next
        gstrHINBANFrom = ""
        gstrHINBANTo = ""
        mblnTenpoFree = False : mintTENPO_Free_MAX = 0 : ReDim mudtTENPO_SET(-1)
        mblnBumonFree = False : mintBUMON_Free_MAX = 0 : ReDim mudtBUMON_SET(-1)
        mblnSiireFree = False : mintSIIRE_Free_MAX = 0 : ReDim mudtSIIRE_SET(-1)
        mblnMakerFree = False : mintMAKER_Free_MAX = 0 : ReDim mudtMAKER_SET(-1)
        mblnKisetuFree = False : mintKISETU_Free_MAX = 0 : ReDim mudtKISETU_SET(-1)
        gblnCancel = False
    End Sub
#End Region

#Region "Sub subSQL作成"
    ''' <summary>
    ''' Builds the query into cmd and the empty output table into dtbOut: the grouped columns in
    ''' intGroup order as G + column, then the sums; the filters; the sort (or the group order).
    ''' 品番 is compared and ordered with COLLATE "C" (plain code order).
    ''' </summary>
    Private Sub subSQL作成(ByVal cmd As Npgsql.NpgsqlCommand, ByVal dtbOut As DataTable)
        Dim bln仕入 As Boolean = gPara取得(53).blnGetFlag       'False: 発注 (66)
        Dim strSum As String = If(bln仕入, "SIRALL_", "HACYU_S_")
        Dim lstSelect As New List(Of String)
        Dim lstGroup As New List(Of String)
        Dim lstWhere As New List(Of String)
        Dim lstOrder As New List(Of String)
        Dim lstNo As New List(Of Integer)
        Dim strCol As String
        Dim strExpr As String
        Dim strName As String
        Dim intCd() As Integer

        '--- グループ列 (intGroup 順)
        For Each intNo As Integer In mdic列名.Keys
            If gPara基本(intNo).intGroup >= 0 Then lstNo.Add(intNo)
        Next
        lstNo.Sort(Function(a, b) If(gPara基本(a).intGroup = gPara基本(b).intGroup, a.CompareTo(b), gPara基本(a).intGroup.CompareTo(gPara基本(b).intGroup)))
        For Each intNo As Integer In lstNo
            strCol = Fnc列名(intNo, bln仕入)
            strExpr = If(Fnc列型(strCol) Is GetType(String), strCol & " COLLATE ""C""", strCol)
            strName = "G" & strCol.ToUpper()
            lstSelect.Add(strExpr & " AS """ & strName & """")
            lstGroup.Add(strExpr)
            dtbOut.Columns.Add(strName, Fnc列型(strCol))
        Next

        '--- 集計列
        If gPara明細(2).blnGetFlag Then
            lstSelect.Add("COALESCE(SUM(dkei), 0) AS """ & strSum & "DKEI""")
            dtbOut.Columns.Add(strSum & "DKEI", GetType(Decimal))
        End If
        If gPara明細(3).blnGetFlag Then
            lstSelect.Add("COALESCE(SUM(ukei), 0) AS """ & strSum & "UKEI""")
            dtbOut.Columns.Add(strSum & "UKEI", GetType(Decimal))
        End If

        '--- 抽出条件
        For Each intNo As Integer In mdic列名.Keys
            strCol = Fnc列名(intNo, bln仕入)
            intCd = Fnc自由選択(intNo)
            If intCd IsNot Nothing Then
                lstWhere.Add(strCol & " = ANY(@s" & intNo & ")")
                cmd.Parameters.Add("s" & intNo, NpgsqlTypes.NpgsqlDbType.Array Or NpgsqlTypes.NpgsqlDbType.Integer).Value = intCd
            ElseIf gPara基本(intNo).blnWhereFlag Then
                If intNo = 26 Then
                    lstWhere.Add(strCol & " COLLATE ""C"" BETWEEN @f26 AND @t26")
                    cmd.Parameters.Add("f26", NpgsqlTypes.NpgsqlDbType.Text).Value = If(gstrHINBANFrom, "")
                    cmd.Parameters.Add("t26", NpgsqlTypes.NpgsqlDbType.Text).Value = If(gstrHINBANTo, "")
                Else
                    lstWhere.Add(strCol & " BETWEEN @f" & intNo & " AND @t" & intNo)
                    cmd.Parameters.Add("f" & intNo, NpgsqlTypes.NpgsqlDbType.Bigint).Value = gPara基本(intNo).lngFrom
                    cmd.Parameters.Add("t" & intNo, NpgsqlTypes.NpgsqlDbType.Bigint).Value = gPara基本(intNo).lngTo
                End If
            End If
        Next
        '--- 仕入終了日基準: 期間の終わりまでに仕入が終わっていない発注
        If Not bln仕入 AndAlso gblnSIEndDate AndAlso gPara基本(1).blnWhereFlag Then
            lstWhere.Add("(siend_date IS NULL OR siend_date > @siend)")
            cmd.Parameters.Add("siend", NpgsqlTypes.NpgsqlDbType.Bigint).Value = gPara基本(1).lngTo
        End If

        '--- ソート順 (出力列名のみ)
        For intI As Integer = 1 To UBound(gParaソート)
            With gParaソート(intI)
                If .blnSort_Flag AndAlso Not String.IsNullOrEmpty(.strSort_Name) AndAlso dtbOut.Columns.Contains(.strSort_Name) Then
                    lstOrder.Add("""" & dtbOut.Columns(.strSort_Name).ColumnName & """" & If(.intSort_Type = 1, " DESC", " ASC"))
                End If
            End With
        Next
        If lstOrder.Count = 0 Then
            For Each strExpr In lstGroup
                lstOrder.Add(strExpr)
            Next
        End If

        cmd.CommandText = "SELECT " & String.Join(", ", lstSelect) &
            " FROM " & If(bln仕入, "tsiire", "thacyu") &
            If(lstWhere.Count > 0, " WHERE " & String.Join(" AND ", lstWhere), "") &
            If(lstGroup.Count > 0, " GROUP BY " & String.Join(", ", lstGroup), "") &
            If(lstOrder.Count > 0, " ORDER BY " & String.Join(", ", lstOrder), "")
    End Sub
#End Region

#Region "Handles イベント"
    ''' <summary>Each ShowDialog starts one query.</summary>
    Private Sub Frm集計明細_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible AndAlso Not mbln実行中 Then
            mbln実行中 = True
            gblnCancel = False
            lbl集計中.Text = "集計中"
            btn中止.Enabled = True
            bgw集計.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>Background thread: runs the query and reads the rows into a new table.</summary>
    Private Sub bgw集計_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw集計.DoWork
        Dim dtbOut As New DataTable
        Using cmd As New Npgsql.NpgsqlCommand()
            cmd.Connection = gcnnMate
            cmd.CommandTimeout = 0                              '中止で止める
            subSQL作成(cmd, dtbOut)
            SyncLock mobjLock
                mcmd集計 = cmd
            End SyncLock
            Try
                Using rdr As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                    Dim objRow(rdr.FieldCount - 1) As Object
                    While Not gblnCancel AndAlso rdr.Read()
                        rdr.GetValues(objRow)
                        dtbOut.Rows.Add(objRow)
                    End While
                End Using
            Finally
                SyncLock mobjLock
                    mcmd集計 = Nothing
                End SyncLock
            End Try
        End Using
        e.Result = dtbOut
    End Sub

    ''' <summary>UI thread, after the query: keep the result (or report the error) and close.</summary>
    Private Sub bgw集計_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw集計.RunWorkerCompleted
        mbln実行中 = False
        If e.Error IsNot Nothing Then
            If Not gblnCancel Then
                gblnCancel = True
                MsgBox("集計できませんでした。" & vbCrLf & e.Error.Message, MsgBoxStyle.Exclamation)
            End If
        ElseIf Not gblnCancel Then
            gudtOutTable_1 = CType(e.Result, DataTable)
        End If
        Me.Close()
    End Sub

    Private Sub btn中止_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn中止.Click
        Call sub中止()
    End Sub

    Private Sub Frm集計明細_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 Then
            e.Handled = True
            Call sub中止()
        End If
    End Sub

    ''' <summary>While the query runs the dialog stays open: closing means 中止, and the close follows the query.</summary>
    Private Sub Frm集計明細_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If mbln実行中 Then
            e.Cancel = True
            Call sub中止()
        End If
    End Sub
#End Region

#Region "Sub 中止"
    ''' <summary>Sets gblnCancel and asks the server to cancel the running command.</summary>
    Private Sub sub中止()
        If Not mbln実行中 Then Exit Sub
        gblnCancel = True
        btn中止.Enabled = False
        lbl集計中.Text = "中止中"
        SyncLock mobjLock
            If mcmd集計 IsNot Nothing Then
                Try
                    mcmd集計.Cancel()
                Catch
                    ' the reader loop also stops on gblnCancel
                End Try
            End If
        End SyncLock
    End Sub
#End Region

End Class
