' A plain stand-in for the commercial report engine DataDynamics ActiveReports, written from the callers.
' The report controls: Label, TextBox (text, optionally bound to a field) and Line.
' Positions and sizes are in inches, relative to the top left corner of their section.

''' <summary>
''' 帳票コントロールの基底 (位置・大きさ・表示)
''' </summary>
Public MustInherit Class ARControl
    Public Property Name As String = ""
    Public Property Left As Single
    Public Property Top As Single
    Public Property Width As Single
    Public Property Height As Single
    Public Property Visible As Boolean = True

    ''' <summary>レイアウト (.rpx) の要素からコントロールを作る</summary>
    Friend Shared Function Create(ByVal xElement As System.Xml.XmlElement) As ARControl
        Dim objControl As ARControl
        Select Case xElement.Name
            Case "Label"
                objControl = New Label
            Case "TextBox"
                objControl = New TextBox
            Case "Line"
                objControl = New Line
            Case Else
                ' Only Label, TextBox and Line are known here, so any other control ActiveReports
                ' supports, such as a picture or a shape, stops the load with an XmlException.
                Throw New System.Xml.XmlException("不明なコントロールです: " & xElement.Name)
        End Select
        objControl.Name = xElement.GetAttribute("Name")
        objControl.Visible = modLayout.AttrBool(xElement, "Visible", True)
        objControl.Load(xElement)
        Return objControl
    End Function

    Protected MustOverride Sub Load(ByVal xElement As System.Xml.XmlElement)

    ''' <summary>頁へ置く描画要素 (x0, y0: 頁上のセクション左上, インチ)</summary>
    Friend MustOverride Function Snapshot(ByVal x0 As Single, ByVal y0 As Single, ByVal strFontName As String) As PageItem
End Class

''' <summary>
''' 文字を表示するコントロール (Label / TextBox 共通)
''' </summary>
Public MustInherit Class TextControl
    Inherits ARControl

    Public Property Text As String = ""
    ''' <summary>値を受け取るフィールド名 (空: 固定文字)</summary>
    Public Property DataField As String = ""
    Public Property FontSize As Single = 8
    Public Property FontBold As Boolean
    ''' <summary>Left / Center / Right</summary>
    Public Property Alignment As String = "Left"
    ''' <summary>"Sum": グループ内の DataField の合計を "#,##0" で表示する</summary>
    Public Property Summary As String = ""
    ''' <summary>"Page": 頁番号, "Total": 総頁数</summary>
    Public Property PageNumber As String = ""

    ''' <summary>グループ合計</summary>
    Friend mdecSum As Decimal

    Protected Overrides Sub Load(ByVal xElement As System.Xml.XmlElement)
        Left = modLayout.AttrSng(xElement, "Left")
        Top = modLayout.AttrSng(xElement, "Top")
        Width = modLayout.AttrSng(xElement, "Width")
        Height = modLayout.AttrSng(xElement, "Height")
        Text = xElement.GetAttribute("Text")
        DataField = xElement.GetAttribute("DataField")
        FontSize = modLayout.AttrSng(xElement, "FontSize", 8)
        FontBold = modLayout.AttrBool(xElement, "Bold", False)
        If xElement.HasAttribute("Align") Then Alignment = xElement.GetAttribute("Align")
        Summary = xElement.GetAttribute("Summary")
        PageNumber = xElement.GetAttribute("PageNumber")
    End Sub

    Friend Overrides Function Snapshot(ByVal x0 As Single, ByVal y0 As Single, ByVal strFontName As String) As PageItem
        Return New PageItem With {.Kind = PageItem.enmKind.Text,
                                  .X = x0 + Left, .Y = y0 + Top, .W = Width, .H = Height,
                                  .Text = Text, .FontName = strFontName, .FontSize = FontSize,
                                  .Bold = FontBold, .Alignment = Alignment, .PageNumber = PageNumber}
    End Function
End Class

Public Class Label
    Inherits TextControl
End Class

Public Class TextBox
    Inherits TextControl
End Class

''' <summary>
''' 罫線: (X1, Y1) から (X2, Y2) へ。Left/Top/Width/Height は X1/Y1/X2-X1/Y2-Y1。
''' </summary>
Public Class Line
    Inherits ARControl

    ''' <summary>線の太さ (ポイント)</summary>
    Public Property LineWeight As Single = 1

    Protected Overrides Sub Load(ByVal xElement As System.Xml.XmlElement)
        Left = modLayout.AttrSng(xElement, "X1")
        Top = modLayout.AttrSng(xElement, "Y1")
        Width = modLayout.AttrSng(xElement, "X2") - Left
        Height = modLayout.AttrSng(xElement, "Y2") - Top
        LineWeight = modLayout.AttrSng(xElement, "LineWeight", 1)
    End Sub

    ''' <summary>
    ''' A line carries only its weight, so it is always drawn solid black; an ActiveReports Line
    ''' also has its own colour and line style.
    ''' </summary>
    Friend Overrides Function Snapshot(ByVal x0 As Single, ByVal y0 As Single, ByVal strFontName As String) As PageItem
        Return New PageItem With {.Kind = PageItem.enmKind.Line,
                                  .X = x0 + Left, .Y = y0 + Top, .W = Width, .H = Height,
                                  .LineWeight = LineWeight}
    End Function
End Class

''' <summary>
''' レイアウト (.rpx) の属性の読み取り
''' </summary>
Friend Module modLayout
    Friend Function AttrSng(ByVal xElement As System.Xml.XmlElement, ByVal strName As String, Optional ByVal sngDefault As Single = 0) As Single
        If Not xElement.HasAttribute(strName) Then Return sngDefault
        Return Single.Parse(xElement.GetAttribute(strName), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Function AttrBool(ByVal xElement As System.Xml.XmlElement, ByVal strName As String, ByVal blnDefault As Boolean) As Boolean
        If Not xElement.HasAttribute(strName) Then Return blnDefault
        Return Boolean.Parse(xElement.GetAttribute(strName))
    End Function
End Module
