' Runs the print lifecycle of this PrintDocument subclass. OnBeginPrint checks the printer, shows
' a print dialog when previewing in a modal form, and re-runs table or paper setup when something
' changed. It then stores the page settings, computes the sheet count and the starting page,
' sub-page, row and column from the chosen range, and sets the drawing bounds. OnPrintPage draws
' one sheet per call through PrintOut and continues while PrintOut returns True. Print-to-file
' cancels the spooled job and calls PrintToFile instead; pd_ImagePage saves each sheet as a JPEG
' through the same PrintOut loop.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Imports KHDataLibrary.TableDataHelper
Imports LordeVia
Imports KHPublicLibrary.PublicDate

Partial Public Class ReportDocument
  Inherits PrintDocument

  '打印页面建立及打印公共函数'
  Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
    MyBase.OnBeginPrint(e)

    Dim pd As New PrintDialog

    Try
      PageNumberPaginationBegain = 0
      IsPrintToFile = False
      ' The dialog appears only in a modal preview with a non-negative current page; every other
      ' path resets the range to all pages.
      If PageNumberCurrent >= 0 AndAlso IsPreview AndAlso pdlg.Modal Then
        pd.Document = Me
        pd.AllowPrintToFile = True
        pd.AllowSelection = False
        pd.AllowSomePages = True
        If pd.ShowDialog() = DialogResult.Cancel Then
          e.Cancel = True
          Exit Sub
        End If
        ' The print-to-file choice is kept in IsPrintToFile, then cleared on the dialog and on
        ' PrinterSettings so the spooler writes nothing; real printing clears IsPreview, and
        ' OnEndPrint sets it back.
        IsPrintToFile = pd.PrintToFile
        If IsPrintToFile Then
          pd.PrintToFile = False
          PrinterSettings.PrintToFile = False
        Else
          IsPreview = False
        End If
      Else
        PrinterSettings.FromPage = 0
        PrinterSettings.ToPage = 0
        PrinterSettings.PrintRange = PrintRange.AllPages
      End If

      '开始计数定时器'
      lngBeginTickCount = KHTickCount()

      If Not PrinterSettings.IsValid Then
        e.Cancel = True
        MessageBox.Show("所选打印机不可用,请检查打印机后再打印！", "打印预览", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Exit Sub
      End If
      ' PaperSize dimensions are in hundredths of an inch, so multiplying by 254 gives
      ' micrometres.
      If DefaultPageSettings.PaperSize.Kind.ToString.ToLower = "custom" Then
        SetPaperName(DefaultPageSettings.PaperSize.PaperName, DefaultPageSettings.PaperSize.Width * 254, DefaultPageSettings.PaperSize.Height * 254)
      End If

      ' IsFooterStringMarginAdded puts the 30-unit reserve for the extra footer line onto the
      ' bottom margin only once, before the layout below reads the margins.
      If PageFooterString Is Nothing = False AndAlso IsFooterStringMarginAdded = False Then
        DefaultPageSettings.Margins.Bottom = DefaultPageSettings.Margins.Bottom + 30
        IsFooterStringMarginAdded = True
      End If
      ' A table change reruns table setup and then paper setup; either one failing cancels the
      ' job.
      If IsTableChange Then
        IsTableChange = False
        e.Cancel = Not PrintSetupTable()
        If e.Cancel Then Exit Sub
        e.Cancel = Not PrintSetupPaper()
        If e.Cancel Then Exit Sub
      ElseIf IsPaperChange OrElse DefaultPageSettings.PaperSize.PaperName <> PaperName OrElse DefaultPageSettings.PaperSize.Width <> PaperWidth OrElse DefaultPageSettings.PaperSize.Height <> PaperHeight OrElse DefaultPageSettings.Landscape <> PaperIsLandscape OrElse DefaultPageSettings.Margins.Left <> PaperMarginsLeft OrElse DefaultPageSettings.Margins.Right <> PaperMarginsRight OrElse DefaultPageSettings.Margins.Top <> PaperMarginsTop OrElse DefaultPageSettings.Margins.Bottom <> PaperMarginsBottom Then
        mPageTable = KHTableCopy(mPageTable, Nothing, "C合计性质='0明细项' OR C合计性质='1统计项'", "B排序项目,C合计性质", Nothing, Nothing)

        e.Cancel = Not PrintSetupPaper()
        If e.Cancel Then Exit Sub
      End If
      IsPaperChange = False

      ' These stored values let the next print run detect a paper or margin change.
      PrinterName = PrinterSettings.PrinterName

      PaperKind = DefaultPageSettings.PaperSize.Kind
      PaperName = DefaultPageSettings.PaperSize.PaperName
      PaperWidth = DefaultPageSettings.PaperSize.Width
      PaperHeight = DefaultPageSettings.PaperSize.Height
      PaperIsLandscape = DefaultPageSettings.Landscape
      PaperMarginsLeft = DefaultPageSettings.Margins.Left
      PaperMarginsRight = DefaultPageSettings.Margins.Right
      PaperMarginsTop = DefaultPageSettings.Margins.Top
      PaperMarginsBottom = DefaultPageSettings.Margins.Bottom

      ' Ceiling division of sub-pages by sub-pages per sheet. For example, 10 pages × 2 sub-pages
      ' = 20; with 4 per sheet, Int(19/4)+1 = 5 sheets. Zero pages gives Int(-0.25)+1 = 0.
      PaperNumberTotal = CInt(Math.Round(Int((PageNumberTotal * PageNumberPagination - 1) / (mPaperRows * mPaperCols)) + 1))

      ' Preview title: the paper count is sheets × PageNameA.Length copies.
      pdlg.Text = _ReportName & "--" & "打" & "印" & "预" & "览" & "分" & "为" & " " & PageNumberTotal & " " & "页" & ", " & IIf(PageNumberPagination = 1, "", "每页有 " & PageNumberPagination & " " & "分" & "页" & ",") & IIf(Len(PageName) = 0, "", "输出一式 " & cstrChineseNumberName.Substring(PageNameA.Length - 1, 1) & " " & "份" & ",") & "总共需要" & PaperName & IIf(DefaultPageSettings.Landscape, "横向", "纵向") & "打印纸 " & PaperNumberTotal * PageNameA.Length & " 张,运算时间" & NoteTickCount("") & IIf(Len(GridPrintWhere) = 0, ", 无过滤条件", ",有过滤条件: " & GridPrintWhere)

      '打印范围'
      Select Case PrinterSettings.PrintRange
        Case PrintRange.SomePages
          ' FromPage is 1-based; it is stored 0-based and must not pass the last sheet.
          PaperNumberStart = IIf(PrinterSettings.FromPage > 0, PrinterSettings.FromPage - 1, 0)
          If PaperNumberStart > PaperNumberTotal - 1 Then
            e.Cancel = True
            MessageBox.Show("打印开始页号过大纸张总页数 " & PaperNumberTotal, "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
          End If
          ' A ToPage of 0 leaves the end open, with 1000000 as the upper bound.
          PaperNumberEnd = IIf(PrinterSettings.ToPage > 0, PrinterSettings.ToPage - 1, 1000000)
          If PaperNumberEnd < PaperNumberStart Then
            e.Cancel = True
            MessageBox.Show("打印开始页号过大终止页号", "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
          End If
        Case Else
          PaperNumberStart = 0
          PaperNumberEnd = 1000000
      End Select
      ' Converts the start sheet to a page and sub-page. For example, sheet 2 with 4 sub-pages per
      ' sheet is sub-page 8; with 3 sub-pages per page that is page 2, sub-page 2.
      PageNumberCurrent = CInt(Math.Round(Int((PaperNumberStart * (mPaperRows * mPaperCols)) / PageNumberPagination)))
      PageNumberPaginationCurrent = (PaperNumberStart * (mPaperRows * mPaperCols)) Mod PageNumberPagination
      ' The row just before the page's first row. For example, page 2 with GridPrintRows 21 gives
      ' 39.
      GridRowCurrent = PageNumberCurrent * (GridPrintRows - 1) - 1

      PageNameCurrent = 0
      Dim ColIndex As Integer
      Dim PNCurrent As Integer = 0
      Dim PNWidth As Integer = 0
      ' Packs columns greedily into LabelPrintWidth, and each overflow opens a new sub-page. For
      ' example, widths 40, 50, 30 with limit 100 start sub-page 1 at column 2. If the target
      ' sub-page is never reached, GridColCurrent keeps its old value.
      For ColIndex = 0 To GridPrintFieldA.Length - 1
        If PNCurrent = PageNumberPaginationCurrent Then
          GridColCurrent = ColIndex
          Exit For
        End If
        If PNWidth + GridColumnPrintWidth(ColIndex) > LabelPrintWidth Then
          PNCurrent += 1
          If PNCurrent = PageNumberPaginationCurrent Then
            GridColCurrent = ColIndex
            Exit For
          End If
          PNWidth = GridColumnPrintWidth(ColIndex)
        Else
          PNWidth += GridColumnPrintWidth(ColIndex)
        End If
      Next ColIndex
      ' Image output uses a 3-unit border, so the bitmap is the printable area plus 6 in each
      ' direction.
      If IsPrintToFile Then
        MarginBoundsLeft = 3
        MarginBoundsTop = 3
        MarginBoundsRight = IIf(DefaultPageSettings.Landscape, DefaultPageSettings.PaperSize.Height, DefaultPageSettings.PaperSize.Width) - DefaultPageSettings.Margins.Left - DefaultPageSettings.Margins.Right + MarginBoundsLeft * 2
        MarginBoundsBottom = IIf(DefaultPageSettings.Landscape, DefaultPageSettings.PaperSize.Width, DefaultPageSettings.PaperSize.Height) - DefaultPageSettings.Margins.Top - DefaultPageSettings.Margins.Bottom + MarginBoundsTop * 2

        ' Cancelling stops the spooler job; the output comes from PrintToFile instead.
        e.Cancel = True
        PrintToFile()
      Else
        MarginBoundsLeft = DefaultPageSettings.Margins.Left
        MarginBoundsTop = DefaultPageSettings.Margins.Top
        MarginBoundsRight = IIf(DefaultPageSettings.Landscape, DefaultPageSettings.PaperSize.Height, DefaultPageSettings.PaperSize.Width) - DefaultPageSettings.Margins.Right
        MarginBoundsBottom = IIf(DefaultPageSettings.Landscape, DefaultPageSettings.PaperSize.Width, DefaultPageSettings.PaperSize.Height) - DefaultPageSettings.Margins.Bottom

        ' In preview, DocumentName holds the total paper count as text.
        If IsPreview Then
          DocumentName = (PaperNumberTotal * PageNameA.Length).ToString
        Else
          DocumentName = IIf(_ReportName = Nothing, _PageTitle, _ReportName)
        End If
      End If
    Catch ex As Exception
      ' Any setup error cancels the job and shows the message and stack trace.
      e.Cancel = True
      MessageBox.Show("打印初始化发生错误,错误信息:" & ex.Message & vbLf & ex.StackTrace, "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Try
  End Sub

  Protected Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
    If pdlg.Modal Then IsPreview = True

    MyBase.OnEndPrint(e)
  End Sub

  Protected Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    MyBase.OnPrintPage(e)

    ' HasMorePages stays False unless PrintOut reports more sheets.
    If PrintOut(e.Graphics) Then
      e.HasMorePages = True
    End If
  End Sub

  Private Sub pd_ImagePage(ByVal strFileName As String)
    Dim ImageBitmap As Bitmap
    Dim ImageGraphics As Graphics
    Dim IsMorePages As Boolean

    Do
      ' One bitmap per sheet, sized to the bounds set in OnBeginPrint. It is saved under a 1-based
      ' PaperNumberCurrent suffix read after PrintOut, and disposed before the next pass.
      ImageBitmap = New Bitmap(MarginBoundsRight, MarginBoundsBottom)
      ImageGraphics = Graphics.FromImage(ImageBitmap)

      ImageGraphics.Clear(Color.White)
      IsMorePages = PrintOut(ImageGraphics)
      ImageBitmap.Save(strFileName & "_" & "第" & PaperNumberCurrent + 1 & "张" & ".jpg")
      ImageGraphics.Dispose()
      ImageBitmap.Dispose()

      If Not IsMorePages Then Exit Do
    Loop
  End Sub
End Class
