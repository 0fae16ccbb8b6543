' Extends the print document with the string and table helpers that feed a report's layout and
' header/footer text. Style and property lookups read "code=value" entries out of delimited
' setting strings. GetHeaderFooterFieldA parses HeaderFooterField into three parallel arrays of
' bracketed codes, bracketed names and values, and the four converters build those arrays on first
' use before swapping one form of a token for another. GetReportTable runs the table and paper
' setup when their change flags are set, then copies the page table with only the chosen print,
' pagination and serial columns. NoteTickCount reports elapsed milliseconds against two stored
' tick counts.
Imports KHDataLibrary
Imports KHPublicLibrary

Partial Public Class ReportDocument
    Inherits System.Drawing.Printing.PrintDocument

    '2003-11-20，No:2

#Region " 组件设计器生成的代码 "


    '组件设计器所必需的
    '注意: 以下过程是组件设计器所必需的
    '可以使用组件设计器修改它。  不要使用代码编辑器修改它。
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ReportDocument))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList3
        '
        Me.ImageList3.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        '
        'AddedButtonsImageList
        '
        Me.AddedButtonsImageList = Me.ImageList3

    End Sub

#End Region

    Public Function GetSelectStyle(ByVal strFieldCode As String, ByVal strSelectStyles As String, ByVal strDefault As String) As String
        '2007-06-20:
        Dim intPosBegin As Integer, strKey As String, strTemp As String, strItem As String
        strKey = ","
        ' The code is matched case-insensitively with a leading separator, so "code=" cannot match
        ' the tail of a longer code. With ",a=1,b=2" the search for ",b=" finds index 4. In the
        ' original "a=1,b=2", index 4 is where "b" starts, so the one-character offset from the
        ' prefix lands exactly on the entry.
        intPosBegin = (strKey & strSelectStyles.ToLower).IndexOf(strKey & strFieldCode.ToLower + "=")
        If intPosBegin >= 0 Then
            ' The substring is cut from the original, not the lowered, string, so the returned
            ' value keeps its case. A null style string fails on ToLower.
            Call PublicString.KHSubStr(strSelectStyles.Substring(intPosBegin), strKey, strItem, 1)
            Call PublicString.KHSubStr(strItem, "=", strTemp, 2)
            Return strTemp
        Else
            ' The caller's default is returned when the code is absent, including when the style
            ' string is empty.
            Return strDefault
        End If
    End Function

    Public Sub GetHeaderFooterFieldA()
        '2007-12-05:
        Dim strHeaderFooterField As String, intPageField As Integer, intPageFieldC As Integer
        Dim strHeaderFooterFieldA() As String
        strHeaderFooterField = HeaderFooterField
        If Len(strHeaderFooterField) > 0 Then
            intPageFieldC = 0
            ' Entries are separated by character 24 and come in groups of code, name and value.
            Dim KeyChar() As Char = {ChrW(24)}
            strHeaderFooterFieldA = strHeaderFooterField.Split(KeyChar) '项目代码,项目名称，项目内容，一组三个参数
            ' Only whole groups are read. Seven parts give i = 0 and 3, so two fields are made and
            ' the trailing part is ignored.
            For intPageField = 0 To strHeaderFooterFieldA.Length - 3 Step 3
                '新的字段:
                ReDim Preserve mstrHeaderFooterFieldCodeA(intPageFieldC)
                ReDim Preserve mstrHeaderFooterFieldNameA(intPageFieldC)
                ReDim Preserve mstrHeaderFooterFieldValueA(intPageFieldC)
                ' Codes and names are stored in brackets, which is the token form the converters
                ' search for in header/footer text.
                mstrHeaderFooterFieldCodeA(intPageFieldC) = "[" & strHeaderFooterFieldA(intPageField) & "]"
                mstrHeaderFooterFieldNameA(intPageFieldC) = "[" & strHeaderFooterFieldA(intPageField + 1) & "]"
                mstrHeaderFooterFieldValueA(intPageFieldC) = strHeaderFooterFieldA(intPageField + 2)
                intPageFieldC = intPageFieldC + 1
            Next
        Else
            ' With no setting, the arrays are made empty rather than left as Nothing, so the
            ' converters' Is Nothing check does not parse again on every call.
            ReDim Preserve mstrHeaderFooterFieldCodeA(-1)
            ReDim Preserve mstrHeaderFooterFieldNameA(-1)
            ReDim Preserve mstrHeaderFooterFieldValueA(-1)
        End If
    End Sub

    Function GetPDPropertys(ByVal strFieldCode As String, ByVal strSelectStyles As String, ByVal strDefault As String) As String
        '2006-05-08:获取: 属性设置
        Dim intPosBegin As Integer, strKey As String, strTemp As String, strItem As String
        ' This is the same lookup as GetSelectStyle, but entries are separated by character 24's
        ' neighbour, ChrW(26), instead of a comma.
        strKey = ChrW(26)
        intPosBegin = (strKey & strSelectStyles.ToLower).IndexOf(strKey & strFieldCode.ToLower & "=")
        If intPosBegin >= 0 Then
            Call PublicString.KHSubStr(strSelectStyles.Substring(intPosBegin), strKey, strItem, 1)
            Call PublicString.KHSubStr(strItem, "=", strTemp, 2)
            Return strTemp
        Else
            Return strDefault
        End If
    End Function

#Region "1.GetHeaderFooterFieldName"
    Public Function HeaderFooterCodeToName(ByVal strHeaderFooter As String) As String
        Dim strTemp As String, i As Integer
        strTemp = strHeaderFooter
        If Len(strTemp) > 0 Then
            ' The arrays are parsed lazily on first use, and each converter repeats this check.
            If mstrHeaderFooterFieldCodeA Is Nothing Then Call GetHeaderFooterFieldA()
            For i = 0 To mstrHeaderFooterFieldCodeA.Length - 1
                ' The brackets are backslash-escaped because the search text is treated as a
                ' pattern, so "[code]" is matched literally rather than as a character class.
                strTemp = PublicString.KHReplacestr(strTemp, mstrHeaderFooterFieldCodeA(i).Replace("[", "\[").Replace("]", "\]"), mstrHeaderFooterFieldNameA(i), True)
            Next
        End If
        Return strTemp
    End Function
    Public Function HeaderFooterCodeToValue(ByVal strHeaderFooter As String) As String
        Dim strTemp As String, i As Integer
        strTemp = strHeaderFooter
        If Len(strTemp) > 0 Then
            If mstrHeaderFooterFieldCodeA Is Nothing Then Call GetHeaderFooterFieldA()
            For i = 0 To mstrHeaderFooterFieldCodeA.Length - 1
                ' Each token becomes "name: value" with the brackets dropped from the name. A
                ' value ending in " 0:00:00" loses that time part.
                strTemp = PublicString.KHReplacestr(strTemp, mstrHeaderFooterFieldCodeA(i).Replace("[", "\[").Replace("]", "\]"), mstrHeaderFooterFieldNameA(i).Replace("[", "").Replace("]", "") & ": " & mstrHeaderFooterFieldValueA(i).Replace(" 0:00:00", ""), True)
            Next
        End If
        Return strTemp
    End Function
    Public Function HeaderFooterNameToCode(ByVal strHeaderFooter As String) As String
        Dim strTemp As String, i As Integer
        strTemp = strHeaderFooter
        If Len(strTemp) > 0 Then
            If mstrHeaderFooterFieldCodeA Is Nothing Then Call GetHeaderFooterFieldA()
            For i = 0 To mstrHeaderFooterFieldCodeA.Length - 1
                strTemp = PublicString.KHReplacestr(strTemp, mstrHeaderFooterFieldNameA(i).Replace("[", "\[").Replace("]", "\]"), mstrHeaderFooterFieldCodeA(i), True)
            Next
        End If
        Return strTemp
    End Function
    Public Function HeaderFooterValueToCode(ByVal strHeaderFooter As String) As String
        Dim strTemp As String, i As Integer, intFind As Integer
        strTemp = strHeaderFooter
        If Len(strTemp) > 0 Then
            intFind = 0
            If mstrHeaderFooterFieldCodeA Is Nothing Then Call GetHeaderFooterFieldA()
            For i = 0 To mstrHeaderFooterFieldCodeA.Length - 1 Step 1
                ' Texts that already hold a bracketed code are left alone. Only the count being
                ' zero matters, not its size.
                If strHeaderFooter.IndexOf(mstrHeaderFooterFieldCodeA(i)) >= 0 Then
                    intFind += 1
                End If
            Next
            If intFind = 0 Then
                For i = 0 To mstrHeaderFooterFieldCodeA.Length - 1
                    ' "name: " followed by the shortest run of any characters up to the first "}"
                    ' is turned back into "[code]}". This undoes HeaderFooterCodeToValue only when
                    ' the value was written before a closing brace.
                    strTemp = PublicString.KHReplacestr(strTemp, mstrHeaderFooterFieldNameA(i).Replace("[", "").Replace("]", "") & ":\ [\s\S]*?\}", mstrHeaderFooterFieldCodeA(i) & "}", True)
                Next
            End If
        End If

        Return strTemp
    End Function
#End Region


    Public Function JoinFieldValue(ByVal RowTemp As DataRow, ByVal strFieldA() As String, Optional ByVal intFieldPosA() As Integer = Nothing, Optional ByVal intFieldlenA() As Integer = Nothing, Optional ByVal strFieldValueA() As String = Nothing, Optional ByVal strSelectStyles As String = Nothing) As String
        '单一表名,多个字段名并存,以逗号分页:如: A销号 ,B单号 ,C行号, D说明
        Dim strTemp As String, i As Integer
        strTemp = ""
        ' Without both position and length arrays, the whole trimmed column value is used.
        ' Otherwise a fixed slice of it is used.
        If intFieldPosA Is Nothing OrElse intFieldlenA Is Nothing Then
            For i = 0 To strFieldA.Length - 1
                ' With no styles, or an empty field name, only a bare comma is added. That happens
                ' even at index 0, so such output starts with a comma.
                If strSelectStyles Is Nothing OrElse Len(strFieldA(i)) = 0 Then
                    strTemp += ","
                Else
                    If strFieldValueA Is Nothing OrElse Len(strFieldValueA(i)) = 0 Then
                        ' The label is looked up by field name, and the name itself is the label
                        ' when it has no style entry.
                        strTemp = strTemp & IIf(i = 0, "", ",") & GetSelectStyle(strFieldA(i), strSelectStyles, strFieldA(i)) & ":"
                    Else
                        strTemp = strTemp & IIf(i = 0, "", ",") & GetSelectStyle(strFieldValueA(i), strSelectStyles, strFieldValueA(i)) & ":"
                    End If
                End If
                If Len(strFieldA(i)) > 0 Then
                    If strFieldValueA Is Nothing Then
                        ' A non-empty value-field name turns the output into "code(name)" below.
                        ' Otherwise the trimmed column text stands alone.
                        strTemp += RowTemp(strFieldA(i)).ToString.Trim
                    Else
                        If Len(strFieldValueA(i)) = 0 Then
                            strTemp += RowTemp(strFieldA(i)).ToString.Trim
                        Else
                            '代码/名称
                            strTemp += RowTemp(strFieldA(i)).ToString.Trim & "(" & RowTemp(strFieldValueA(i)).ToString.Trim & ")"
                        End If
                    End If
                End If
            Next
        Else
            For i = 0 To strFieldA.Length - 1
                If strSelectStyles Is Nothing OrElse Len(strFieldA(i)) = 0 Then
                    strTemp += ","
                Else
                    If strFieldValueA Is Nothing Then
                        strTemp = strTemp & IIf(i = 0, "", ",") & GetSelectStyle(strFieldA(i), strSelectStyles, strFieldA(i)) & ":"
                    Else
                        If Len(strFieldValueA(i)) = 0 Then
                            strTemp = strTemp & IIf(i = 0, "", ",") & GetSelectStyle(strFieldA(i), strSelectStyles, strFieldA(i)) & ":"
                        Else
                            strTemp = strTemp & IIf(i = 0, "", ",") & GetSelectStyle(strFieldValueA(i), strSelectStyles, strFieldValueA(i)) & ":"
                        End If
                    End If
                End If

                If Len(strFieldA(i)) > 0 Then
                    If strFieldValueA Is Nothing Then
                        ' Positions are 1-based. The text is padded with pos-1+len spaces so
                        ' Substring never runs past the end. For "AB12" with pos 3 and len 4,
                        ' Substring(2,4) of the padded text is "12  ", and it is trimmed to "12".
                        strTemp += Trim((RowTemp(strFieldA(i)).ToString & Space(intFieldPosA(i) - 1 + intFieldlenA(i))).Substring(intFieldPosA(i) - 1, intFieldlenA(i)))
                    Else
                        If Len(strFieldValueA(i)) = 0 Then
                            strTemp += Trim((RowTemp(strFieldA(i)).ToString & Space(intFieldPosA(i) - 1 + intFieldlenA(i))).Substring(intFieldPosA(i) - 1, intFieldlenA(i)))
                        Else
                            strTemp += Trim((RowTemp(strFieldA(i)).ToString & Space(intFieldPosA(i) - 1 + intFieldlenA(i))).Substring(intFieldPosA(i) - 1, intFieldlenA(i))) & "(" & Trim(RowTemp(strFieldValueA(i)).ToString) & ")"
                        End If
                    End If
                End If
            Next
        End If
        Return strTemp
    End Function

    Public Function GridFieldStyleSort(ByVal strFields) As String
        Dim i As Integer, strGridFieldStyleSorts() As String
        If Len(strFields) > 0 Then
            strGridFieldStyleSorts = strFields.Split(",")
            For i = 0 To strGridFieldStyleSorts.Length - 1
                ' Each field gets a four-digit prefix of 1000 plus its ".Index" style, or 3000+i
                ' when it has none. For "A,B" with only A.Index=5, the keys are "1005A" and
                ' "3001B". Fields without an index therefore follow indexed ones in their original
                ' order.
                strGridFieldStyleSorts(i) = CStr(1000 + Val(GetSelectStyle(strGridFieldStyleSorts(i) & ".Index", GridSelectStyle, 2000 + i))) & strGridFieldStyleSorts(i)
            Next
            ' The sort is a string sort, so equal prefixes fall back to ordering by field name.
            Array.Sort(strGridFieldStyleSorts)
            strFields = ""
            For i = 0 To strGridFieldStyleSorts.Length - 1
                ' Substring(4) strips the prefix, which is right only while the prefix stays four
                ' digits, that is, for sums from 1000 to 9999.
                strFields = strFields & IIf(strFields = "", "", ",") & strGridFieldStyleSorts(i).Substring(4)
            Next
        End If
        Return strFields
    End Function

    Public Function GetReportTable() As DataTable
        '2007-11-15:真实结果集
        Dim strFieldValue As String
        ' Each flag is cleared before its setup runs, so setup happens once per change.
        ' As in OnBeginPrint, a new table is also laid out again, and a layout run again starts
        ' from the detail and statistics rows only, so its total rows are not added twice.
        If IsTableChange = True Then
            IsTableChange = False
            IsPaperChange = True
            Call PrintSetupTable()
        ElseIf IsPaperChange AndAlso mPageTable IsNot Nothing Then
            mPageTable = TableDataHelper.KHTableCopy(mPageTable, Nothing, "C合计性质='0明细项' OR C合计性质='1统计项'", "B排序项目,C合计性质", Nothing, Nothing)
        End If
        If IsPaperChange Then
            IsPaperChange = False
            Call PrintSetupPaper() '纸张格式设置
        End If
        ' Setup may leave no page table, and then there is nothing to copy.
        If mPageTable Is Nothing Then Return Nothing
        ' The column list is built only when both print fields and their styles are present.
        ' Otherwise nothing is returned.
        If GridPrintFieldA Is Nothing OrElse GridSelectStyleA Is Nothing Then
        Else
            If GridPrintFieldA.Length > 0 Then
                ' A serial-number column given first in the print fields is placed ahead of
                ' everything else.
                If GridPrintFieldA(0) = "序号" Then
                    '2007-12-29，直接指定了序号列
                    strFieldValue = strFieldValue & IIf(Len(strFieldValue) = 0, "", ",") & (GridPrintFieldA(0)) & "=" & GridSelectStyleA(0)
                End If
            End If

            '2007-12-29，直接指定了分页列
            If GridPaginationFieldNameA IsNot Nothing Then
                ' GridPaginationFieldA is indexed by the length of GridPaginationFieldNameA, so
                ' both arrays must be at least that long.
                For i As Integer = 0 To GridPaginationFieldNameA.Length - 1
                    If Len(GridPaginationFieldA(i)) > 0 AndAlso ("," & strFieldValue).IndexOf("," & GridPaginationFieldA(i) & "=") < 0 Then
                        strFieldValue = strFieldValue & IIf(Len(strFieldValue) = 0, "", ",") & GridPaginationFieldA(i) & "=" & GetSelectStyle(GridPaginationFieldA(i), GridSelectStyle, GridPaginationFieldA(i))
                    End If
                Next
            End If

            For i As Integer = 0 To GridPrintFieldA.Length - 1
                ' A field already in the list as "field=" is skipped, so a pagination or serial
                ' column is not added twice. The first style seen for it wins.
                If Len(GridPrintFieldA(i)) > 0 AndAlso ("," & strFieldValue).IndexOf("," & GridPrintFieldA(i) & "=") < 0 Then
                    strFieldValue = strFieldValue & IIf(Len(strFieldValue) = 0, "", ",") & GridPrintFieldA(i) & "=" & GridSelectStyleA(i)
                End If
            Next
        End If
        ' Comparing a String to Nothing is also true for an empty string, so an empty column list
        ' returns Nothing.
        If strFieldValue = Nothing Then Return Nothing
        '2007-11-29
        Return TableDataHelper.KHTableCopy(mPageTable, strFieldValue, "C合计性质<>'2折行项' and C合计性质<>'X页计项' and C合计性质<>'Z空行项'", "B排序项目,C合计性质", Nothing, Nothing)
    End Function

    Public Function NoteTickCount(Optional ByVal strText As String = "") As String
        ' The text itself is not used, only whether it is empty. Empty reports the time since the
        ' begin count as a grand total, and anything else reports the time since the previous
        ' call.
        If strText = "" Then
            NoteTickCount = "总计" & (PublicDate.KHTickCount() - lngBeginTickCount) & "毫" & "秒"
        Else
            NoteTickCount = "合计" & (PublicDate.KHTickCount() - lngLastTickCount) & "毫" & "秒"
        End If
        ' Every call resets the last count, so successive non-empty calls give split times between
        ' steps.
        lngLastTickCount = PublicDate.KHTickCount()
    End Function
End Class
