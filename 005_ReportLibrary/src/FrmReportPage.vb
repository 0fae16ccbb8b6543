' Lets the user edit the page setup of a ReportDocument: printer, paper, orientation, margins,
' multi-page layout, line widths, fonts, row heights and spacing. Load copies the values from pd
' into the controls, turning hundredth-inch lengths into centimetres. Choosing a printer rebuilds
' the paper lists, and choosing a paper kind fills or unlocks the size boxes. PDApply converts
' everything back and writes it into pd. OK and Apply both call it, and Apply also asks pd to
' redraw its preview.
Imports System.Drawing.Printing
Imports KHPublicLibrary.PublicString
Public Class FrmReportPage
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Cached orientation pictures: index 0 is shown while RadPaperLandscape1 is checked, index 1
    ''' otherwise. Both are filled on the first orientation change.
    ''' </summary>
    Dim ImgPaperLandscape(1) As System.Drawing.Image
    ''' <summary>
    ''' The document whose settings this form reads and writes. It must be set before the form
    ''' loads, since Load and every handler dereference it.
    ''' </summary>
    Public pd As ReportDocument
    ''' <summary>
    ''' Set by the first Load so that a later Load on the same instance does not overwrite the
    ''' user's edits with pd's values again.
    ''' </summary>
    Public blnRunOne As Boolean = False
#Region " 窗口事件 "
    Private Sub btnTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTitle.Click
        Dim fd As New FontDialog
        ' The current text box contents seed the dialog, passed with the same default string used
        ' by every font button and by PDApply.
        fd.Font = KhStringToFont(Me.txtFontTitle.Text, "宋体,10.5")
        If fd.ShowDialog = DialogResult.OK Then
            Me.txtFontTitle.Text = KhFontToString(fd.Font)
        End If
    End Sub
    Private Sub btnFooter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFooter.Click
        Dim fd As New FontDialog
        fd.Font = KhStringToFont(Me.txtFontFooter.Text, "宋体,10.5")
        If fd.ShowDialog = DialogResult.OK Then
            Me.txtFontFooter.Text = KhFontToString(fd.Font)
        End If
    End Sub
    Private Sub btnGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrid.Click
        Dim fd As New FontDialog
        fd.Font = KhStringToFont(Me.txtFontGrid.Text, "宋体,10.5")
        If fd.ShowDialog = DialogResult.OK Then
            Me.txtFontGrid.Text = KhFontToString(fd.Font)
        End If
    End Sub
    Private Sub btnHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHeader.Click
        Dim fd As New FontDialog
        fd.Font = KhStringToFont(Me.txtFontHeader.Text, "宋体,10.5")
        If fd.ShowDialog = DialogResult.OK Then
            Me.txtFontHeader.Text = KhFontToString(fd.Font)
        End If
    End Sub
    Private Sub btnSubTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubTitle.Click
        Dim fd As New FontDialog
        fd.Font = KhStringToFont(Me.txtFontSubTitle.Text, "宋体,10.5")
        If fd.ShowDialog = DialogResult.OK Then
            Me.txtFontSubTitle.Text = KhFontToString(fd.Font)
        End If
    End Sub
#Region "    页面事件 "
    ''' <summary>
    ''' Writes the settings and refreshes pd's preview. On a form shown with ShowDialog, setting
    ''' DialogResult ends the dialog, so Apply then closes like OK.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        PDApply()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        pd.RePreview()
    End Sub
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        PDApply()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cobPaperKind_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cobPaperKind.SelectedIndexChanged
        ' Only the "自定义" entry unlocks the name and size boxes for a user-defined paper. Any other
        ' entry copies that printer paper's name and size and locks them.
        If Me.cobPaperKind.Text = "自定义" Then
            cobPaperName.Enabled = True
            NupPaperWidth.Enabled = True
            NupPaperHeight.Enabled = True
        Else
            cobPaperName.Enabled = False
            NupPaperWidth.Enabled = False
            NupPaperHeight.Enabled = False
            Dim dgItem As PaperSize = GetPaperSize(Me.cobPaperKind.Text)
            Me.cobPaperName.Text = Me.cobPaperKind.Text
            ' PaperSize dimensions are hundredths of an inch, so *2.54/100 gives centimetres; for
            ' example, a width of 827 becomes 21.0058 cm.
            Me.NupPaperWidth.Value = Convert.ToDecimal(dgItem.Width * 2.54 / 100)
            Me.NupPaperHeight.Value = Convert.ToDecimal(dgItem.Height * 2.54 / 100)
        End If
    End Sub
    Private Sub cobPaperName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cobPaperName.Leave
        ' Checks run only in custom mode, so that a custom paper name never duplicates a printer
        ' paper name and is never blank.
        If Me.cobPaperName.Enabled Then
            If Me.cobPaperKind.Items.IndexOf(Me.cobPaperName.Text) >= 0 Then
                MessageBox.Show("纸张名称'" & Me.cobPaperName.Text & "'已经存在, 请另起名称.", "页面设置", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' A clashing name gets "-2" appended and focus is returned to the box, so the user
                ' sees the suggested change.
                Me.cobPaperName.Text &= "-2"
                Me.cobPaperName.Focus()
            ElseIf Me.cobPaperName.Text.Trim = "" Then
                MessageBox.Show("纸张名称不能为空!, 请指定纸张名称.", "页面设置", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cobPaperName.Text = "自定义纸张"
                Me.cobPaperName.Focus()
            End If
        End If
    End Sub
    Private Sub cobPaperName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cobPaperName.SelectedIndexChanged
        ' Custom sizes are looked up by name in pd.TabPaper. Stored widths and heights are divided
        ' by 10000 here, and PDApply multiplies by 10000 when writing, so 210000 shows as 21.
        If Me.cobPaperName.Enabled Then ' 自定义纸张时才有效，如果由cobPaperkind.SelectedindexChanged事件触发的则不处理，因用户没有选择它
            If Not pd.TabPaper Is Nothing Then
                Dim i As Integer
                For i = 0 To pd.TabPaper.Rows.Count - 1
                    If Me.cobPaperName.Text = pd.TabPaper.Rows(i)("PaperName").ToString Then
                        ' A row with the matching name but a missing width or height shows the
                        ' warning and the search continues to later rows. The first complete match
                        ' stops it.
                        If Not IsDBNull(pd.TabPaper.Rows(i)("PaperWidth")) AndAlso Not IsDBNull(pd.TabPaper.Rows(i)("PaperHeight")) Then
                            Me.NupPaperWidth.Value = pd.TabPaper.Rows(i)("PaperWidth") / 10000
                            Me.NupPaperHeight.Value = pd.TabPaper.Rows(i)("PaperHeight") / 10000
                            Exit For
                        End If
                        MessageBox.Show("纸张'" & Me.cobPaperName.Text & "'没有定义大小!!!", "页面设置", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub cobPrinterName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cobPrinterName.SelectedIndexChanged
        ' A separate PrintDocument pointed at the chosen printer is used to read that printer's
        ' paper sizes without touching pd.
        Dim p As New PrintDocument
        Try
            p.PrinterSettings.PrinterName = Me.cobPrinterName.Text
            If p.PrinterSettings.PaperSizes.Count > 0 Then
                With Me.cobPaperKind
                    Dim tmpText As String
                    ' Picks the paper name to keep selected. If the kind box is empty, it uses
                    ' pd's default paper name; otherwise it keeps the current text. Because And
                    ' does not short-circuit, both counts are always evaluated.
                    If pd.PrinterSettings.PaperSizes.Count > 0 And .Text = "" Then
                        tmpText = pd.DefaultPageSettings.PaperSize.PaperName
                    Else
                        If p.PrinterSettings.PaperSizes.Count > 0 And .Text = "" Then
                            tmpText = p.DefaultPageSettings.PaperSize.PaperName
                        Else
                            tmpText = .Text
                        End If
                    End If
                    ' The kind list is rebuilt as the printer's own paper names plus "自定义" at the
                    ' end. The kept name is restored if the new printer has it; otherwise the
                    ' printer's default paper is selected.
                    .Items.Clear()
                    Dim dgItem As PaperSize
                    For Each dgItem In p.PrinterSettings.PaperSizes
                        .Items.Add(dgItem.PaperName)
                    Next
                    .Items.Add("自定义")
                    If .Items.IndexOf(tmpText) >= 0 Then
                        .Text = tmpText
                    Else
                        .Text = p.DefaultPageSettings.PaperSize.PaperName
                    End If
                End With
                Dim i As Integer
                ' The custom name list gets only the TabPaper entries whose names do not match a
                ' paper kind of this printer, so a saved custom size never shadows a real printer
                ' paper.
                Me.cobPaperName.Items.Clear()
                If Not pd.TabPaper Is Nothing Then
                    For i = 0 To pd.TabPaper.Rows.Count - 1
                        If Me.cobPaperKind.Items.IndexOf(pd.TabPaper.Rows(i)("PaperName").ToString) < 0 Then Me.cobPaperName.Items.Add(pd.TabPaper.Rows(i)("PaperName").ToString)
                    Next
                End If
            Else
                MessageBox.Show("打印机'" & Me.cobPrinterName.Text & "'不可用,请检查打印机的连接！", "选择打印机", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Any failure while switching printers is reported in a message box with its stack
            ' trace, and the lists are left as they were at that point.
            MessageBox.Show("设置新打印机错误:" & ex.Message & vbLf & ex.StackTrace, "页面设置", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region
#End Region
    Private Sub FrmReportPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If blnRunOne Then Return
        blnRunOne = True
        ' Made visible before filling the controls, so the form shows while the lists and values
        ' load.
        Me.Visible = True
        With Me.cobPrinterName
            .Items.Clear()
            Dim dgItem As String
            ' Lists every installed printer, then selects pd's current printer by name.
            For Each dgItem In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                .Items.Add(dgItem)
            Next
            .Text = pd.PrinterSettings.PrinterName
        End With
        ' RadPaperLandscape1 stands for portrait and RadPaperLandscape2 for landscape, matching
        ' how PDApply maps them back.
        Me.RadPaperLandscape1.Checked = Not pd.DefaultPageSettings.Landscape
        Me.RadPaperLandscape2.Checked = Not RadPaperLandscape1.Checked
        ' Margins and the other lengths below are hundredths of an inch in pd and are shown in
        ' centimetres; a margin of 100 becomes 2.54.
        Me.NupPaperMarginsTop.Value = Convert.ToDecimal(pd.DefaultPageSettings.Margins.Top * 2.54 / 100)
        Me.NupPaperMarginsBottom.Value = Convert.ToDecimal(pd.DefaultPageSettings.Margins.Bottom * 2.54 / 100)
        Me.NupPaperMarginsLeft.Value = Convert.ToDecimal(pd.DefaultPageSettings.Margins.Left * 2.54 / 100)
        Me.NupPaperMarginsRight.Value = Convert.ToDecimal(pd.DefaultPageSettings.Margins.Right * 2.54 / 100)
        Me.NupPaperCols.Value = pd.PaperCols
        Me.NupPaperRows.Value = pd.PaperRows
        Me.NupPaperColsSpace.Value = Convert.ToDecimal(pd.PaperColsSpace * 2.54 / 100)
        Me.NupPaperRowsSpace.Value = Convert.ToDecimal(pd.PaperRowsSpace * 2.54 / 100)
        ' Line widths and the row height values below are copied without unit conversion, and
        ' PDApply writes them back unchanged.
        Me.NupGridLineWidth.Value = Convert.ToDecimal(pd.PaperGridLineWidth)
        Me.NupGridBorderLineWidth.Value = Convert.ToDecimal(pd.PaperGridBorderLineWidth)
        Me.NupHeaderLineWidth.Value = Convert.ToDecimal(pd.PaperHeaderLineWidth)
        Me.NupFooterLineWidth.Value = Convert.ToDecimal(pd.PaperFooterLineWidth)
        Me.txtFontTitle.Text = KhFontToString(pd.FontTitle)
        Me.txtFontSubTitle.Text = KhFontToString(pd.FontSubTitle)
        Me.txtFontHeader.Text = KhFontToString(pd.FontHeader)
        Me.txtFontGrid.Text = KhFontToString(pd.FontGrid)
        Me.txtFontFooter.Text = KhFontToString(pd.FontFooter)
        Me.NupRowSpaceTitle.Value = Convert.ToDecimal(pd.RowSpaceTitle * 2.54 / 100)
        Me.NupRowSpaceSubTitle.Value = Convert.ToDecimal(pd.RowSpaceSubTitle * 2.54 / 100)
        Me.NupRowSpaceHeader.Value = Convert.ToDecimal(pd.RowSpaceHeader * 2.54 / 100)
        Me.NupRowSpaceGrid.Value = Convert.ToDecimal(pd.RowSpaceGrid * 2.54 / 100)
        Me.NupRowHeightMTitle.Value = Convert.ToDecimal(pd.RowHeightMTitle)
        Me.NupRowHeightMSubTitle.Value = Convert.ToDecimal(pd.RowHeightMSubTitle)
        Me.NupRowHeightMHeader.Value = Convert.ToDecimal(pd.RowHeightMHeader)
        Me.NupRowHeightMGrid.Value = Convert.ToDecimal(pd.RowHeightMGrid)
        Me.NupRowHeightMFooter.Value = Convert.ToDecimal(pd.RowHeightMFooter)
        Me.chbPaperFooterIsNearGrid.Checked = pd.PaperFooterIsNearGrid
        Me.ChbPageNumber.Checked = pd.PageIsNumber
        Me.txtPageName.Text = pd.PageName
        ' Size editing starts locked and is unlocked only when "自定义" is chosen in the paper kind
        ' box.
        Me.cobPaperName.Enabled = False
        Me.NupPaperWidth.Enabled = False
        Me.NupPaperHeight.Enabled = False
        Me.chbisPDNeedSave.Checked = Me.pd.IsPdNeedSave
        ' The font boxes are read-only, so fonts change only through the font dialog buttons and
        ' always hold text that the font helpers produced.
        Me.txtFontTitle.ReadOnly = True
        Me.txtFontSubTitle.ReadOnly = True
        Me.txtFontHeader.ReadOnly = True
        Me.txtFontGrid.ReadOnly = True
        Me.txtFontFooter.ReadOnly = True
    End Sub
    ''' <summary>
    ''' Finds the named paper among the sizes of the printer selected in cobPrinterName. It returns
    ''' Nothing when no size matches or when setting the printer throws.
    ''' </summary>
    Private Function GetPaperSize(ByVal strPaperName As String) As PaperSize
        Dim p As New PrintDocument
        Try
            p.PrinterSettings.PrinterName = Me.cobPrinterName.Text
            For Each dgItem As PaperSize In p.PrinterSettings.PaperSizes
                If dgItem.PaperName = strPaperName Then
                    Return dgItem
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("设置新打印机错误:" & ex.Message & vbLf & ex.StackTrace, "页面设置", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Both radios are handled here, and one toggle raises CheckedChanged on each of them.
    ''' </summary>
    Private Sub PaperLandscape_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadPaperLandscape1.CheckedChanged, RadPaperLandscape2.CheckedChanged
        ' On the first call, the two pictures are taken from the form's resources and the picture
        ' box is cleared, without touching the margins.
        If ImgPaperLandscape(0) Is Nothing Then
            Dim res As New System.Resources.ResourceManager(GetType(FrmReportPage))
            ImgPaperLandscape(0) = CType(res.GetObject("PicPaperLandscape.BackgroundImage"), System.Drawing.Image)
            ImgPaperLandscape(1) = CType(res.GetObject("PicPaperLandscape.Image"), System.Drawing.Image)
            Me.PicPaperLandscape.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.PicPaperLandscape.BackgroundImage = Nothing
            Me.PicPaperLandscape.Image = Nothing
        Else
            ' Margins are rotated only in the call raised by RadPaperLandscape1, so each switch
            ' turns them a single quarter-turn rather than two.
            If sender.name.ToString.EndsWith("1") Then
                Dim tmp As Decimal
                If RadPaperLandscape1.Checked Then
                    ' Switching to portrait moves each margin back one side: right takes top, top
                    ' takes left, left takes bottom, and bottom takes the old right. The other
                    ' branch applies the reverse rotation.
                    tmp = Me.NupPaperMarginsRight.Value
                    Me.NupPaperMarginsRight.Value = Me.NupPaperMarginsTop.Value
                    Me.NupPaperMarginsTop.Value = Me.NupPaperMarginsLeft.Value
                    Me.NupPaperMarginsLeft.Value = Me.NupPaperMarginsBottom.Value
                    Me.NupPaperMarginsBottom.Value = tmp
                Else
                    tmp = Me.NupPaperMarginsTop.Value
                    Me.NupPaperMarginsTop.Value = Me.NupPaperMarginsRight.Value
                    Me.NupPaperMarginsRight.Value = Me.NupPaperMarginsBottom.Value
                    Me.NupPaperMarginsBottom.Value = Me.NupPaperMarginsLeft.Value
                    Me.NupPaperMarginsLeft.Value = tmp
                End If
            End If
        End If
        If RadPaperLandscape1.Checked Then
            Me.PicPaperLandscape.Image = ImgPaperLandscape(0)
        Else
            Me.PicPaperLandscape.Image = ImgPaperLandscape(1)
        End If
    End Sub
    Private Sub PDApply()
        ' The printer is set before the paper. cobPaperName.Text holds the chosen paper for both
        ' system and custom papers, because choosing a kind copies its name there.
        pd.SetPrinterName(Me.cobPrinterName.Text)
        '对自定义的纸张尺寸，打印前要处理
        If Me.cobPaperName.Enabled Then
            ' Custom centimetre sizes are scaled by 10000 to match how TabPaper sizes are read
            ' back. For example, 21 becomes 210000.
            pd.SetPaperName(Me.cobPaperName.Text, Convert.ToInt32(Me.NupPaperWidth.Value * 10000), Convert.ToInt32(Me.NupPaperHeight.Value * 10000))
        Else '如果是选择的系统纸张
            pd.SetPaperName(Me.cobPaperName.Text)
        End If
        '设置纸张方向
        If Me.RadPaperLandscape1.Checked Then
            pd.DefaultPageSettings.Landscape = False
        End If
        If Me.RadPaperLandscape2.Checked Then
            pd.DefaultPageSettings.Landscape = True
        End If
        '设置页边距.
        pd.DefaultPageSettings.Margins.Top = CInt(Math.Round(Convert.ToDouble(Me.NupPaperMarginsTop.Value * 100) / 2.54))
        pd.DefaultPageSettings.Margins.Bottom = CInt(Math.Round(Convert.ToDouble(Me.NupPaperMarginsBottom.Value * 100) / 2.54))
        pd.DefaultPageSettings.Margins.Left = CInt(Math.Round(Convert.ToDouble(Me.NupPaperMarginsLeft.Value * 100) / 2.54))
        pd.DefaultPageSettings.Margins.Right = CInt(Math.Round(Convert.ToDouble(Me.NupPaperMarginsRight.Value * 100) / 2.54))
        pd.PaperCols = Me.NupPaperCols.Value
        pd.PaperRows = Me.NupPaperRows.Value
        pd.PaperColsSpace = Math.Round(Convert.ToDouble(Me.NupPaperColsSpace.Value * 100) / 2.54)
        pd.PaperRowsSpace = Math.Round(Convert.ToDouble(Me.NupPaperRowsSpace.Value * 100) / 2.54)
        '设置表头边框和表格的线型粗细.
        pd.PaperGridLineWidth = Me.NupGridLineWidth.Value
        pd.PaperGridBorderLineWidth = Me.NupGridBorderLineWidth.Value
        pd.PaperHeaderLineWidth = Me.NupHeaderLineWidth.Value
        pd.PaperFooterLineWidth = Me.NupFooterLineWidth.Value
        '设置字体
        pd.FontTitle = KhStringToFont(Me.txtFontTitle.Text, "宋体,10.5")
        pd.FontSubTitle = KhStringToFont(Me.txtFontSubTitle.Text, "宋体,10.5")
        pd.FontHeader = KhStringToFont(Me.txtFontHeader.Text, "宋体,10.5")
        pd.FontGrid = KhStringToFont(Me.txtFontGrid.Text, "宋体,10.5")
        pd.FontFooter = KhStringToFont(Me.txtFontFooter.Text, "宋体,10.5")
        '设置行高
        pd.RowHeightMTitle = Me.NupRowHeightMTitle.Value
        pd.RowHeightMSubTitle = Me.NupRowHeightMSubTitle.Value
        pd.RowHeightMHeader = Me.NupRowHeightMHeader.Value
        pd.RowHeightMGrid = Me.NupRowHeightMGrid.Value
        pd.RowHeightMFooter = Me.NupRowHeightMFooter.Value
        '设置行距
        pd.RowSpaceTitle = Convert.ToDouble(Me.NupRowSpaceTitle.Value * 100) / 2.54
        pd.RowSpaceSubTitle = Convert.ToDouble(Me.NupRowSpaceSubTitle.Value * 100) / 2.54
        pd.RowSpaceHeader = Convert.ToDouble(Me.NupRowSpaceHeader.Value * 100) / 2.54
        pd.RowSpaceGrid = Convert.ToDouble(Me.NupRowSpaceGrid.Value * 100) / 2.54
        pd.PaperFooterIsNearGrid = Me.chbPaperFooterIsNearGrid.Checked
        pd.PageIsNumber = Me.ChbPageNumber.Checked
        pd.PageName = Me.txtPageName.Text
        pd.IsPdChanged = True '只要用户设置打印页信息就要保存打印信息
        ' The save flag follows the checkbox, separately from IsPdChanged, which is set on every
        ' apply.
        pd.IsPdNeedSave = Me.chbisPDNeedSave.Checked
    End Sub
End Class
