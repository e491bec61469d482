''' <summary>
''' Common services of the program: the common settings file, the database connection, the server
''' date, the messages, the save-file dialog and the CSV writer, and the print sequence number.
''' </summary>
Public Class clsCommDB

    ''' <summary>
    ''' Folder prefix of the settings file; mstr初期設定_File is added to it directly and starts with a
    ''' backslash, so give it without a trailing one, and set it before pfc共通開始 or psb共通終了 is
    ''' called.
    ''' </summary>
    Public mstrPATH As String
    ''' <summary>
    ''' Filled by pfc共通開始 and written back whole by psb共通終了; pfcDBOpen takes its connection string
    ''' from here, so pfc共通開始 must succeed first.
    ''' </summary>
    Public Xml初期設定 As Xml初期設定Data
    ''' <summary>
    ''' Created and opened by pfcDBOpen; pfcGetSysdate and FncGET_MSG run their queries on it, so
    ''' they need a successful pfcDBOpen before them.
    ''' </summary>
    Public mcnnMate As Npgsql.NpgsqlConnection

    ''' <summary>
    ''' Both values are the server's text parsed to Integer, so leading zeros are lost: the time
    ''' "093005" becomes 93005.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String
    ''' <summary>
    ''' Loaded from XmlPrintSEQ and saved back to it, so the print sequence carries on across runs.
    ''' </summary>
    Public mintPrintSEQ_999 As Integer

    ''' <summary>
    ''' Inputs of pfcCSV_Write_Main, except mstrCSV_Write_File_Name and mintCSV_Write_Status, which
    ''' are its outputs; mstrCSV_Write_Path is both read and rewritten.
    ''' </summary>
    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    ''' <summary>
    ''' The chosen file; pfcCSV_Write_Item writes to it, and the report form also uses it as the PDF
    ''' target.
    ''' </summary>
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    ''' <summary>
    ''' Relative to mstrPATH; the same file is both read and overwritten.
    ''' </summary>
    Private mstr初期設定_File As String = "\INI\共通設定.xml"
    ''' <summary>
    ''' One encoding for the settings file and the CSV output alike.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Built once per instance and used to deserialize and to serialize.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(Xml初期設定Data))

    ''' <summary>
    ''' The common settings. XmlSerializer uses the field names as element names.
    ''' Xmlオラクル holds the database connection string.
    ''' </summary>
    Public Structure Xml初期設定Data
        Dim Xml会社 As String
        Dim Xml店舗 As String
        Dim Xml名称 As String
        Dim Xml端末 As String
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As String
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As String
        Dim Xml担当Level As String
        Dim XmlメンテMode As String
        Dim Xml実行チェック As String
        Dim XmlSuperPassWord As String
        Dim XmlPrintNo As String
        Dim Xml検索 As String
        Dim Xml処理店舗 As String
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As String
        Dim Xml下代表示 As String
        Dim XmlPrintSEQ As String
    End Structure

#Region "共通開始・終了"
    '------------------------------------------------------------------------------
    '   共通設定ファイルを読む（読めない時は False）
    '------------------------------------------------------------------------------
    Public Function pfc共通開始() As Boolean
        ' Any failure, such as a missing file or XML that does not match the structure, gives
        ' False instead of an exception; Xml初期設定 is then left as it was.
        Try
            Using sr As New System.IO.StreamReader(mstrPATH & mstr初期設定_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), Xml初期設定Data)
            End Using
            ' Val reads only a leading number, so "12" gives 12 and an empty or non-numeric value
            ' gives 0.
            mintPrintSEQ_999 = CInt(Val(Xml初期設定.XmlPrintSEQ))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------
    '   共通設定ファイルへ書き戻す
    '------------------------------------------------------------------------------
    Public Sub psb共通終了()
        ' Format "0" writes the plain integer, e.g. 7 as "7", which Val in pfc共通開始 reads back to
        ' the same value.
        Xml初期設定.XmlPrintSEQ = Format(mintPrintSEQ_999, "0")
        ' False replaces the whole file, so every field of Xml初期設定 is saved with its value in
        ' memory; there is no Try here, so I/O errors reach the caller.
        Using sw As New System.IO.StreamWriter(mstrPATH & mstr初期設定_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub
#End Region

#Region "データベース"
    Public Function pfcDBOpen() As Boolean
        Try
            ' Both a malformed connection string and a failed Open end in False; after a failed
            ' Open, mcnnMate still refers to the unopened connection.
            mcnnMate = New Npgsql.NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------------
    '   サーバー日付（yyyyMMdd）と時刻（HHmmss）
    '------------------------------------------------------------------------------
    Public Sub pfcGetSysdate()
        ' Both values come from now() in one statement, so date and time are the server's and
        ' belong to the same instant.
        Using cmd As New Npgsql.NpgsqlCommand("SELECT to_char(now(), 'YYYYMMDD'), to_char(now(), 'HH24MISS')", mcnnMate)
            Using rdr As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                rdr.Read()
                mintSYSDATE = CInt(rdr.GetString(0))
                mintSYSDATE_Time = CInt(rdr.GetString(1))
            End Using
        End Using
    End Sub

    '------------------------------------------------------------------------------
    '   メッセージ取得：最初に見つかったものを mstrMsg_1 へ
    '------------------------------------------------------------------------------
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' Cleared first, so a miss leaves "" and not an earlier message.
        mstrMsg_1 = ""
        ' Both bounds are inclusive and only the first row is read, so the lowest numbered message
        ' wins: for 10 to 20 with messages 12 and 15, it gets 12.
        Using cmd As New Npgsql.NpgsqlCommand("SELECT msg FROM mmsg WHERE msg_no BETWEEN @f AND @t ORDER BY msg_no", mcnnMate)
            cmd.Parameters.AddWithValue("f", intFrom)
            cmd.Parameters.AddWithValue("t", intTo)
            Using rdr As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                If rdr.Read() Then
                    mstrMsg_1 = rdr.GetString(0)
                    Return True
                End If
            End Using
        End Using
        Return False
    End Function
#End Region

#Region "ＣＳＶ書込み"
    '------------------------------------------------------------------------------
    '   書込みファイル名取得
    '   mintCSV_Write_Status  0:選択 1:取消 2:拡張子違い その他:失敗
    '------------------------------------------------------------------------------
    Public Sub pfcCSV_Write_Main()
        ' Any exception, including one from the dialog, gives status 9.
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' Cancel, or closing the dialog, gives status 1.
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                ElseIf Not dlg.FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                    mintCSV_Write_Status = 2
                Else
                    mstrCSV_Write_File_Name = dlg.FileName
                    ' Remembered, so the next dialog opens in the folder just used.
                    mstrCSV_Write_Path = System.IO.Path.GetDirectoryName(dlg.FileName)
                    mintCSV_Write_Status = 0
                End If
            End Using
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
    End Sub

    '------------------------------------------------------------------------------
    '   一行書込み（blnAppend False で新規作成）
    '------------------------------------------------------------------------------
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            ' False truncates or creates the file and True appends; the file is opened and closed
            ' on every call, so each row is on disk when the call returns.
            Using sw As New System.IO.StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                ' The data is written as given, without quoting, followed by CRLF.
                sw.Write(strData & vbCrLf)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
