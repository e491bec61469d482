' A plain stand-in for the commercial report engine DataDynamics ActiveReports, written from the callers.
' The report: fields, sections read from the layout (.rpx), and Run, which takes the records from
' FetchData and lays the sections out on pages (the Document).

''' <summary>
''' 帳票の基底クラス
''' </summary>
Public Class ActiveReport

    ''' <summary>最初の FetchData の前に 1 回発生する</summary>
    Public Event DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>1 レコードごとに発生する。EOF を True にするとデータの終わり</summary>
    Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

    Public Class FetchEventArgs
        Inherits System.EventArgs
        Public EOF As Boolean = True
    End Class

    Public ReadOnly Property Fields As New FieldCollection
    Public ReadOnly Property Sections As New SectionCollection
    ''' <summary>Run で組まれた頁</summary>
    Public ReadOnly Property Document As New Document

    '--- レイアウトの頁設定 (インチ)
    Private msngMarginLeft As Single
    Private msngMarginTop As Single
    Private msngMarginRight As Single
    Private msngMarginBottom As Single
    ''' <summary>
    ''' One font name, read from the layout's root element, is used for every text item of the
    ''' report; in ActiveReports each control carries its own font.
    ''' </summary>
    Private mstrFontName As String = ""

    '--- 頁組みの状態
    Private mobjPage As Page
    Private msngY As Single
    Private mblnPageBody As Boolean             '頁にヘッダー以外のセクションが置かれた
    Private mobjOpenGroup As GroupHeader        '続いているグループ (Nothing: なし)

#Region "レイアウト"
    ''' <summary>
    ''' type のアセンブリに埋め込まれたレイアウト (.rpx) を読み、セクションとコントロールを作る
    ''' </summary>
    Public Sub LoadLayout(ByVal type As System.Type, ByVal resourceName As String)
        Dim xDoc As New System.Xml.XmlDocument
        Using stmLayout As System.IO.Stream = type.Assembly.GetManifestResourceStream(resourceName)
            If stmLayout Is Nothing Then
                Throw New System.IO.FileNotFoundException("帳票レイアウトがありません: " & resourceName)
            End If
            xDoc.Load(stmLayout)
        End Using

        Dim xRoot As System.Xml.XmlElement = xDoc.DocumentElement
        Document.PageWidth = modLayout.AttrSng(xRoot, "PaperWidth")
        Document.PageHeight = modLayout.AttrSng(xRoot, "PaperHeight")
        msngMarginLeft = modLayout.AttrSng(xRoot, "MarginLeft")
        msngMarginTop = modLayout.AttrSng(xRoot, "MarginTop")
        msngMarginRight = modLayout.AttrSng(xRoot, "MarginRight")
        msngMarginBottom = modLayout.AttrSng(xRoot, "MarginBottom")
        mstrFontName = xRoot.GetAttribute("FontName")

        Sections.Clear()
        For Each xSection As System.Xml.XmlNode In xRoot.SelectNodes("Section")
            Sections.Add(Section.Create(CType(xSection, System.Xml.XmlElement)))
        Next
    End Sub
#End Region

#Region "実行"
    ''' <summary>
    ''' DataInitialize, FetchData (EOF まで) を発生させ、セクションを頁に組む
    ''' </summary>
    Public Sub Run()
        Dim objArgs As New FetchEventArgs
        Dim objHeader As GroupHeader = FncSection(Of GroupHeader)()
        Dim objFooter As GroupFooter = FncSection(Of GroupFooter)()
        Dim objGroupValue As Object = Nothing

        Document.Pages.Clear()
        Document.Bookmarks.Clear()
        mobjPage = Nothing
        mobjOpenGroup = Nothing

        ' Only DataInitialize, FetchData and each section's Format are raised here; ActiveReports
        ' also raises report events such as ReportStart and ReportEnd around the run.
        RaiseEvent DataInitialize(Me, System.EventArgs.Empty)

        SubNewPage()
        SubPlace(FncSection(Of ReportHeader)())

        Do
            objArgs.EOF = True
            RaiseEvent FetchData(Me, objArgs)
            If objArgs.EOF Then Exit Do

            SubBind()

            'グループの切り替え
            If objHeader IsNot Nothing Then
                Dim objValue As Object = FncFieldValue(objHeader.DataField)
                If mobjOpenGroup Is Nothing OrElse Not Object.Equals(objValue, objGroupValue) Then
                    If mobjOpenGroup IsNot Nothing Then
                        SubPlaceGroupFooter(objFooter)
                        If objHeader.NewPageBefore Then SubNewPage()
                    End If
                    objGroupValue = objValue
                    SubPlace(objHeader)
                    mobjOpenGroup = objHeader
                End If
            End If

            'グループ合計
            If objFooter IsNot Nothing Then
                For Each objText As TextControl In objFooter.TextControls
                    ' Only the Sum summary is collected, and only for group footer controls, from
                    ' the field's value parsed as a number; ActiveReports also offers other
                    ' summary functions (count, average, minimum, maximum) and running totals over
                    ' the whole report.
                    If objText.Summary = "Sum" Then objText.mdecSum += FncNumber(FncFieldValue(objText.DataField))
                Next
            End If

            SubPlace(FncSection(Of Detail)())
        Loop

        If mobjOpenGroup IsNot Nothing Then SubPlaceGroupFooter(objFooter)
        SubPlace(FncSection(Of ReportFooter)())
        SubEndPage()

        '頁番号
        For intI As Integer = 0 To Document.Pages.Count - 1
            For Each objItem As PageItem In Document.Pages(intI).Items
                Select Case objItem.PageNumber
                    Case "Page"
                        objItem.Text = CStr(intI + 1)
                    Case "Total"
                        objItem.Text = CStr(Document.Pages.Count)
                End Select
            Next
        Next
    End Sub

    ''' <summary>指定の種類の (最初の) セクション</summary>
    Private Function FncSection(Of T As Section)() As T
        For Each objSection As Section In Sections
            If TypeOf objSection Is T Then Return CType(objSection, T)
        Next
        Return Nothing
    End Function

    Private Function FncFieldValue(ByVal strName As String) As Object
        If strName = "" OrElse Not Fields.Contains(strName) Then Return Nothing
        Return Fields(strName).Value
    End Function

    ''' <summary>フィールドの値 (書式付きの文字 "1,234" など) を数値にする。数値でなければ 0</summary>
    Private Shared Function FncNumber(ByVal objValue As Object) As Decimal
        Dim decValue As Decimal
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
        If Decimal.TryParse(CStr(objValue), System.Globalization.NumberStyles.Number,
                            System.Globalization.CultureInfo.CurrentCulture, decValue) Then
            Return decValue
        End If
        Return 0
    End Function

    ''' <summary>DataField を持つコントロール (合計以外) に現在のレコードの値を入れる</summary>
    Private Sub SubBind()
        For Each objSection As Section In Sections
            For Each objText As TextControl In objSection.TextControls
                If objText.DataField <> "" AndAlso objText.Summary = "" Then
                    Dim objValue As Object = FncFieldValue(objText.DataField)
                    If objValue Is Nothing OrElse IsDBNull(objValue) Then
                        objText.Text = ""
                    Else
                        objText.Text = CStr(objValue)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>グループフッターを合計付きで置き、グループを閉じる</summary>
    Private Sub SubPlaceGroupFooter(ByVal objFooter As GroupFooter)
        If objFooter IsNot Nothing Then
            For Each objText As TextControl In objFooter.TextControls
                ' The total is always shown with the fixed format "#,##0", so a fraction is
                ' rounded away; ActiveReports formats a summary with the control's own
                ' OutputFormat.
                If objText.Summary = "Sum" Then objText.Text = Format(objText.mdecSum, "#,##0")
            Next
            SubPlace(objFooter)
            For Each objText As TextControl In objFooter.TextControls
                objText.mdecSum = 0
            Next
        End If
        mobjOpenGroup = Nothing
    End Sub
#End Region

#Region "頁組み"
    ''' <summary>本文の下端 (頁フッターの上)</summary>
    Private ReadOnly Property BodyBottom As Single
        Get
            Dim objFooter As PageFooter = FncSection(Of PageFooter)()
            Dim sngFooter As Single = If(objFooter Is Nothing, 0, objFooter.Height)
            Return Document.PageHeight - msngMarginBottom - sngFooter
        End Get
    End Property

    ''' <summary>
    ''' Format を発生させてからセクションを置く。入らなければ改頁し、続くグループのヘッダーを先に置く。
    ''' </summary>
    Private Sub SubPlace(ByVal objSection As Section)
        If objSection Is Nothing Then Exit Sub
        objSection.RaiseFormat()
        ' A section always takes exactly its layout height and is never stretched, and one with a
        ' height of zero or less is not placed at all; in ActiveReports a section with CanGrow set
        ' grows to fit its controls.
        If objSection.Height <= 0 Then Exit Sub

        If mblnPageBody AndAlso msngY + objSection.Height > BodyBottom Then
            SubNewPage()
            If mobjOpenGroup IsNot Nothing AndAlso mobjOpenGroup.RepeatOnPage AndAlso objSection IsNot mobjOpenGroup Then
                SubPlace(mobjOpenGroup)
            End If
        End If
        SubPut(objSection, msngY)
        msngY += objSection.Height
        mblnPageBody = True
    End Sub

    ''' <summary>セクションの今の姿 (背景色, 表示中のコントロール) を頁の y の位置に写す</summary>
    Private Sub SubPut(ByVal objSection As Section, ByVal sngY As Single)
        If Not objSection.BackColor.IsEmpty Then
            mobjPage.Items.Add(New PageItem With {.Kind = PageItem.enmKind.Fill,
                                                  .X = msngMarginLeft, .Y = sngY,
                                                  .W = Document.PageWidth - msngMarginLeft - msngMarginRight,
                                                  .H = objSection.Height, .Color = objSection.BackColor})
        End If
        For Each objControl As ARControl In objSection.Controls
            If objControl.Visible Then mobjPage.Items.Add(objControl.Snapshot(msngMarginLeft, sngY, mstrFontName))
        Next
        For Each strBookmark As String In objSection.mlstBookmark
            Document.Bookmarks.Add(New Bookmark With {.Text = strBookmark, .PageIndex = Document.Pages.Count - 1})
        Next
        objSection.mlstBookmark.Clear()
    End Sub

    ''' <summary>今の頁を閉じ (頁フッター), 新しい頁を始める (頁ヘッダー)</summary>
    Private Sub SubNewPage()
        If mobjPage IsNot Nothing AndAlso Not mblnPageBody Then Exit Sub
        SubEndPage()
        mobjPage = New Page
        Document.Pages.Add(mobjPage)
        msngY = msngMarginTop
        mblnPageBody = False

        Dim objHeader As PageHeader = FncSection(Of PageHeader)()
        If objHeader IsNot Nothing Then
            objHeader.RaiseFormat()
            SubPut(objHeader, msngY)
            msngY += objHeader.Height
        End If
    End Sub

    Private Sub SubEndPage()
        Dim objFooter As PageFooter = FncSection(Of PageFooter)()
        If mobjPage Is Nothing OrElse objFooter Is Nothing Then Exit Sub
        objFooter.RaiseFormat()
        SubPut(objFooter, BodyBottom)
    End Sub
#End Region

End Class

''' <summary>フィールド (非連結レポートの値)</summary>
Public Class Field
    Public Property Name As String = ""
    Public Property Value As Object
End Class

''' <summary>フィールドの一覧 (名前で引く)</summary>
Public Class FieldCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Field)

    Public Overloads Sub Add(ByVal name As String)
        MyBase.Add(New Field With {.Name = name})
    End Sub

    Protected Overrides Function GetKeyForItem(ByVal item As Field) As String
        Return item.Name
    End Function
End Class
