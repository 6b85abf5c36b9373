''' <summary>
''' 帳票: the pages of gdtbMain (A4 landscape), laid out once and shown as a preview (gintPrintType 1),
''' printed (2) or written as a PDF (3).
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    'IPAGothic（Debian の fonts-ipafont-gothic）
    Private Const mstrFONT_File As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"
    ''' <summary>
    ''' Blocks are 42 units tall from y 116, so block 15 sits at 746 and its rule at 784, inside the
    ''' 827 height of the page.
    ''' </summary>
    Private Const mintBLOCK_Max As Integer = 16         '１頁の明細数

    ''' <summary>
    ''' One text (or, with strText Nothing, a line to sngX2) at 1/100 inch; blnRight puts its right
    ''' end at sngX.
    ''' </summary>
    Friend Structure udtItem
        Dim sngX As Single
        Dim sngY As Single
        Dim sngX2 As Single
        Dim strText As String
        Dim sngSize As Single
        Dim blnRight As Boolean
    End Structure

    ''' <summary>
    ''' One item list per page, built by subPage_Make before any output; preview paging, PrintPage
    ''' and the PDF writer all index into it.
    ''' </summary>
    Friend mlstPage As New List(Of List(Of udtItem))
    ''' <summary>
    ''' Index of the next page PrintPage draws; BeginPrint resets it so each print or preview pass
    ''' starts at page 0.
    ''' </summary>
    Private mintPrintPage As Integer
    Private WithEvents mdoc As New Printing.PrintDocument
    Friend ReadOnly mpvw As New PrintPreviewControl With {.Dock = DockStyle.Fill, .AutoZoom = True}
    Private ReadOnly mlblPage As New Label With {.AutoSize = True, .Location = New Point(250, 10)}

    Public Sub New()
        Me.Text = gHeaderTitle
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(1000, 740)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Dim pnl As New Panel With {.Dock = DockStyle.Top, .Height = 36}
        Dim btnPrev As New Button With {.Text = "前頁", .Location = New Point(8, 4)}
        Dim btnNext As New Button With {.Text = "次頁", .Location = New Point(90, 4)}
        Dim btnClose As New Button With {.Text = "閉じる", .Location = New Point(172, 4)}
        AddHandler btnPrev.Click, Sub() subPage_Move(-1)
        AddHandler btnNext.Click, Sub() subPage_Move(1)
        AddHandler btnClose.Click, Sub() Me.Close()
        pnl.Controls.AddRange({btnPrev, btnNext, btnClose, mlblPage})
        Me.Controls.Add(mpvw)
        Me.Controls.Add(pnl)
        mdoc.DocumentName = gHeaderTitle
        mdoc.DefaultPageSettings.Landscape = True
        ' 827 × 1169 hundredths of an inch is A4 portrait, and Landscape turns it for printing.
        mdoc.DefaultPageSettings.PaperSize = New Printing.PaperSize("A4", 827, 1169)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim strPrinter As String = gstrPrinterNm

        ' The pages are laid out before the mode is chosen, so preview, print and PDF draw
        ' identical items; an error here falls outside the Try.
        Call subPage_Make()
        Try
            Select Case gintPrintType
                Case 1
                    'プレビューは用紙の向きを見ないため、横長の用紙にする
                    mdoc.DefaultPageSettings.Landscape = False
                    ' Width 1169 and height 827 in 1/100 inch give the landscape sheet directly.
                    mdoc.DefaultPageSettings.PaperSize = New Printing.PaperSize("A4", 1169, 827)
                    mpvw.Document = mdoc
                    ' Step 0 only clamps StartPage and fills the page label.
                    Call subPage_Move(0)
                Case 2
                    ' An empty printer name falls back to the INI printer; if both are empty the
                    ' default printer is used.
                    If strPrinter = "" Then strPrinter = gstrIniプリンター
                    If strPrinter <> "" Then mdoc.PrinterSettings.PrinterName = strPrinter
                    ' The standard controller prints without a progress dialog, and its IsPreview
                    ' is False, so PrintPage switches to points.
                    mdoc.PrintController = New Printing.StandardPrintController
                    mdoc.Print()
                    Me.DialogResult = DialogResult.OK
                Case 3
                    Call subPDF_Write(gobjCommDB.mstrCSV_Write_File_Name)
                    Me.DialogResult = DialogResult.OK
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
            Me.DialogResult = DialogResult.Abort
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Select Case e.KeyCode
            Case Keys.PageUp : Call subPage_Move(-1)
            Case Keys.PageDown : Call subPage_Move(1)
            Case Keys.Escape : Me.Close()
        End Select
    End Sub

    Private Sub subPage_Move(ByVal intStep As Integer)
        ' Clamps to the first and last page: with 3 pages, StartPage 2 plus 1 stays at 2.
        mpvw.StartPage = Math.Max(0, Math.Min(mlstPage.Count - 1, mpvw.StartPage + intStep))
        ' For example "2 / 3 頁".
        mlblPage.Text = (mpvw.StartPage + 1) & " / " & mlstPage.Count & " 頁"
    End Sub

#Region "頁作成"
    Private Sub subText(ByVal lstItem As List(Of udtItem), ByVal sngX As Single, ByVal sngY As Single, ByVal strText As String,
                        Optional ByVal blnRight As Boolean = False, Optional ByVal sngSize As Single = 7)
        ' sngX2 stays 0, and a non-Nothing strText marks the item as text.
        lstItem.Add(New udtItem With {.sngX = sngX, .sngY = sngY, .strText = strText, .sngSize = sngSize, .blnRight = blnRight})
    End Sub

    Private Sub subLine(ByVal lstItem As List(Of udtItem), ByVal sngY As Single)
        ' Full-width rule from x 20 to 1132; strText left Nothing is what makes PrintPage and the
        ' PDF writer draw a line.
        lstItem.Add(New udtItem With {.sngX = 20, .sngY = sngY, .sngX2 = 1132})
    End Sub

    '期間 k（0 が最新）の列の右端
    Private Function fncColX(ByVal intK As Integer) As Single
        ' k 12 gives 300 + 1×64 = 364 (leftmost), k 0 gives 300 + 13×64 = 1132, the right end of
        ' the rules.
        Return 300 + (13 - intK) * 64
    End Function

    ''' <summary>
    ''' Lays out every page: the head, then for each supplier×store the codes and names and, for the
    ''' 13 periods oldest first, the quantity, amount and ratio lines.
    ''' </summary>
    Private Sub subPage_Make()
        Dim lstItem As List(Of udtItem) = Nothing
        ' Ceiling division with at least one page: 0 rows give 1 page, 16 give 1, and 17 give
        ' (17+15)\16 = 2.
        Dim intPageMax As Integer = Math.Max(1, (gdtbMain.Rows.Count + mintBLOCK_Max - 1) \ mintBLOCK_Max)
        Dim strRatio As String = ""
        Dim sngY As Single

        ' Label of the chosen option of radio group 3: type 2 reads field mstrchkNm2, and type 0
        ' leaves it empty.
        If gintRbn3_Type >= 1 Then strRatio = fncChk項目(gudtラジオボックス項目Data(3), "mstrchkNm{0}", gintRbn3_Type)
        mlstPage.Clear()

        ' The loop walks slot indices so that a new page and header start at each multiple of 16.
        For intI As Integer = 0 To intPageMax * mintBLOCK_Max - 1
            If intI Mod mintBLOCK_Max = 0 Then
                lstItem = New List(Of udtItem)
                mlstPage.Add(lstItem)
                Call subHead_Make(lstItem, mlstPage.Count, intPageMax, strRatio)
            End If
            ' This check comes after the header, so an empty table still yields one page with only
            ' its head.
            If intI >= gdtbMain.Rows.Count Then Exit For

            Dim rowData As DataRow = gdtbMain.Rows(intI)
            ' Rows.Find needs a primary key on gdtbSNAME; Nothing when the GYOUTAI is not found,
            ' and the third name line is then skipped.
            Dim rowSNAME As DataRow = gdtbSNAME.Rows.Find(rowData("GYOUTAI"))
            ' Row 17 gives 17 Mod 16 = 1, so y = 116 + 42 = 158 on page 2.
            sngY = 116 + (intI Mod mintBLOCK_Max) * 42
            Call subText(lstItem, 20, sngY, rowData("SIIRE").ToString)
            ' Names are cut to 16 characters; an unknown code prints as empty.
            Call subText(lstItem, 70, sngY, Strings.Left(fncSiire_Nm_Get(CType(rowData("SIIRE"), Integer)), 16))
            Call subText(lstItem, 20, sngY + 12, rowData("TENPO").ToString)
            Call subText(lstItem, 70, sngY + 12, Strings.Left(fncTenpo_Nm_Get(CType(rowData("TENPO"), Integer)), 16))
            If rowSNAME IsNot Nothing Then Call subText(lstItem, 70, sngY + 24, Strings.Left(rowSNAME("NM").ToString.TrimEnd, 16))
            Call subText(lstItem, 250, sngY, gudt帳票ヘッダー項目Data(1).mstrHeaderNm15)
            Call subText(lstItem, 250, sngY + 12, gudt帳票ヘッダー項目Data(1).mstrHeaderNm17)
            Call subText(lstItem, 250, sngY + 24, strRatio)
            ' From k 12 at x 364 to k 0 at x 1132, so the oldest period is leftmost; every column
            ' is right-aligned to fncColX.
            For intK As Integer = 12 To 0 Step -1
                Call subText(lstItem, fncColX(intK), sngY, Format(CType(rowData("KOSU_" & intK), Integer), "#,##0"), True)
                Call subText(lstItem, fncColX(intK), sngY + 12, Format(CType(rowData("DKEI_" & intK), Integer), "#,##0"), True)
                Call subText(lstItem, fncColX(intK), sngY + 24, Format(CType(rowData("TASSEI_" & intK), Decimal), "#,##0.00"), True)
            Next
            ' Rule 38 below the block top, 4 units above the next block.
            Call subLine(lstItem, sngY + 38)
        Next
    End Sub

    Private Sub subHead_Make(ByVal lstItem As List(Of udtItem), ByVal intPage As Integer, ByVal intPageMax As Integer, ByVal strRatio As String)
        Dim strKikan As String = ""

        ' Label of the chosen period option; type 0 leaves it empty.
        If gintRbn2_Type >= 1 Then strKikan = fncChk項目(gudtラジオボックス項目Data(2), "mstrchkNm{0}", gintRbn2_Type)
        With gudt帳票ヘッダー項目Data(2)
            Call subText(lstItem, 20, 16, gHeaderTitle, False, 14)
            ' Right-aligned at 1132; Now is read while laying out each page head.
            Call subText(lstItem, 1132, 24, "作成日 " & Format(Now, "yyyy/MM/dd HH:mm") & "　　" & intPage & " / " & intPageMax & " 頁", True, 8)
            Call subText(lstItem, 20, 50, "基準日付: " & gFrmプリント範囲.txt日付From.Text & "　　期間指定: " & strKikan & "　　タイプ指定: " & strRatio, False, 8)
            Call subText(lstItem, 20, 74, .mstrHeaderNm1 & "　" & .mstrHeaderNm2)
            Call subText(lstItem, 20, 86, .mstrHeaderNm3 & "　" & .mstrHeaderNm4)
            Call subText(lstItem, 20, 98, "業態")
        End With
        For intK As Integer = 12 To 0 Step -1
            ' Type 1 prints only the end date, at y 86; other types print the start at 74 and
            ' "～end" at 86. Format turns 20240131 into "2024/01/31".
            If gintRbn2_Type = 1 Then
                Call subText(lstItem, fncColX(intK), 86, Format(gudtDataHani(intK).intDate_E, "0000/00/00"), True, 6)
            Else
                Call subText(lstItem, fncColX(intK), 74, Format(gudtDataHani(intK).intDate_S, "0000/00/00"), True, 6)
                Call subText(lstItem, fncColX(intK), 86, "～" & Format(gudtDataHani(intK).intDate_E, "0000/00/00"), True, 6)
            End If
        Next
        ' Rules at 68 and 112 bracket the column head; blocks begin at 116.
        Call subLine(lstItem, 68)
        Call subLine(lstItem, 112)
    End Sub
#End Region

#Region "印刷・ＰＤＦ"
    Private Sub mdoc_BeginPrint(ByVal sender As Object, ByVal e As Printing.PrintEventArgs) Handles mdoc.BeginPrint
        mintPrintPage = 0
    End Sub

    Private Sub mdoc_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs) Handles mdoc.PrintPage
        ' K 1 leaves coordinates in the 1/100 inch units that the layout uses.
        Dim K As Single = 1
        'プリンターへはポイント単位で描く（Mono は 1/100 インチ単位の文字位置を誤る）。文字の大きさも描画単位で渡す
        If mdoc.PrintController.IsPreview = False Then
            e.Graphics.PageUnit = GraphicsUnit.Point
            ' 100 hundredths of an inch are 72 points, so x 1132 becomes 815.04 pt.
            K = 0.72
        End If
        For Each udt As udtItem In mlstPage(mintPrintPage)
            If udt.strText Is Nothing Then
                e.Graphics.DrawLine(Pens.Black, udt.sngX * K, udt.sngY * K, udt.sngX2 * K, udt.sngY * K)
            Else
                ' World units follow PageUnit: for preview, 7 / 0.72 ≈ 9.72 hundredths of an inch
                ' = 7 pt; for the printer, 7 / 0.72 × 0.72 = 7 points.
                Using fnt As New Font("IPAGothic", udt.sngSize / 0.72F * K, FontStyle.Regular, GraphicsUnit.World), sfm As New StringFormat
                    ' Far alignment puts the right end of the text at x.
                    If udt.blnRight Then sfm.Alignment = StringAlignment.Far
                    e.Graphics.DrawString(udt.strText, fnt, Brushes.Black, udt.sngX * K, udt.sngY * K, sfm)
                End Using
            End If
        Next
        mintPrintPage = mintPrintPage + 1
        ' Continues until every laid-out page has been drawn once.
        e.HasMorePages = mintPrintPage < mlstPage.Count
    End Sub

    ''' <summary>
    ''' The same pages as PDF (points = 0.72 × 1/100 inch), text in IPAGothic embedded.
    ''' </summary>
    Private Sub subPDF_Write(ByVal strFile As String)
        Const K As Double = 0.72
        ' The resolver is installed only when none is set, so later PDF runs reuse it.
        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then
            PdfSharp.Fonts.GlobalFontSettings.FontResolver = New clsFontResolver
        End If
        Using doc As New PdfSharp.Pdf.PdfDocument
            doc.Info.Title = gHeaderTitle
            For Each lstItem As List(Of udtItem) In mlstPage
                Dim page As PdfSharp.Pdf.PdfPage = doc.AddPage()
                ' 842 × 595 pt is A4 landscape; the rightmost layout x 1132 maps to 815 pt.
                page.Width = XUnit.FromPoint(842)
                page.Height = XUnit.FromPoint(595)
                Using gfx As XGraphics = XGraphics.FromPdfPage(page)
                    For Each udt As udtItem In lstItem
                        If udt.strText Is Nothing Then
                            gfx.DrawLine(XPens.Black, udt.sngX * K, udt.sngY * K, udt.sngX2 * K, udt.sngY * K)
                        Else
                            ' sngSize is already in points, so no K is applied; Unicode encoding
                            ' lets the Japanese text be embedded.
                            Dim fnt As New XFont("IPAGothic", udt.sngSize, XFontStyleEx.Regular, New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode))
                            Dim dblX As Double = udt.sngX * K
                            ' XGraphics has no right alignment here, so the measured width is
                            ' subtracted to put the right end at x.
                            If udt.blnRight Then dblX = dblX - gfx.MeasureString(udt.strText, fnt).Width
                            ' TopLeft makes y the top of the text, matching DrawString in
                            ' PrintPage.
                            gfx.DrawString(udt.strText, fnt, XBrushes.Black, dblX, udt.sngY * K, XStringFormats.TopLeft)
                        End If
                    Next
                End Using
            Next
            doc.Save(strFile)
        End Using
    End Sub

    Private Class clsFontResolver
        Implements PdfSharp.Fonts.IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            ' Every family, bold or italic request maps to the one IPAGothic face.
            Return New PdfSharp.Fonts.FontResolverInfo("IPAGothic")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            ' The font file is read from disk on each call; if it is missing, the exception
            ' reaches OnLoad's Catch and the result is Abort.
            Return IO.File.ReadAllBytes(mstrFONT_File)
        End Function
    End Class
#End Region

End Class
