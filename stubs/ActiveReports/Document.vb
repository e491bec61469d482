' A plain stand-in for the commercial report engine DataDynamics ActiveReports, written from the callers.
' The laid-out pages of a report: drawn with System.Drawing, printed through PrintDocument,
' exported as PDF by handing the page images to PDFsharp.

''' <summary>
''' Run で組まれた頁の集まり
''' </summary>
Public Class Document
    ''' <summary>用紙の大きさ (インチ)</summary>
    Public Property PageWidth As Single
    Public Property PageHeight As Single
    Public ReadOnly Property Pages As New List(Of Page)
    Public ReadOnly Property Bookmarks As New List(Of Bookmark)

    ''' <summary>印刷・PDF の頁画像の解像度</summary>
    Private Const cintOutDpi As Integer = 150

    ''' <summary>頁 intIndex (0 から) を dpi の画像にする</summary>
    Public Function RenderPage(ByVal intIndex As Integer, ByVal intDpi As Integer) As Bitmap
        Dim bmpPage As New Bitmap(CInt(PageWidth * intDpi), CInt(PageHeight * intDpi))
        bmpPage.SetResolution(intDpi, intDpi)
        Using g As Graphics = Graphics.FromImage(bmpPage)
            g.Clear(Color.White)
            Pages(intIndex).Draw(g, intDpi)
        End Using
        Return bmpPage
    End Function

    ''' <summary>プリンター strPrinterName (空: 通常使うプリンター) へ横向きで印刷する</summary>
    Public Sub Print(ByVal strPrinterName As String)
        Dim intPage As Integer = 0
        Using objPrint As New System.Drawing.Printing.PrintDocument
            If Not String.IsNullOrEmpty(strPrinterName) Then objPrint.PrinterSettings.PrinterName = strPrinterName
            ' Pages always print landscape, whatever paper size the layout gives; ActiveReports
            ' takes the orientation from the report's own page settings.
            objPrint.DefaultPageSettings.Landscape = True
            AddHandler objPrint.PrintPage,
                Sub(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                    ' e.Graphics は 1/100 インチ単位で、原点は印刷可能域の左上
                    Using bmpPage As Bitmap = RenderPage(intPage, cintOutDpi)
                        e.Graphics.DrawImage(bmpPage, New RectangleF(-e.PageSettings.HardMarginX, -e.PageSettings.HardMarginY,
                                                                     PageWidth * 100, PageHeight * 100))
                    End Using
                    intPage += 1
                    e.HasMorePages = intPage < Pages.Count
                End Sub
            objPrint.Print()
        End Using
    End Sub

    ''' <summary>頁画像を PDF (strFileName) に書く</summary>
    Public Sub ExportPdf(ByVal strFileName As String)
        Using objPdf As New PdfSharp.Pdf.PdfDocument
            For intI As Integer = 0 To Pages.Count - 1
                Dim objPdfPage As PdfSharp.Pdf.PdfPage = objPdf.AddPage()
                objPdfPage.Width = PdfSharp.Drawing.XUnit.FromInch(PageWidth)
                objPdfPage.Height = PdfSharp.Drawing.XUnit.FromInch(PageHeight)
                Using bmpPage As Bitmap = RenderPage(intI, cintOutDpi),
                      stmImage As New System.IO.MemoryStream
                    ' Each page goes into the PDF as one 150 dpi raster image, so its text cannot
                    ' be selected or searched, unlike ActiveReports' own PDF export, which writes
                    ' text as text.
                    bmpPage.Save(stmImage, System.Drawing.Imaging.ImageFormat.Png)
                    stmImage.Position = 0
                    Using gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(objPdfPage),
                          imgPage As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(stmImage)
                        gfx.DrawImage(imgPage, 0, 0, objPdfPage.Width.Point, objPdfPage.Height.Point)
                    End Using
                End Using
            Next
            objPdf.Save(strFileName)
        End Using
    End Sub
End Class

''' <summary>しおり (Detail などの AddBookmark): 文字と頁 (0 から)</summary>
Public Class Bookmark
    Public Property Text As String = ""
    Public Property PageIndex As Integer
End Class

''' <summary>
''' 1 頁: 置かれたセクションの塗り・文字・罫線
''' </summary>
Public Class Page
    Public ReadOnly Property Items As New List(Of PageItem)

    ''' <summary>ピクセル単位の g へ dpi で描く</summary>
    Public Sub Draw(ByVal g As Graphics, ByVal intDpi As Integer)
        Dim dicFont As New Dictionary(Of String, Font)
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        Try
            For Each objItem As PageItem In Items
                objItem.Draw(g, intDpi, dicFont)
            Next
        Finally
            For Each objFont As Font In dicFont.Values
                objFont.Dispose()
            Next
        End Try
    End Sub
End Class

''' <summary>
''' 頁に置かれた 1 要素 (位置・大きさはインチ)
''' </summary>
Public Class PageItem
    Public Enum enmKind
        Fill
        Text
        Line
    End Enum

    Public Property Kind As enmKind
    Public Property X As Single
    Public Property Y As Single
    Public Property W As Single
    Public Property H As Single
    Public Property Color As Color
    Public Property Text As String = ""
    Public Property FontName As String = ""
    Public Property FontSize As Single
    Public Property Bold As Boolean
    Public Property Alignment As String = "Left"
    Public Property PageNumber As String = ""
    Public Property LineWeight As Single

    Friend Sub Draw(ByVal g As Graphics, ByVal intDpi As Integer, ByVal dicFont As Dictionary(Of String, Font))
        Dim rctItem As New RectangleF(X * intDpi, Y * intDpi, W * intDpi, H * intDpi)
        Select Case Kind
            Case enmKind.Fill
                Using objBrush As New SolidBrush(Color)
                    g.FillRectangle(objBrush, rctItem)
                End Using

            Case enmKind.Line
                Using objPen As New Pen(Drawing.Color.Black, Math.Max(1.0F, LineWeight * intDpi / 72.0F))
                    g.DrawLine(objPen, rctItem.Left, rctItem.Top, rctItem.Right, rctItem.Bottom)
                End Using

            Case enmKind.Text
                If Text = "" Then Exit Sub
                Dim strKey As String = FontName & "|" & FontSize & "|" & Bold
                If Not dicFont.ContainsKey(strKey) Then
                    dicFont(strKey) = New Font(FontName, FontSize * intDpi / 72.0F,
                                               If(Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Pixel)
                End If
                Using objFormat As New StringFormat(StringFormatFlags.NoWrap)
                    objFormat.LineAlignment = StringAlignment.Center
                    Select Case Alignment
                        Case "Center"
                            objFormat.Alignment = StringAlignment.Center
                        Case "Right"
                            objFormat.Alignment = StringAlignment.Far
                        Case Else
                            objFormat.Alignment = StringAlignment.Near
                    End Select
                    g.DrawString(Text, dicFont(strKey), Brushes.Black, rctItem, objFormat)
                End Using
        End Select
    End Sub
End Class
