''' <summary>
''' 設定 (Shift+F5): chooses this program's printer among the installed ones. OK saves it as
''' Xmlプリンター in the screen definition file and sets gstrPrinterNm; cancel changes nothing.
''' </summary>
Public Class FrmSK5034_設定
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbPrinter As New ComboBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    ''' <summary>
    ''' The definition file is read and rewritten in Shift_JIS, so its encoding stays the same.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' One serializer for XmlData serves both the read and the write in btnOK_Click.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmSK5034.XmlData))

    Public Sub New()
        Dim lblPrinter As New Label

        Me.Text = gstrPGMID & " 設定"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(420, 110)
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel

        lblPrinter.Text = "プリンター:"
        lblPrinter.SetBounds(12, 20, 80, 20)
        cmbPrinter.DropDownStyle = ComboBoxStyle.DropDownList
        cmbPrinter.SetBounds(95, 17, 310, 20)
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(230, 65, 85, 28)
        btnCancel.Text = "キャンセル"
        ' Cancel closes with DialogResult.Cancel; OK has none preset and sets OK only after the
        ' file is written.
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.SetBounds(320, 65, 85, 28)
        Me.Controls.AddRange(New Control() {lblPrinter, cmbPrinter, btnOK, btnCancel})
    End Sub

    Private Sub FrmSK5034_設定_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strCurrent As String = gstrPrinterNm

        If strCurrent = "" Then
            ' With no printer chosen yet, the system's default printer is preselected.
            strCurrent = New System.Drawing.Printing.PrinterSettings().PrinterName
        End If
        For Each strPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbPrinter.Items.Add(strPrinter)
        Next
        ' If the name is not among the installed printers nothing is selected, and OK does nothing
        ' until one is picked.
        cmbPrinter.SelectedItem = strCurrent
    End Sub

    '------------------------------------------------------------------------------
    '   選んだプリンターを画面定義ファイルへ保存
    '------------------------------------------------------------------------------
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim xml画面定義 As mFrmSK5034.XmlData

        If cmbPrinter.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Using sr As New System.IO.StreamReader(strFile, Shift_JIS)
            ' The whole file is deserialized so that only the printer changes and every other
            ' setting is written back as read.
            xml画面定義 = CType(serializer.Deserialize(sr), mFrmSK5034.XmlData)
        End Using
        xml画面定義.Xmlプリンター = CStr(cmbPrinter.SelectedItem)
        ' False overwrites the file instead of appending.
        Using sw As New System.IO.StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(sw, xml画面定義)
        End Using
        ' The global changes only after the write has succeeded, so an exception while saving
        ' leaves it as it was.
        gstrPrinterNm = xml画面定義.Xmlプリンター
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
