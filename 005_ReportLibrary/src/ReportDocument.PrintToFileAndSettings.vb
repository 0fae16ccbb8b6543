' Exports the report to a file and saves and restores the document's report, grid and page
' settings as one delimited string. PrintToFile builds a default folder under the application
' directory and finds an unused numbered file stem. The extension the user picks in the save
' dialog decides the output: a JPEG page image, an XML DataSet, or an HTML table, and an .eml
' choice also opens a mailto message. SaveProperty writes every setting as name=value items;
' RestoreProperty reads them back, reapplies paper and printer through SetPaperName and
' SetPrinterName, and marks the layout for rebuilding. PutPDPropertys and PutSelectStyle each
' insert or replace one key in a delimited list.
Imports System.Windows.Forms

Partial Public Class ReportDocument
    Inherits System.Drawing.Printing.PrintDocument

#Region "自定义事件函数"
    ''' <summary>
    ''' Any exception raised during export is caught at the end and shown in a message box, so
    ''' callers never see it.
    ''' </summary>
    Public Sub PrintToFile()
        Dim dsReport As DataSet = New DataSet
        Dim SaveFileDialog1 As SaveFileDialog = New SaveFileDialog
        Try
            Dim strSystemName, strReportType, strReportName As String
            ' Empty names fall back to fixed placeholder text so that every folder segment built
            ' below is non-empty. The report name first falls back to the page title, and only
            ' then to the placeholder.
            If Len(_SystemName) = 0 Then
                strSystemName = "子系统"
            Else
                strSystemName = _SystemName
            End If
            If Len(_ReportType) = 0 Then
                strReportType = "报表类型"
            Else
                strReportType = _ReportType
            End If
            If Len(_ReportName) = 0 Then
                If Len(mPageTitle) = 0 Then
                    strReportName = "报表名称"
                Else
                    strReportName = mPageTitle
                End If
            Else
                strReportName = _ReportName
            End If
            ' The default folder is nested as StartupPath\system\type\report, and each level is
            ' created if it is missing. For example, system "Sales", type "Monthly" and report
            ' "Stock" give StartupPath\Sales\Monthly\Stock.
            Dim strFilePath As String = Application.StartupPath
            If System.IO.Directory.Exists(strFilePath) = False Then   '如果不存在，创建路径
                System.IO.Directory.CreateDirectory(strFilePath)
            End If
            strFilePath = strFilePath + "\" + strSystemName
            If System.IO.Directory.Exists(strFilePath) = False Then   '如果不存在，创建路径
                System.IO.Directory.CreateDirectory(strFilePath)
            End If
            strFilePath = strFilePath + "\" + strReportType
            If System.IO.Directory.Exists(strFilePath) = False Then   '如果不存在，创建路径
                System.IO.Directory.CreateDirectory(strFilePath)
            End If
            strFilePath = strFilePath + "\" + strReportName
            If System.IO.Directory.Exists(strFilePath) = False Then   '如果不存在，创建路径
                System.IO.Directory.CreateDirectory(strFilePath)
            End If
            ' Year, month and day are joined as plain numbers and the first two characters are
            ' dropped, so the century digits of a four-digit year disappear. Month and day are not
            ' zero-padded, so the length of the stem varies.
            Dim strYearMonthDay As String = (System.DateTime.Now.Year.ToString() + System.DateTime.Now.Month.ToString() + System.DateTime.Now.Day.ToString).Substring(2)
            Dim i As Integer
            Dim strFileName, strEmailAddress As String
            ' Two-digit serials are tried in turn. Right(100 + i + 1, 2) gives "01" for i=0, "99"
            ' for i=98 and "00" for i=99. The first stem with no existing file that starts with it
            ' is kept. If every serial is taken, the loop ends on i=100, whose serial is "01".
            For i = 0 To 100
                strFileName = strFilePath + "\" + strYearMonthDay + Right(100 + i + 1, 2)
                If Dir(strFileName + "*.*").Length = 0 Then '找到还没有用过的文件名
                    Exit For
                End If
            Next
            SaveFileDialog1.Title = "请输入文件名，文件名前面为文件编号，由年月日序号八位数字组成"
            SaveFileDialog1.Filter = "Html文件 (*.htm)|*.htm|Xml文件 (*.xml)|*.xml|图片文件 (*.jpg)|*.jpg|发送Email (*.eml)|*.eml|所有文件 (*.*)|*.*"
            ' Only the default file name is suggested here. The extension the user chooses below
            ' decides which export branch runs.
            SaveFileDialog1.FileName = strFileName + "_" + strReportName
            SaveFileDialog1.RestoreDirectory = True
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                strFileName = SaveFileDialog1.FileName
                '保存时去掉文件名的“_第1张”
                Dim k1 As Integer = strFileName.LastIndexOf("_第")
                Dim k2 As Integer = strFileName.LastIndexOf("张"c)
                If k1 >= 0 AndAlso k1 < k2 Then
                    strFileName = strFileName.Substring(0, k1) + strFileName.Substring(k2 + 1)
                    '并且删除表头变化可能造成的原文件
                    strYearMonthDay = Dir(strFileName.Substring(0, strFileName.LastIndexOf(".") - 1) + "*.*")
                    Do
                        If System.IO.File.Exists(strYearMonthDay) Then
                            System.IO.File.Delete(strYearMonthDay)
                        Else
                            Exit Do
                        End If
                        strYearMonthDay = Dir()
                    Loop
                End If
                Dim strExt1, strExtLower As String
                ' The extension is the text after the last dot and is compared in lower case. A
                ' name without a dot makes LastIndexOf return -1, so the whole name becomes the
                ' "extension" and the HTML branch runs.
                strExt1 = strFileName.Substring(strFileName.LastIndexOf(".") + 1)
                strExtLower = strExt1.ToLower
                If strExtLower = "jpg" Then
                    ' pd_ImagePage receives the path without its ".jpg" suffix.
                    pd_ImagePage(strFileName.Substring(0, strFileName.Length - Len(strExt1) - 1))
                ElseIf strExtLower = "xml" Then
                    ' The XML DataSet holds up to three tables: a header table, the detail table
                    ' from GetReportTable, and a footer table. The header and footer tables are
                    ' added only when the page header or page footer text is non-empty.
                    Dim dtReportHeader As New DataTable
                    KHDataLibrary.TableDataHelper.KHTableAddColumn(dtReportHeader, "页头内容=System.String")
                    If Len(mPageHeader) > 0 Then
                        Dim drReportHeader As DataRow = dtReportHeader.NewRow
                        ' The first header row combines title and subtitle as "title(subtitle)".
                        ' Each later header row takes the first column of one PageHeaderA row.
                        drReportHeader.Item(0) = mPageTitle + "(" + mPageSubTitle + ")"
                        dtReportHeader.Rows.Add(drReportHeader)
                        For i = 0 To PageHeaderA.GetLength(0) - 1
                            drReportHeader = dtReportHeader.NewRow
                            drReportHeader.Item(0) = PageHeaderA(i, 0)
                            dtReportHeader.Rows.Add(drReportHeader)
                        Next
                        dtReportHeader.TableName = "报表页头"
                        dsReport.Tables.Add(dtReportHeader)
                    End If
                    Dim dtReportDetail As DataTable = GetReportTable()
                    dtReportDetail.TableName = "报表内容"
                    dsReport.Tables.Add(dtReportDetail)
                    If Len(mPageFooter) > 0 Then
                        Dim dtReportFooter As New DataTable
                        KHDataLibrary.TableDataHelper.KHTableAddColumn(dtReportFooter, "页脚内容=System.String")
                        For i = 0 To PageFooterA.GetLength(0) - 1
                            Dim drReportFooter As DataRow = dtReportFooter.NewRow
                            drReportFooter.Item(0) = PageFooterA(i, 0)
                            dtReportFooter.Rows.Add(drReportFooter)
                        Next
                        dtReportFooter.TableName = "报表页脚"
                        dsReport.Tables.Add(dtReportFooter)
                    End If
                    ' WriteXml writes the DataSet, and the table names set above become the
                    ' element names for their rows.
                    dsReport.WriteXml(strFileName)
                Else
                    ' Every other extension, including htm, eml and any unmatched one, writes only
                    ' the detail table as an HTML page.
                    dsReport.Tables.Add(GetReportTable())
                    If strExt1.ToLower = "eml" Then
                        ' An .eml choice is written as HTML instead, so "a.eml" is saved as
                        ' "a.htm" and the mail step below refers to that file.
                        strFileName = strFileName.Substring(0, strFileName.Length - Len(strExt1)) + "htm"
                    End If
                    ' FileMode.Create overwrites any existing file with the same name.
                    Dim aFile As New System.IO.FileStream(strFileName, IO.FileMode.Create, IO.FileAccess.Write)
                    Dim aBuffer As New System.IO.BufferedStream(aFile)
                    Dim sWrite As New System.IO.StreamWriter(aBuffer)
                    sWrite.WriteLine("<html>")
                    sWrite.WriteLine("<head>")
                    sWrite.WriteLine("<title>")
                    sWrite.WriteLine(strReportName)
                    sWrite.WriteLine("</title>")
                    sWrite.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">")
                    sWrite.WriteLine("</head>")
                    sWrite.WriteLine("<body>")
                    If Len(mPageTitle) > 0 Then
                        sWrite.WriteLine("<center>" + mPageTitle + "<br></center>")
                    End If
                    If Len(mPageSubTitle) > 0 Then
                        sWrite.WriteLine("<center>" + mPageSubTitle + "<br></center>")
                    End If
                    If Len(mPageHeader) > 0 Then
                        For i = 0 To PageHeaderA.GetLength(0) - 1
                            sWrite.WriteLine(PageHeaderA(i, 0) + "<br>")
                        Next
                    End If
                    sWrite.WriteLine("<table border=1>")
                    sWrite.WriteLine("<tr>")
                    ' The header row lists the column names, HTML-encoded. The data loop below
                    ' uses the same column order.
                    For i = 0 To dsReport.Tables(0).Columns.Count - 1
                        sWrite.Write("<td>{0}</td>", System.Web.HttpUtility.HtmlEncode(dsReport.Tables(0).Columns(i).ColumnName))
                    Next
                    sWrite.WriteLine("</tr>")
                    For i = 0 To dsReport.Tables(0).Rows.Count - 1
                        sWrite.WriteLine("<tr>")
                        For j As Integer = 0 To dsReport.Tables(0).Columns.Count - 1
                            strSystemName = dsReport.Tables(0).Rows(i).Item(j).ToString
                            ' Cell text that ends with " 0:00:00" loses those eight characters.
                            ' This way, date values with a midnight time show only the date part.
                            If Len(strSystemName) > 8 AndAlso Right(strSystemName, 8) = " 0:00:00" Then
                                strSystemName = strSystemName.Substring(0, Len(strSystemName) - 8)
                            End If
                            ' Empty cells get &nbsp; so the table still draws their borders.
                            sWrite.Write("<td>{0}</td>", IIf(strSystemName = "", "&nbsp;", System.Web.HttpUtility.HtmlEncode(strSystemName)))
                        Next
                        sWrite.WriteLine("</tr>")
                    Next
                    sWrite.WriteLine("</table>")
                    sWrite.WriteLine("<br>")
                    If Len(mPageFooter) > 0 Then
                        For i = 0 To PageFooterA.GetLength(0) - 1
                            sWrite.WriteLine(PageFooterA(i, 0) + "<br>")
                        Next
                    End If
                    sWrite.WriteLine("</body>")
                    sWrite.WriteLine("</html>")
                    ' Closing the writer flushes the buffered stream and closes the file, which
                    ' must happen before the mail step starts.
                    sWrite.Close()
                    If strExt1.ToLower = "eml" Then
                        ' An empty reply, which is also what InputBox returns on Cancel, ends the
                        ' export and leaves the saved .htm file in place.
                        strEmailAddress = InputBox("请输入接收报表的Email地址:", "发送报表到Email地址", "recipient@mail.example")
                        If Len(strEmailAddress) = 0 Then
                            Exit Sub
                        End If
                        Dim strCommand, strParam, strDirectory, strOpt As String
                        strOpt = "Open"
                        ' The mailto subject is "title(subtitle)", escaped for a URI. The body
                        ' asks the user to attach the saved file by hand, because the file itself
                        ' is not attached here.
                        strParam = "mailto:" + strEmailAddress + "?subject=" + Uri.EscapeDataString(mPageTitle + "(" + mPageSubTitle + ")") + "&body=" + "报" + "表" + "," + "请" + "手" + "动" + "增" + "加" + "刚" + "才" + "保" + "存" + "的" + "文" + "件" + "作" + "为" + "附" + "件" + "."
                        strCommand = Nothing
                        strDirectory = Nothing
                        ' The mailto URI is passed with the "Open" verb to the ShellExecute
                        ' wrapper, with no extra parameters or directory.
                        KHPublicLibrary.PublicAPI.ShellExecute(0, strOpt, strParam, strCommand, strDirectory, 0)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("报表导出时发生错误,错误信息:" + ex.Message, "错误提示")
        End Try
    End Sub

    ''' <summary>
    ''' Inserts or replaces one key=value item in a list whose items are separated by Chr(26). The
    ''' key is stored in lower case. Searching with a separator in front of the key matches only at
    ''' the start of an item. An existing item is replaced by a non-greedy match up to the next
    ''' separator on the separator-wrapped list, and the wrapping separators are trimmed afterwards.
    ''' When the list is empty, appending leaves a leading separator.
    ''' </summary>
    Public Sub PutPDPropertys(ByVal strFieldCode As String, ByVal strFieldValue As String, ByRef strSelectStyles As String)
        Dim split As String = Chr(26)
        Dim strTemp As String
        If KHPublicLibrary.PublicString.KHFindstrIndex(split + strSelectStyles, split + strFieldCode.ToLower + "=", True) >= 0 Then
            '已经存在则删除后重新追加
            strTemp = split + strFieldCode.ToLower + "=" + strFieldValue + split
            strSelectStyles = KHPublicLibrary.PublicString.KHReplacestr(split + strSelectStyles + split, split + strFieldCode.ToLower + "=[\s\S]*?" + split, strTemp, True).Trim(CType(split, Char()))
        Else
            '不存在则直接追加到后面
            strSelectStyles = strSelectStyles + split + strFieldCode.ToLower + "=" + strFieldValue
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as PutPDPropertys but uses commas. For example, "a=1,b=2" with B=3 is
    ''' wrapped to ",a=1,b=2,", the ",b=...," match is replaced with ",b=3,", and the trim gives
    ''' "a=1,b=3". A value must not contain a comma, because the match stops at the first comma.
    ''' </summary>
    Public Sub PutSelectStyle(ByVal strFieldCode As String, ByVal strFieldValue As String, ByRef strSelectStyles As String)
        Dim split As String = ","
        Dim strTemp As String
        If KHPublicLibrary.PublicString.KHFindstrIndex(split + strSelectStyles, split + strFieldCode.ToLower + "=", True) >= 0 Then
            '已经存在则删除后重新追加
            strTemp = split + strFieldCode.ToLower + "=" + strFieldValue + split
            strSelectStyles = KHPublicLibrary.PublicString.KHReplacestr(split + strSelectStyles + split, split + strFieldCode.ToLower + "=[\s\S]*?" + split, strTemp, True).Trim(CType(split, Char()))
        Else
            '不存在则直接追加到后面
            strSelectStyles = strSelectStyles + split + strFieldCode.ToLower + "=" + strFieldValue
        End If
    End Sub

    Public Sub RePreview()
        ' The preview is reopened only when pdlg reports Modal. The document is attached again
        ' before Show, so the dialog uses this instance with its reset preview state.
        If pdlg.Modal Then
            Me.IsPreview = True
            Me.PageNumberCurrent = -1 '为了打印顺序，设置为-1，在pd_PrintPage时再初始化
            pdlg.Document = Me
            pdlg.Show()
        End If
    End Sub

    ''' <summary>
    ''' In VB, comparing a string to Nothing is also true for "", so an empty string returns early
    ''' as well. There is no error handling here, so a non-numeric SystemID, ReportID or margin
    ''' makes CInt throw out of this method.
    ''' </summary>
    Public Sub RestoreProperty(ByVal strProperty As String)
        If strProperty = Nothing Then
            Exit Sub
        End If
        Dim i, p As Integer
        Dim PropertyArray() As String
        Dim strFieldValue, strFieldName As String
        ' Items may be separated by Chr(27), which SaveProperty writes, or by Chr(0). The trailing
        ' Chr(27) from SaveProperty leaves an empty last item, which fails the "=" test and is
        ' skipped.
        PropertyArray = strProperty.Split(New Char() {Chr(0), Chr(27)})
        For i = 0 To PropertyArray.Length - 1
            p = PropertyArray(i).IndexOf("=")
            If p >= 0 Then
                strFieldName = PropertyArray(i).Substring(0, p)
                ' The value is everything after the first "=", so a value may itself contain "=".
                ' Names not listed below are ignored.
                strFieldValue = PropertyArray(i).Substring(p + 1)
                Select Case strFieldName
                    Case "SystemID"
                        Me.SystemID = CInt(strFieldValue)
                    Case "SystemName"
                        Me.SystemName = strFieldValue
                    Case "ReportID"
                        Me.ReportID = CInt(strFieldValue)
                    Case "ReportCode"
                        Me.ReportCode = strFieldValue
                    Case "ReportName"
                        Me.ReportName = strFieldValue
                    Case "ReportType"
                        Me.ReportType = strFieldValue
                    Case "ReportMemo"
                        Me.ReportMemo = strFieldValue
                    Case "PageTitle"
                        Me.PageTitle = strFieldValue
                    Case "PageSubTitle"
                        Me.PageSubTitle = strFieldValue
                    Case "PageHeader"
                        Me.PageHeader = strFieldValue
                    Case "PageFooter"
                        Me.PageFooter = strFieldValue
                    Case "GridPrintWhere"
                        Me.GridPrintWhere = strFieldValue
                    Case "GridSelectStyle"
                        Me.GridSelectStyle = strFieldValue
                    Case "GridPrintFields"
                        Me.GridPrintFields = strFieldValue
                    Case "GridTotalFields"
                        Me.GridTotalFields = strFieldValue
                    Case "GridChineseField"
                        Me.GridChineseField = strFieldValue
                    Case "GridSortFields"
                        Me.GridSortFields = strFieldValue
                    Case "GridPaginationFields"
                        Me.GridPaginationFields = strFieldValue
                    Case "GridStatisticsFields"
                        Me.GridStatisticsFields = strFieldValue
                    Case "GridSumFields"
                        Me.GridSumFields = strFieldValue
                    Case "GridRowToColFields"
                        Me.GridRowToColFields = strFieldValue
                    Case "PdPropertys"
                        Me.PDPropertys = strFieldValue
                    Case "PrinterName"
                        ' The printer goes through SetPrinterName, so a name that is not installed
                        ' falls back to another installed printer instead of being stored as
                        ' given.
                        Me.SetPrinterName(strFieldValue)
                    Case "PaperName"
                        Me.PaperName = strFieldValue
                    Case "PaperWidth"
                        ' Val makes non-numeric size text parse as 0, and the test below then
                        ' skips the custom-size path.
                        Me.PaperWidth = CInt(Val(strFieldValue))
                    Case "PaperHeight"
                        Me.PaperHeight = CInt(Val(strFieldValue))
                    Case "PaperIsLandscape"
                        Me.DefaultPageSettings.Landscape = CBool(strFieldValue)
                    Case "PaperMargin.Left"
                        Me.DefaultPageSettings.Margins.Left = CInt(strFieldValue)
                    Case "PaperMargin.Right"
                        Me.DefaultPageSettings.Margins.Right = CInt(strFieldValue)
                    Case "PaperMargin.Top"
                        Me.DefaultPageSettings.Margins.Top = CInt(strFieldValue)
                    Case "PaperMargin.Bottom"
                        Me.DefaultPageSettings.Margins.Bottom = CInt(strFieldValue)
                End Select
            End If
        Next
        ' The saved PaperWidth and PaperHeight come from PaperSize, which is measured in
        ' hundredths of an inch. Multiplying by 254 expresses them in thousandths of a millimetre.
        ' For example, 827 × 254 = 210058, and the two-size SetPaperName divides this back to 827.
        If Me.PaperName <> Nothing AndAlso Me.PaperWidth > 0 AndAlso Me.PaperHeight > 0 Then
            SetPaperName(Me.PaperName, Me.PaperWidth * 254, Me.PaperHeight * 254)
        Else
            If Me.PaperName <> Nothing Then
                SetPaperName(Me.PaperName)
            End If
        End If
        '标记显示变量发生了变化，下次PrintPage时需重新设置
        Me.IsTableChange = True
        Me.IsPaperChange = True
    End Sub

    Public Function SaveProperty() As String
        Dim strProperty As System.Text.StringBuilder = New System.Text.StringBuilder
        ' Each item is written as name=value followed by Chr(27), in a fixed order, and the last
        ' item also gets a separator. A value that itself contains Chr(27) would be split apart by
        ' RestoreProperty.
        strProperty.Append("SystemID=")
        strProperty.Append(Me.SystemID)
        strProperty.Append(Chr(27))
        strProperty.Append("SystemName=")
        strProperty.Append(Me.SystemName)
        strProperty.Append(Chr(27))
        strProperty.Append("ReportID=")
        strProperty.Append(Me.ReportID)
        strProperty.Append(Chr(27))
        strProperty.Append("ReportCode=")
        strProperty.Append(Me.ReportCode)
        strProperty.Append(Chr(27))
        strProperty.Append("ReportName=")
        strProperty.Append(Me.ReportName)
        strProperty.Append(Chr(27))
        strProperty.Append("ReportType=")
        strProperty.Append(Me.ReportType)
        strProperty.Append(Chr(27))
        strProperty.Append("ReportMemo=")
        strProperty.Append(Me.ReportMemo)
        strProperty.Append(Chr(27))
        strProperty.Append("PageTitle=")
        strProperty.Append(Me.PageTitle)
        strProperty.Append(Chr(27))
        strProperty.Append("PageSubTitle=")
        strProperty.Append(Me.PageSubTitle)
        strProperty.Append(Chr(27))
        strProperty.Append("PageHeader=")
        strProperty.Append(Me.PageHeader)
        strProperty.Append(Chr(27))
        strProperty.Append("PageFooter=")
        strProperty.Append(Me.PageFooter)
        strProperty.Append(Chr(27))
        strProperty.Append("GridPrintWhere=")
        strProperty.Append(Me.GridPrintWhere)
        strProperty.Append(Chr(27))
        strProperty.Append("GridSelectStyle=")
        strProperty.Append(Me.GridSelectStyle)
        strProperty.Append(Chr(27))
        strProperty.Append("GridPrintFields=")
        strProperty.Append(Me.GridPrintFields)
        strProperty.Append(Chr(27))
        strProperty.Append("GridTotalFields=")
        strProperty.Append(Me.GridTotalFields)
        strProperty.Append(Chr(27))
        strProperty.Append("GridChineseField=")
        strProperty.Append(Me.GridChineseField)
        strProperty.Append(Chr(27))
        strProperty.Append("GridSortFields=")
        strProperty.Append(Me.GridSortFields)
        strProperty.Append(Chr(27))
        strProperty.Append("GridPaginationFields=")
        strProperty.Append(Me.GridPaginationFields)
        strProperty.Append(Chr(27))
        strProperty.Append("GridStatisticsFields=")
        strProperty.Append(Me.GridStatisticsFields)
        strProperty.Append(Chr(27))
        strProperty.Append("GridSumFields=")
        strProperty.Append(Me.GridSumFields)
        strProperty.Append(Chr(27))
        strProperty.Append("GridRowToColFields=")
        strProperty.Append(Me.GridRowToColFields)
        strProperty.Append(Chr(27))
        strProperty.Append("PdPropertys=")
        strProperty.Append(Me.PDPropertys)
        strProperty.Append(Chr(27))
        strProperty.Append("PrinterName=")
        ' The printer and paper values are read from the live PrinterSettings and
        ' DefaultPageSettings, not from the class's own fields.
        strProperty.Append(Me.PrinterSettings.PrinterName)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperName=")
        strProperty.Append(Me.DefaultPageSettings.PaperSize.PaperName)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperWidth=")
        strProperty.Append(Me.DefaultPageSettings.PaperSize.Width)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperHeight=")
        strProperty.Append(Me.DefaultPageSettings.PaperSize.Height)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperIsLandscape=")
        ' Landscape is written as "True" or "False", which CBool in RestoreProperty parses back.
        strProperty.Append(Me.DefaultPageSettings.Landscape)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperMargin.Left=")
        strProperty.Append(Me.DefaultPageSettings.Margins.Left)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperMargin.Right=")
        strProperty.Append(Me.DefaultPageSettings.Margins.Right)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperMargin.Top=")
        strProperty.Append(Me.DefaultPageSettings.Margins.Top)
        strProperty.Append(Chr(27))
        strProperty.Append("PaperMargin.Bottom=")
        strProperty.Append(Me.DefaultPageSettings.Margins.Bottom)
        strProperty.Append(Chr(27))
        Return strProperty.ToString
    End Function

    ''' <summary>
    ''' If the printer reports no paper sizes, a warning is shown and nothing changes. The loop does
    ''' not stop at a match, so the last size with an equal name wins. When no name matches, the
    ''' current paper is left unchanged.
    ''' </summary>
    Public Sub SetPaperName(ByVal strPaperName As String)
        If Me.PrinterSettings.PaperSizes.Count <= 0 Then
            MessageBox.Show("设置打印机'" + Me.PrinterSettings.PrinterName + "'的" + "纸" + "张" + "失" + "败" + "," + "请" + "检" + "查" + "打" + "印" + "机" + "的" + "连" + "接" + "！", "设定打印纸", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        For Each pz As Drawing.Printing.PaperSize In Me.PrinterSettings.PaperSizes
            If strPaperName = pz.PaperName Then
                Me.DefaultPageSettings.PaperSize = pz
                ' CStr of the PaperKind enum stores its numeric value as text.
                Me.PaperKind = CStr(pz.Kind)
                Me.PaperName = pz.PaperName
            End If
        Next
    End Sub

    ''' <summary>
    ''' This overload returns at the first paper size whose name matches. Only when no size matches
    ''' does it register a new printer form with the given dimensions. It then runs the one-argument
    ''' lookup again to pick up the new size, if the printer now lists it.
    ''' </summary>
    Public Sub SetPaperName(ByVal strPaperName As String, ByVal intPaperWith As Integer, ByVal intPaperHeight As Integer)
        If Me.PrinterSettings.PaperSizes.Count <= 0 Then
            MessageBox.Show("设置打印机'" + Me.PrinterSettings.PrinterName + "'的" + "纸" + "张" + "失" + "败" + "," + "请" + "检" + "查" + "打" + "印" + "机" + "的" + "连" + "接" + "！", "设定打印纸", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        For Each pz As Drawing.Printing.PaperSize In Me.PrinterSettings.PaperSizes
            If strPaperName = pz.PaperName Then
                Me.DefaultPageSettings.PaperSize = pz
                Me.PaperKind = CStr(pz.Kind)
                Me.PaperName = pz.PaperName
                Exit Sub
            End If
        Next
        '新增加一种纸张
        Dim mySize As KHPublicLibrary.PublicAPI.SIZEL
        Dim pz1 As Drawing.Printing.PaperSize
        mySize.cx = intPaperWith
        mySize.cy = intPaperHeight
        ' KHAddNewPrintForm receives the sizes unchanged. The PaperSize built here, with each size
        ' divided by 254 back to hundredths of an inch, serves only as a success flag for the
        ' check below.
        pz1 = If(KHPublicLibrary.PublicSystem.KHAddNewPrintForm(Me.PrinterSettings.PrinterName, mySize, strPaperName) Is Nothing, Nothing, New Drawing.Printing.PaperSize(strPaperName, intPaperWith \ 254, intPaperHeight \ 254))
        If pz1 IsNot Nothing Then
            SetPaperName(strPaperName)
        End If
    End Sub

    ''' <summary>
    ''' An exact match among the installed printers updates both PrinterSettings and the PrinterName
    ''' field. A warning is shown if that printer is not valid, and the method returns.
    ''' </summary>
    Public Sub SetPrinterName(ByVal strPrinterName As String)
        Dim strPrinterName1 As String
        For Each strPrinterName1 In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If strPrinterName = strPrinterName1 Then
                Me.PrinterSettings.PrinterName = strPrinterName1
                Me.PrinterName = strPrinterName1
                If Not Me.PrinterSettings.IsValid Then
                    MessageBox.Show("所指定的打印机'" + strPrinterName1 + "'" + "不" + "可" + "用" + "," + "请" + "检" + "查" + "打" + "印" + "机" + "的" + "连" + "接" + "！", "设定打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Exit Sub
            End If
        Next
        ' Without a match, each installed printer is set in turn until the valid default one is
        ' selected; without such a printer the last one listed stays selected.
        For Each strPrinterName1 In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            Me.PrinterName = strPrinterName1
            Me.PrinterSettings.PrinterName = strPrinterName1
            ' IsValid is checked first, and AndAlso skips the default-printer test for a printer
            ' that is not valid.
            If Me.PrinterSettings.IsValid AndAlso Me.PrinterSettings.IsDefaultPrinter Then
                Exit For
            End If
        Next
    End Sub
#End Region
End Class
