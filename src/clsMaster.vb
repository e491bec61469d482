''' <summary>
''' A master object of the program: it holds the shared connection and gobjCommDB. The masters that
''' the program reads (部門, システム) inherit it; the others only receive the two.
''' </summary>
Public Class clsMaster
    ''' <summary>
    ''' Not opened here; it must be given an open connection before any query method of a derived
    ''' class runs.
    ''' </summary>
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public mobjcommDB As clsCommDB
End Class

''' <summary>部門マスタ</summary>
Public Class clsBumon
    Inherits clsMaster

    ''' <summary>
    ''' The company key; every query in clsBumon filters on it.
    ''' </summary>
    Public mintKaisya As Integer
    Public mintCd As Integer
    ''' <summary>
    ''' Output of fncBumon_Check: the name on a hit, "" on a miss.
    ''' </summary>
    Public mstrBumon_Name As String = ""

    '------------------------------------------------------------------------------
    '   部門の存在チェック：有れば True と名称
    '------------------------------------------------------------------------------
    Public Function fncBumon_Check() As Boolean
        ' Reset first, so a miss does not leave the previous name.
        mstrBumon_Name = ""
        Using cmd As New Npgsql.NpgsqlCommand("SELECT bumon_nm FROM mbumon WHERE kaisya = @kaisya AND bumon = @bumon", mcnnMate)
            cmd.Parameters.AddWithValue("kaisya", mintKaisya)
            cmd.Parameters.AddWithValue("bumon", mintCd)
            ' ExecuteScalar returns the first column of the first row, and Nothing when no row
            ' matches.
            Dim objName As Object = cmd.ExecuteScalar()
            If objName Is Nothing Then
                Return False
            End If
            mstrBumon_Name = CStr(objName)
        End Using
        Return True
    End Function

    '------------------------------------------------------------------------------
    '   大分類・分類・部門の範囲にある部門を dtb へ（BUMON, BUMON_NM）
    '------------------------------------------------------------------------------
    Public Sub FncBUMON_DataTable_Get_1(ByVal dtb As DataTable, ByVal intDbnri_S As Integer, ByVal intDbnri_E As Integer,
                                        ByVal intBunri_S As Integer, ByVal intBunri_E As Integer,
                                        ByVal intBumon_S As Integer, ByVal intBumon_E As Integer)
        ' All three ranges are inclusive; the quoted aliases keep the upper-case column names, so
        ' dtb gets columns named exactly BUMON and BUMON_NM.
        Using cmd As New Npgsql.NpgsqlCommand("SELECT bumon AS ""BUMON"", bumon_nm AS ""BUMON_NM"" FROM mbumon" &
                                              " WHERE kaisya = @kaisya AND dbnri BETWEEN @dbnri_s AND @dbnri_e" &
                                              " AND bunri BETWEEN @bunri_s AND @bunri_e AND bumon BETWEEN @bumon_s AND @bumon_e" &
                                              " ORDER BY bumon", mcnnMate)
            cmd.Parameters.AddWithValue("kaisya", mintKaisya)
            cmd.Parameters.AddWithValue("dbnri_s", intDbnri_S)
            cmd.Parameters.AddWithValue("dbnri_e", intDbnri_E)
            cmd.Parameters.AddWithValue("bunri_s", intBunri_S)
            cmd.Parameters.AddWithValue("bunri_e", intBunri_E)
            cmd.Parameters.AddWithValue("bumon_s", intBumon_S)
            cmd.Parameters.AddWithValue("bumon_e", intBumon_E)
            Using adp As New Npgsql.NpgsqlDataAdapter(cmd)
                ' Fill adds to whatever rows dtb already holds; clear it first to get only this
                ' query's rows.
                adp.Fill(dtb)
            End Using
        End Using
    End Sub
End Class

''' <summary>システムマスタ：会社ごとの期首（月）と締日</summary>
Public Class clsSystm
    Inherits clsMaster

    Public Structure udtSYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure

    ''' <summary>
    ''' An array of one element; only index 0 is used, and the caller sets its mintKAISYA before
    ''' calling fncシステム_get.
    ''' </summary>
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ' ReDim without Preserve resets element 0 to zeros, mintKAISYA included, so set the
        ' company again after this.
        ReDim mudtSYSTM(0)
    End Sub

    Public Function fncシステム_get() As Boolean
        Using cmd As New Npgsql.NpgsqlCommand("SELECT hajime, sime FROM msystm WHERE kaisya = @kaisya", mcnnMate)
            cmd.Parameters.AddWithValue("kaisya", mudtSYSTM(0).mintKAISYA)
            Using rdr As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                ' With no row for the company, the result is False and HAJIME and SIME keep their
                ' earlier values.
                If Not rdr.Read() Then
                    Return False
                End If
                ' GetInt32 expects integer columns; the values go to element 0 only.
                mudtSYSTM(0).mintHAJIME = rdr.GetInt32(0)
                mudtSYSTM(0).mintSIME = rdr.GetInt32(1)
            End Using
        End Using
        Return True
    End Function
End Class
