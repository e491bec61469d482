' A plain stand-in for the commercial report engine DataDynamics ActiveReports, written from the callers.
' The report sections and their collections (sections of a report, controls of a section).

''' <summary>
''' セクションの基底: 高さ (インチ), 背景色, コントロール, Format イベント, しおり
''' </summary>
Public MustInherit Class Section
    Public Property Name As String = ""
    Public Property Height As Single
    ''' <summary>置く時点の色で塗る (Color.Empty: 塗らない)</summary>
    Public Property BackColor As Color = Color.Empty
    Public ReadOnly Property Controls As New ControlCollection

    ''' <summary>セクションを頁に置く直前に発生する</summary>
    Public Event Format(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>Format 中に追加され、置いた頁でしおりになる</summary>
    Friend mlstBookmark As New List(Of String)

    Public Sub AddBookmark(ByVal strText As String)
        mlstBookmark.Add(strText)
    End Sub

    ''' <summary>
    ''' Format is the only section event raised; ActiveReports sections also raise BeforePrint and
    ''' AfterPrint.
    ''' </summary>
    Friend Sub RaiseFormat()
        RaiseEvent Format(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>レイアウト (.rpx) の Section 要素からセクションを作る</summary>
    Friend Shared Function Create(ByVal xElement As System.Xml.XmlElement) As Section
        Dim objSection As Section
        Select Case xElement.GetAttribute("Type")
            Case "ReportHeader"
                objSection = New ReportHeader
            Case "PageHeader"
                objSection = New PageHeader
            Case "GroupHeader"
                Dim objHeader As New GroupHeader
                objHeader.DataField = xElement.GetAttribute("DataField")
                objHeader.NewPageBefore = modLayout.AttrBool(xElement, "NewPageBefore", False)
                objHeader.RepeatOnPage = modLayout.AttrBool(xElement, "RepeatOnPage", False)
                objSection = objHeader
            Case "Detail"
                objSection = New Detail
            Case "GroupFooter"
                objSection = New GroupFooter
            Case "PageFooter"
                objSection = New PageFooter
            Case "ReportFooter"
                objSection = New ReportFooter
            Case Else
                Throw New System.Xml.XmlException("不明なセクションです: " & xElement.GetAttribute("Type"))
        End Select
        objSection.Name = xElement.GetAttribute("Name")
        objSection.Height = modLayout.AttrSng(xElement, "Height")
        For Each xControl As System.Xml.XmlNode In xElement.ChildNodes
            If TypeOf xControl Is System.Xml.XmlElement Then
                objSection.Controls.Add(ARControl.Create(CType(xControl, System.Xml.XmlElement)))
            End If
        Next
        Return objSection
    End Function

    ''' <summary>文字コントロール (Label / TextBox) の一覧</summary>
    Friend ReadOnly Iterator Property TextControls As IEnumerable(Of TextControl)
        Get
            For Each objControl As ARControl In Controls
                If TypeOf objControl Is TextControl Then Yield CType(objControl, TextControl)
            Next
        End Get
    End Property
End Class

Public Class ReportHeader
    Inherits Section
End Class

Public Class PageHeader
    Inherits Section
End Class

''' <summary>
''' グループヘッダー: DataField の値が変わるたびにグループが切り替わる
''' </summary>
Public Class GroupHeader
    Inherits Section
    Public Property DataField As String = ""
    ''' <summary>2 つ目以降のグループを新しい頁から始める</summary>
    Public Property NewPageBefore As Boolean
    ''' <summary>グループが次の頁へ続くとき、その頁の先頭にも置く</summary>
    Public Property RepeatOnPage As Boolean
End Class

Public Class Detail
    Inherits Section
End Class

Public Class GroupFooter
    Inherits Section
End Class

Public Class PageFooter
    Inherits Section
End Class

Public Class ReportFooter
    Inherits Section
End Class

''' <summary>セクションのコントロール (レイアウトの順, 0 から)</summary>
Public Class ControlCollection
    Inherits System.Collections.ObjectModel.Collection(Of ARControl)
End Class

''' <summary>レポートのセクション (名前で引く)</summary>
Public Class SectionCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Section)

    Protected Overrides Function GetKeyForItem(ByVal item As Section) As String
        Return item.Name
    End Function
End Class
