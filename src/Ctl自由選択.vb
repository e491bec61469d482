''' <summary>
''' A free-selection list of the range form: one "code name" line per master row, every row
''' ticked when loaded. Unticking a row clears its flag in the derived class's SET array, which
''' the caller reads (XXX_Max rows, .intCd and the selection flag).
''' </summary>
Public MustInherit Class Ctl自由選択
    Inherits CheckedListBox

    ''' <summary>Got/Lost の番号 (101 店舗 102 部門 103 仕入 104 メーカー 105 季節)</summary>
    Public mintGotNo As Integer

    ''' <summary>
    ''' Codes in the same order as Items, so an item's index finds its code in OnItemCheck.
    ''' </summary>
    Private mlstCd As New List(Of Integer)

    Public Sub New()
        ' A single click ticks or unticks a row, raising ItemCheck and so updating the SET array.
        Me.CheckOnClick = True
        Me.MultiColumn = True
        Me.ColumnWidth = 190
        ' Keeps the exact height the form gives through SetBounds instead of rounding to whole
        ' rows.
        Me.IntegralHeight = False
    End Sub

    ''' <summary>
    ''' Reads code (column 0) and name (column 1) with strSQL, already ordered by code, and ticks
    ''' every row.
    ''' </summary>
    Public Sub sub読込(ByVal cnnMate As Npgsql.NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray prmList() As Npgsql.NpgsqlParameter)
        Dim lstNm As New List(Of String)
        Dim intI As Integer

        mlstCd.Clear()
        Using cmd As New Npgsql.NpgsqlCommand(strSQL, cnnMate)
            ' With no parameters the ParamArray is empty and nothing is added.
            cmd.Parameters.AddRange(prmList)
            Using rdr As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    ' Column 0 must convert to Integer and column 1 to String; the name is trimmed
                    ' for display.
                    mlstCd.Add(CInt(rdr(0)))
                    lstNm.Add(CStr(rdr(1)).Trim)
                End While
            End Using
        End Using

        ' BeginUpdate stops repainting while the rows are added; EndUpdate repaints once.
        Me.BeginUpdate()
        Me.Items.Clear()
        ' The derived class sizes its SET array before any entry is written; zero rows give Max 0
        ' and an empty array.
        Call sub件数設定(mlstCd.Count)
        For intI = 0 To mlstCd.Count - 1
            ' Entry intI is written before item intI is added, so both start selected and stay
            ' aligned by index.
            Call sub項目設定(intI, mlstCd(intI), True)
            ' Display text is code, space, name: code 12 and name "North" show as "12 North".
            Me.Items.Add(CStr(mlstCd(intI)) & " " & lstNm(intI), True)
        Next
        Me.EndUpdate()
    End Sub

    Protected Overrides Sub OnItemCheck(ByVal ice As ItemCheckEventArgs)
        MyBase.OnItemCheck(ice)
        If ice.Index < mlstCd.Count Then
            ' NewValue is the state about to be applied while CurrentValue is still the old one,
            ' so unticking stores False.
            Call sub項目設定(ice.Index, mlstCd(ice.Index), ice.NewValue = CheckState.Checked)
        End If
    End Sub

    ''' <summary>XXX_Max を設定し SET 配列を intMax 件にする</summary>
    Protected MustOverride Sub sub件数設定(ByVal intMax As Integer)

    ''' <summary>SET 配列の intI 件目にコードと選択フラグを設定する</summary>
    Protected MustOverride Sub sub項目設定(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)

End Class

Public Structure udt店舗選択
    Dim intCd As Integer
    ''' <summary>
    ''' True while the row is ticked; written by Ctl店舗選択 through sub項目設定.
    ''' </summary>
    Dim blnTSEL As Boolean
End Structure

Public Structure udt部門選択
    Dim intCd As Integer
    Dim blnBSEL As Boolean
End Structure

''' <summary>仕入先・メーカー・季節の一件</summary>
Public Structure udt自由選択
    Dim intCd As Integer
    Dim blnSEL As Boolean
End Structure

Public Class Ctl店舗選択
    Inherits Ctl自由選択
    Public mintTenpo_Max As Integer
    ''' <summary>
    ''' Empty until the first load; after it the length equals mintTenpo_Max.
    ''' </summary>
    Public mudtTENPO_SET(-1) As udt店舗選択

    Protected Overrides Sub sub件数設定(ByVal intMax As Integer)
        mintTenpo_Max = intMax
        ' ReDim without Preserve drops the previous selection; intMax 0 gives ReDim (-1), an empty
        ' array.
        ReDim mudtTENPO_SET(intMax - 1)
    End Sub
    Protected Overrides Sub sub項目設定(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mudtTENPO_SET(intI).intCd = intCd
        mudtTENPO_SET(intI).blnTSEL = blnSEL
    End Sub
End Class

Public Class Ctl部門選択
    Inherits Ctl自由選択
    Public mintBumon_Max As Integer
    ''' <summary>
    ''' Same pattern as the shop list: the length follows mintBumon_Max after each load.
    ''' </summary>
    Public mudtBUMON_SET(-1) As udt部門選択

    Protected Overrides Sub sub件数設定(ByVal intMax As Integer)
        mintBumon_Max = intMax
        ReDim mudtBUMON_SET(intMax - 1)
    End Sub
    Protected Overrides Sub sub項目設定(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mudtBUMON_SET(intI).intCd = intCd
        mudtBUMON_SET(intI).blnBSEL = blnSEL
    End Sub
End Class

Public Class Ctl仕入選択
    Inherits Ctl自由選択
    Public mintSiire_Max As Integer
    Public mudtSiire_SET(-1) As udt自由選択

    Protected Overrides Sub sub件数設定(ByVal intMax As Integer)
        mintSiire_Max = intMax
        ReDim mudtSiire_SET(intMax - 1)
    End Sub
    Protected Overrides Sub sub項目設定(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mudtSiire_SET(intI).intCd = intCd
        mudtSiire_SET(intI).blnSEL = blnSEL
    End Sub
End Class

Public Class Ctlメーカー選択
    Inherits Ctl自由選択
    Public mintmaker_Max As Integer
    Public mudtmaker_SET(-1) As udt自由選択

    Protected Overrides Sub sub件数設定(ByVal intMax As Integer)
        mintmaker_Max = intMax
        ReDim mudtmaker_SET(intMax - 1)
    End Sub
    Protected Overrides Sub sub項目設定(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mudtmaker_SET(intI).intCd = intCd
        mudtmaker_SET(intI).blnSEL = blnSEL
    End Sub
End Class

Public Class Ctl季節選択
    Inherits Ctl自由選択
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET(-1) As udt自由選択

    Protected Overrides Sub sub件数設定(ByVal intMax As Integer)
        mintKisetu_Max = intMax
        ReDim mudtKISETU_SET(intMax - 1)
    End Sub
    Protected Overrides Sub sub項目設定(ByVal intI As Integer, ByVal intCd As Integer, ByVal blnSEL As Boolean)
        mudtKISETU_SET(intI).intCd = intCd
        mudtKISETU_SET(intI).blnSEL = blnSEL
    End Sub
End Class
