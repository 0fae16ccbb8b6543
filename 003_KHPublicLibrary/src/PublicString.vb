Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>
''' Provides string helpers used across the program: delimited-field splitting and picking,
''' regular-expression search, replace and split, byte/character conversion that handles double-byte
''' characters, a reversible XOR encoding, conversion of money amounts to Chinese uppercase text,
''' font and margin parsing, and layout of directive-tagged text into print rows. The field pickers
''' (KhSubstrA, KhSubstr, KHSubstrBetween and their overloads) each keep a Static counter, so an
''' intCount of 0 means "the field after the one returned last time"; a caller seeds the counter
''' with a positive index first. KHFormatString drives the print path: KHStrGetGroup cuts the source
''' into brace groups, KhSubstr and KHSubstrBetween pull out directives, KhStringToFont builds
''' fonts, and KHStringPrintWidth measures text to decide wrapping, truncation and x positions. Most
''' regex helpers wrap the pattern in an inline (?i:...) group when blnIgnoreCase is True, which is
''' the default.
''' </summary>
Public NotInheritable Class PublicString

#Region "字符串处理:字符串清除,分割,替换,转化"

    '''<summary>
    ''' 过程功能: 过程功能:截掉字符串中第一个CharNumber指定的字符后面的所有字符串,不存在CharNumber指定字符时返回strSource
    ''' 字符串CharNumber指定字符后操作，不改变实参strSource
    ''' 参数CharNumber用Char(charnumber)返回见:C获取字符编码并用Char返回字符
    ''' Chr(9)    '制表符
    ''' ChrW(13)  '回车符
    ''' ChrW(10)  '空行(换行符)
    ''' 过程名称: KHTrim
    ''' 参数说明: strSource -- 源字符串
    '''           CharNumber-- 可选项:截掉CharNumber指定字符后面的字符串
    ''' 返回类型: String
    '''</summary>
    Public Shared Function KhTrim(ByVal strSource As String, Optional ByVal CharNumber As Integer = 0) As String

        ' Chr only accepts codes from -32768 to 65535, so anything outside that range returns the
        ' source unchanged instead of throwing.
        If CharNumber < -32768 Or CharNumber > 65535 Then Return strSource
        ' Only the first occurrence counts. For example, KhTrim("abc" & Chr(9) & "def", 9) finds
        ' the tab at index 3 and returns "abc". With the default CharNumber of 0 the function cuts
        ' at the first Chr(0).
        Dim Ptr As Integer = strSource.IndexOf(Chr(CharNumber))
        If Ptr >= 0 Then
            Return strSource.Substring(0, Ptr)
        Else
            Return strSource
        End If
    End Function

    '''<summary>
    ''' 过程功能: 将一个字符串分割成字符串数组(不考虑\'),"两对引号中的字符串要特殊格式(如:"AA" 'AA'  "'AA'" )处理
    ''' 过程名称: KhSplitstrA
    ''' 参数说明: strSource -- 源字符串
    '''           strDelimiters--源字符串strSource分隔符,可以为多个字符,以第一个字符为分隔符
    ''' 返回类型: String()
    '''</summary>
    Public Function KhSplitstrA(ByVal strSource As String, ByVal strDelimiters As String) As String()
        ' An empty source or an empty delimiter gives Nothing rather than an empty array, so
        ' callers must test for Nothing.
        If Len(strSource) = 0 Or Len(strDelimiters) = 0 Then Return Nothing
        Dim strSplitCount As Integer = 0, KhSplit() As String = Nothing, strSubstr As String
        ' The first call passes 1, which resets the Static counter inside KhSubstrA to the first
        ' field. Each later call passes 0 to advance it by one, and the loop stops on the first
        ' failure. For example, "a,b,c" with "," returns a, b and c, and the fourth call fails.
        If KhSubstrA(strSource, strDelimiters, strSubstr, 1) Then
            Do
                ' The result array grows by one slot per field, keeping the earlier fields.
                ReDim Preserve KhSplit(strSplitCount)
                KhSplit(strSplitCount) = strSubstr
                strSplitCount += 1

            Loop While KhSubstrA(strSource, strDelimiters, strSubstr, 0)
        End If

        ' If even the first field cannot be fetched, KhSplit is still Nothing when returned.
        Return KhSplit
    End Function


    '''<summary>
    ''' 过程功能: 将一个字符串分割成字符串数组(C#风格--不考虑"')
    ''' 过程名称: KHSplitstr
    ''' 参数说明: strSource -- 源字符串
    '''           strDelimiters--源字符串strSource分隔符,可以为多个字符,以第一个字符为分隔符
    ''' 返回类型: String()
    '''</summary>
    Public Function KhSplitstrA(ByVal strSource As String, ByVal strDelimiters() As String) As String()
        ' A Nothing delimiter array gives Nothing.
        If Len(strSource) = 0 Or strDelimiters Is Nothing Then Return Nothing
        ' Every delimiter after the first is rewritten to the first one, so a single-delimiter
        ' split can handle them all. For example, {",", ";"} turns "a;b,c" into "a,b,c" and then
        ' splits it into a, b and c.
        For intCount As Integer = 1 To strDelimiters.Length - 1
            strSource = strSource.Replace(strDelimiters(intCount), strDelimiters(0))
        Next
        ' Because a one-character first delimiter goes on to the Char() overload of KhSubstrA, a
        ' one-character delimiter splits on that character only.
        Return KhSplitstrA(strSource, strDelimiters(0))
    End Function


    '''<summary>
    ''' 过程功能: 获取按字符列表或字符串分割的指定子串(不考虑\'),"两对引号中的字符串要特殊格式(如:"AA" 'AA'  "'AA'" )处理
    '''           成功时移动源字符串的字符串指针,失败时不操作指针
    ''' 过程名称: KhSubstrA
    ''' 参数说明: strSource     -- 源字符串数组
    '''           chrDelimiters -- 分隔符字符列表,多个分隔符则有多个字符列表
    '''           strSubstr     -- 获取到的子串,分隔符间的子串
    '''           intCount      -- 可选项:0或大于0整数,获取子串的次数,0表示获取下一个值
    '''                                                  大于0获取次数,超过子串总数按失败处理返回False
    ''' 返回类型: Boolean   -- 成功返回True,失败返回False
    '''</summary>
    Public Function KhSubstrA(ByVal strSource As String, ByVal chrDelimiters() As Char, ByRef strSubstr As String, Optional ByVal intCount As Integer = 0) As Boolean
        ' This is a Static local in an instance method, so each PublicString object keeps its own
        ' 1-based index of the last field returned. That index is separate from the counter in the
        ' String overload.
        Static lngStrA0 As Long
        ' Invalid input returns False and leaves the stored index untouched.
        If Len(strSource) = 0 Or chrDelimiters Is Nothing Or intCount < 0 Then strSubstr = "" : Return False
        '根据intCount计算lngStrA0
        lngStrA0 = CLng(IIf(intCount = 0, lngStrA0 + 1, intCount))

        '分割字符串数组
        Dim strReturnInfo As String() = strSource.Split(chrDelimiters)
        ' For example, "a,b" with intCount 3 has only two fields, so the call fails. The stored
        ' index still becomes 3, so a following call with 0 asks for field 4.
        If strReturnInfo.Length >= intCount And strReturnInfo.Length >= lngStrA0 Then
            ' The stored index is 1-based, so one is subtracted to reach the 0-based array slot.
            strSubstr = strReturnInfo(lngStrA0 - 1)
            Return True
        Else
            strSubstr = ""
            Return False
        End If
    End Function

    '''<summary>
    ''' 过程功能: 获取按字符列表或字符串分割的指定子串(不考虑\'),"两对引号中的字符串要特殊格式(如:"AA" 'AA'  "'AA'" )处理
    '''           成功时移动源字符串的字符串指针,失败时不操作指针
    ''' 过程名称: KhSubstrA
    ''' 参数说明: strSource     -- 源字符串数组
    '''           strDelimiters -- 按字符串list(多个分隔符);也可以为某个字符,查找分隔符;例如,"aa"和"'"
    '''           strSubstr     -- 获取到的子串,分隔符间的子串
    '''           intCount      -- 可选项:0或大于0整数,获取子串的次数,0表示获取下一个值
    '''                                                  大于0获取次数,超过子串总数按失败处理返回False
    ''' 返回类型: Boolean   -- 成功返回True,失败返回False
    '''</summary>
    Public Function KhSubstrA(ByVal strSource As String, ByVal strDelimiters As String, ByRef strSubstr As String, Optional ByVal intCount As Integer = 0) As Boolean
        ' This overload keeps its own Static index, separate from lngStrA0 in the Char() overload.
        Static lngStrA1 As Long
        ' A one-character delimiter is handed to the Char() overload. In that case lngStrA1 is not
        ' advanced, and the other counter is used instead.
        If Len(strDelimiters) = 1 Then Return KhSubstrA(strSource, strDelimiters.ToCharArray, strSubstr, intCount)
        If Len(strSource) = 0 Or Len(strDelimiters) = 0 Or intCount < 0 Then strSubstr = "" : Return False
        '根据intCount计算lngStrA1
        lngStrA1 = CLng(IIf(intCount = 0, lngStrA1 + 1, intCount))
        ' When the delimiter never occurs, the whole source counts as field 1, and any higher
        ' index fails.
        If strSource.IndexOf(strDelimiters) < 0 Then strSubstr = IIf(lngStrA1 = 1, strSource, "") : Return lngStrA1 = 1
        ' intStr starts at 1 because the text before the first delimiter is already field 1.
        Dim intPtrStart As Integer = 0, intPtrEnd As Integer, intStr As Integer = 1
        ' The upper bound is the largest number of delimiter occurrences that could fit in the
        ' source, so the loop cannot run past the end.
        For intCount3 As Integer = 1 To strSource.Length / strDelimiters.Length
            ' Each pass finds the next occurrence. The loop stops at the occurrence just before
            ' the wanted field. For example, "aa--bb--cc" with "--" and index 3 finds "--" at 2
            ' (intStr 2) and then at 6 (intStr 3), and stops with intPtrStart at 6.
            intPtrStart = strSource.IndexOf(strDelimiters, intPtrStart)
            If intPtrStart < 0 Then Exit For
            intStr += 1 : If intStr >= lngStrA1 Then Exit For
            intPtrStart = intPtrStart + strDelimiters.Length
        Next
        ' A negative intPtrStart here means the source ran out of delimiters before the wanted
        ' field was reached.
        If intPtrStart >= 0 And intStr >= lngStrA1 Then
            ' intPtrEnd is the delimiter that closes the field, or -1 when the field runs to the
            ' end. In the "aa--bb--cc" example with index 3, the search starts at 8, finds
            ' nothing, and "cc" is taken.
            intPtrEnd = strSource.IndexOf(strDelimiters, intPtrStart + strDelimiters.Length)
            If lngStrA1 = 1 Then
                ' For field 1, the loop stopped at the first delimiter, so everything before it is
                ' returned. That is "aa" in the example.
                strSubstr = strSource.Substring(0, intPtrStart)
            ElseIf intPtrEnd = -1 Then
                strSubstr = strSource.Substring(intPtrStart + strDelimiters.Length)
            Else
                ' A middle field lies between two delimiters. For index 2 the start is 2 and the
                ' end is 6, so Substring(4, 6-2-2) returns "bb".
                strSubstr = strSource.Substring(intPtrStart + strDelimiters.Length, intPtrEnd - intPtrStart - strDelimiters.Length)
            End If

            Return True
        Else
            strSubstr = ""
            Return False
        End If
    End Function

    '''<summary>
    ''' 过程功能: 按分割符列表返回子串在字符串列表的下标值(不考虑\'),"两对引号中的字符串要特殊格式(如:"AA" 'AA'  "'AA'" )处理
    ''' 过程名称: KhSubstrIndexA
    ''' 参数说明: strSource     -- 源字符串数组
    '''           strDelimiters -- 按字符串list(多个分隔符);也可以为某个字符,查找分隔符;例如,"aa"和"'"
    '''           strSubstr     -- 查找的子串,分隔符间的子串
    ''' 返回类型: Integer   -- 成功返回大于0,失败-1
    ''' 调    用: 在子串查找失败时返回-1
    '''           子串查找下标从1开始
    '''</summary>
    Public Function KhSubstrIndexA(ByVal strSource As String, ByVal strDelimiters As String, ByVal strSubstr As String) As Integer
        ' -1 means "not found". It is also returned for any empty argument.
        If Len(strSource) = 0 Or Len(strDelimiters) = 0 Or Len(strSubstr) = 0 Then Return -1
        Dim strSplit As String, intIndex As Integer = -1
        ' A string of n characters has at most n+1 fields, so length + 1 calls are enough to try
        ' them all.
        For intCount As Integer = 1 To strSource.Length + 1
            '按intCount次搜索子串strSplit
            If KhSubstrA(strSource, strDelimiters, strSplit, intCount) = False Then Exit For
            ' The comparison is exact and case-sensitive. The first matching field's 1-based
            ' position is returned.
            If strSplit = strSubstr Then intIndex = intCount : Exit For
        Next
        Return intIndex
    End Function

    '''<summary>
    ''' 过程功能: 在字符串中定位第一个按字符常量或变量里面一组指定字符(不考虑\'),"两对引号中的字符串要特殊格式(如:"AA" 'AA'  "'AA'" )处理
    ''' 	   	  返回起止字符之间的子字符串
    '''           调    用: 子字符串不包括字符strBegin和strEnd
    '''           成功时移动源字符串的字符串指针,失败时不操作指针
    ''' 过程名称: KHSubstrBetweenA
    ''' 参数说明: strSource -- 源字符串
    ''' 		   	strBegin  -- 开始分隔符(不含此字符)
    ''' 		   	strEnd    -- 结束分隔符(不含此字符)
    '''           strSubstr -- 返回分隔符间的子串
    ''' 		   	intcount  -- 可选项:0或大于0整数,获取子串的次数,0表示获取下一个值
    '''                                                 大于0获取次数,超过子串总数按失败处理返回False
    ''' 返回类型: Boolean   -- 成功返回True,失败返回False
    '''</summary>
    Public Function KHSubstrBetweenA(ByVal strSource As String, ByVal strBegin As String, ByVal strEnd As String, ByRef strSubstr As String, Optional ByVal intCount As Integer = 0) As Boolean
        ' A Static position in the source from which a call with intCount 0 looks for the next
        ' begin marker. It is kept per instance.
        Static intPtr As Integer
        If Len(strSource) = 0 Or Len(strBegin) = 0 Or Len(strEnd) = 0 Or intCount < 0 Then strSubstr = "" : Return False
        Dim intReturnValue As Boolean = True
        ' An intCount of 0 keeps the stored position.
        intPtr = CInt(IIf(intCount = 0, intPtr, intCount)) '截去下次查找开始的位置
        ' A call with 0 resumes from the stored position. A positive intCount searches from the
        ' start of the string for the intCount-th begin marker.
        Dim intCount2 As Integer = CInt(IIf(intCount = 0, intPtr, 0)), intStrCount As Integer
        '获取intPtr开始的strBegin到strEnd间字符串
        For intCount3 As Integer = 0 To Len(strSource) / 2
            intCount2 = strSource.IndexOf(strBegin, intCount2)
            If intCount2 < 0 Then Exit For
            ' With intCount 0 the first marker found is accepted at once, because any count is at
            ' least 0.
            intStrCount += 1 : If intStrCount >= intCount Then Exit For
            intCount2 += strBegin.Length
        Next
        If intCount2 >= 0 And intStrCount >= intCount Then
            '获取strBegin和strEnd之间的字符串strSubstr
            strSubstr = strSource.Substring(intCount2 + Len(strBegin))
            '更新下次查找的位置
            intPtr = intCount2
            intCount2 = strSubstr.IndexOf(strEnd)
            If intCount2 >= 0 Then
                strSubstr = strSubstr.Substring(0, intCount2)
                intPtr = intPtr + strSubstr.Length + strEnd.Length
            Else
                ' With no end marker, the text after the begin marker runs to the end and is
                ' returned whole.
                intPtr = intPtr + strSubstr.Length
            End If
        Else
            ' On failure this function returns the whole source rather than an empty string,
            ' unlike the other field pickers.
            strSubstr = strSource
            intReturnValue = False
        End If
        Return intReturnValue
    End Function


    '''<summary>
    ''' 过程功能: 在字符串中搜索子串(正则运算),返回子串的下标值
    ''' 		   	 (不考虑\'),"两对引号中的字符串要特殊格式(如:"AA" 'AA'  "'AA'" )处理
    ''' 过程名称: KHFindstrIndex
    ''' 参数说明: strSource -- 源字符串
    ''' 		    strSub    -- 要搜索的子字符串
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: Integer   -- 成功返回大于等于0,失败返回-1
    '''</summary>
    Public Shared Function KHFindstrIndex(ByVal strSource As String, ByVal strSub As String, Optional ByVal blnIgnoreCase As Boolean = True) As Integer
        ' strSub is a regular expression, so characters such as ".", "(" or "*" keep their regex
        ' meaning. The result is the 0-based index of the first match.
        If strSource Is Nothing OrElse strSub Is Nothing Then Return -1
        ' An inline (?i:...) group makes only this pattern case-insensitive, without needing
        ' RegexOptions.
        If blnIgnoreCase = True Then strSub = "(?i:" & strSub & ")"
        Dim regMatch As Match = Regex.Match(strSource, strSub)
        If regMatch.Success = True Then
            Return regMatch.Index
        Else
            Return -1
        End If
    End Function


    '''<summary>
    ''' 过程功能: 在字符串中搜索子串(正则运算),返回子串数组
    ''' 过程名称: KHFindstr
    ''' 参数说明: strSource -- 源字符串
    ''' 		   	strSub    -- 要搜索的子字符串
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: String(),成功返回子串数组,失败返回 Nothing
    '''</summary>
    Public Shared Function KHFindstr(ByVal strSource As String, ByVal strSub As String, Optional ByVal blnIgnoreCase As Boolean = True) As String()
        If strSource Is Nothing OrElse strSub Is Nothing Then Return Nothing
        If blnIgnoreCase = True Then strSub = "(?i:" & strSub & ")"
        ' Every non-overlapping match is collected in source order.
        Dim MatchCol As MatchCollection = Regex.Matches(strSource, strSub)
        Dim strReturnInfo As String()
        If MatchCol.Count > 0 Then
            ReDim strReturnInfo(MatchCol.Count - 1)
            For intCount As Integer = 0 To strReturnInfo.Length - 1
                strReturnInfo(intCount) = MatchCol(intCount).Value
            Next
            Return strReturnInfo
        Else
            ' No match gives Nothing rather than an empty array.
            Return Nothing
        End If
    End Function


    '''<summary>
    ''' 过程功能: 在字符串中搜索子串(正则运算),返回第intCount次找到的子串
    ''' 过程名称: KHFindstr
    ''' 参数说明: strSource -- 源字符串
    '''           strSub    -- 要搜索的子字符串
    '''           intCount  -- 要搜索的子串位置
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: 成功返回子串,失败返回 ""
    '''</summary>
    Public Shared Function KHFindstr(ByVal strSource As String, ByVal strSub As String, ByVal intCount As Integer, Optional ByVal blnIgnoreCase As Boolean = True) As String
        ' Null inputs give Nothing, while too few matches give an empty string.
        If strSource Is Nothing OrElse strSub Is Nothing Then Return Nothing
        If blnIgnoreCase = True Then strSub = "(?i:" & strSub & ")"
        Dim MatchCol As MatchCollection = Regex.Matches(strSource, strSub)
        ' intCount is 0-based. With two matches, intCount 1 returns the second one and intCount 2
        ' returns "".
        If MatchCol.Count > intCount Then
            Return MatchCol(intCount).Value
        Else
            Return ""
        End If
    End Function


    '''<summary>
    ''' 过程功能: 替换查找的子串(正则运算)
    ''' 过程名称: KHReplacestr
    ''' 参数说明: strSource -- 源字符串
    '''           strOld    -- 要被替换的子串
    '''           strNew    -- 用于替换的字符串,如为""/Nothing用空串替代
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: String  -- 成功返回替换后字符串,失败返回strNew
    '''</summary>
    Public Shared Function KHReplacestr(ByVal strSource As String, ByVal strOld As String, ByVal strNew As String, Optional ByVal blnIgnoreCase As Boolean = True) As String
        ' When the source or the pattern is Nothing, the replacement text itself is returned.
        If strSource Is Nothing OrElse strOld Is Nothing Then Return strNew
        If blnIgnoreCase = True Then strOld = "(?i:" & strOld & ")"
        ' In Visual Basic, comparing a string with Nothing is also true for "", so both Nothing
        ' and "" end up as "".
        If strNew = Nothing Then strNew = ""
        ' strNew is a regex replacement string, so "$" sequences in it are treated as
        ' substitutions.
        Return Regex.Replace(strSource, strOld, strNew)
    End Function

    '''<summary>
    ''' 过程功能: 替换查找的子串(正则运算)
    ''' 过程名称: KHReplacestr
    ''' 参数说明: strSource   -- 源字符串
    ''' 		    strOld      -- 要被替换的子串,每个字符替换一个字符,一个汉字替换两个字符长度,避免打印时错位
    '''           chrReplace  -- 用于替换的字符,如为NUL用空格" "替代,汉字空间为两个空格字符
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: String  -- 成功返回替换后字符串,失败返回replace
    '''</summary>
    Public Shared Function KHReplacestr(ByVal strSource As String, ByVal strOld As String, ByVal chrReplace As Char, Optional ByVal blnIgnoreCase As Boolean = True) As String
        ' When the source or the pattern is Nothing, the replacement character comes back as a
        ' one-character string.
        If strSource Is Nothing OrElse strOld Is Nothing Then Return chrReplace
        If blnIgnoreCase = True Then strOld = "(?i:" & strOld & ")"
        ' Nothing for a Char is the NUL character, which is replaced by a space.
        If chrReplace = Nothing Then chrReplace = " "c
        ' All matches are collected once before any change is made.
        Dim MatchCol As MatchCollection = Regex.Matches(strSource, strOld)
        For intCount As Integer = 0 To MatchCol.Count - 1
            ' Each match is overwritten by the same number of chrReplace characters. Because the
            ' length never changes, the indexes collected above stay valid. For example, "ab12cd"
            ' with pattern "\d+" and "*" becomes "ab**cd".
            strSource = strSource.Remove(MatchCol(intCount).Index, MatchCol(intCount).Length).Insert(MatchCol(intCount).Index, New String(chrReplace, MatchCol(intCount).Length))
        Next
        Return strSource
    End Function


    '''<summary>
    ''' 过程功能: 将一个字符串分割成字符串数组(C#风格--不考虑"')
    ''' 过程名称: KhSplitstr
    ''' 参数说明: strSource -- 源字符串
    '''           strDelimiters--源字符串strSource分隔符,可以为多个字符,以第一个字符为分隔符
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: String()
    '''</summary>
    Public Shared Function KhSplitstr(ByVal strSource As String, ByVal strDelimiters() As String, Optional ByVal blnIgnoreCase As Boolean = True) As String()
        If strSource Is Nothing OrElse strDelimiters Is Nothing Then Return Nothing
        ' The caller's array is copied, so the (?i:...) wrapping below does not change it.
        strDelimiters = CType(strDelimiters.Clone(), String())
        For intCount As Integer = 1 To strDelimiters.Length - 1
            If blnIgnoreCase = True Then strDelimiters(intCount) = "(?i:" & strDelimiters(intCount) & ")"
            strSource = Regex.Replace(strSource, strDelimiters(intCount), strDelimiters(0))
        Next
        If blnIgnoreCase = True Then strDelimiters(0) = "(?i:" & strDelimiters(0) & ")"
        ' Regex.Split keeps empty fields, such as those between adjacent delimiters or at either
        ' end.
        Return Regex.Split(strSource, strDelimiters(0))
    End Function


    '''<summary>
    ''' 过程功能: 获取按字符列表或字符串分割的指定子串(C#风格--不考虑"')
    ''' 过程名称: KhSubstr
    ''' 参数说明: strSource     -- 源字符串数组
    '''           chrDelimiters -- 分隔符字符列表,多个分隔符则有多个字符列表
    '''           strSubstr     -- 获取到的子串,分隔符间的子串
    '''           intCount      -- 可选项:0或大于0整数,获取子串的次数,0表示获取下一个值
    '''                                                  大于0获取次数,超过子串总数按失败处理返回False
    ''' 返回类型: Boolean   -- 成功返回True,失败返回False
    '''</summary>
    Public Shared Function KhSubstr(ByVal strSource As String, ByVal chrDelimiters() As Char, ByRef strSubstr As String, Optional ByVal intCount As Integer = 0) As Boolean
        ' The method is Shared, so this Static index is shared by every caller of this overload
        ' across the whole program.
        Static lngStrA0 As Long
        If strSource Is Nothing OrElse chrDelimiters Is Nothing OrElse intCount < 0 Then strSubstr = "" : Return False
        '根据intCount计算lngStrA0 
        lngStrA0 = CLng(IIf(intCount = 0, lngStrA0 + 1, intCount))

        ' Every character in chrDelimiters acts as a separator.
        Dim strReturnInfo As String() = strSource.Split(chrDelimiters)

        ' The same rule applies as in KhSubstrA: a positive intCount sets the index and 0 takes
        ' the next field. An index beyond the field count fails but is still stored.
        If strReturnInfo.Length >= intCount AndAlso strReturnInfo.Length >= lngStrA0 Then
            strSubstr = strReturnInfo(lngStrA0 - 1)
            Return True
        Else
            strSubstr = ""
            Return False
        End If
    End Function

    '''<summary>
    ''' 过程功能: 获取按字符列表或字符串分割的指定子串(C#风格--不考虑"')
    ''' 过程名称: KhSubstr
    ''' 参数说明: strSource     -- 源字符串数组
    '''           strDelimiters -- 按字符串数组查找分隔符;多个分隔符则有多个字符列表
    '''           strSubstr     -- 获取到的子串,分隔符间的子串
    '''           intCount      -- 可选项:0或大于0整数,获取子串的次数,0表示获取下一个值
    '''                                                  大于0获取次数,超过子串总数按失败处理返回False
    '''           blnIgnoreCase -- 为False区分大小写
    ''' 返回类型: Boolean   -- 成功返回True,失败返回False
    '''</summary>
    Public Shared Function KhSubstr(ByVal strSource As String, ByVal strDelimiters As String(), ByRef strSubstr As String, Optional ByVal intCount As Integer = 0, Optional ByVal blnIgnoreCase As Boolean = True) As Boolean
        ' This Shared Static index is shared program-wide and is separate from lngStrA0.
        Static lngStr0 As Long
        If strSource Is Nothing OrElse strDelimiters Is Nothing OrElse intCount < 0 Then strSubstr = "" : Return False
        '根据intCount计算lngStr0
        lngStr0 = CLng(IIf(intCount = 0, lngStr0 + 1, intCount))
        ' Each entry of strDelimiters is a regex pattern. The whole source is split again on every
        ' call.
        Dim strReturnInfo As String() = KhSplitstr(strSource, strDelimiters, blnIgnoreCase)
        ' KhSplitstr returns Nothing only for Nothing arguments. This check also covers indexes
        ' beyond the last field.
        If strReturnInfo IsNot Nothing AndAlso lngStr0 <= strReturnInfo.Length Then
            strSubstr = strReturnInfo(lngStr0 - 1)
            Return True
        Else
            strSubstr = ""
            Return False
        End If
    End Function

    '''<summary>
    ''' 过程功能: 按分割符列表返回子串在字符串列表的下标值(C#风格--不考虑"')
    ''' 过程名称: KhSubstrIndex
    ''' 参数说明: strSource     -- 源字符串数组
    '''           strDelimiters -- 按字符串数组查找分隔符;多个分隔符则有多个字符列表
    '''           strSubstr     -- 查找的子串,分隔符间的子串
    ''' 返回类型: Integer   -- 成功返回大于等于0,失败-1
    '''</summary>
    Public Shared Function KhSubstrIndex(ByVal strSource As String, ByVal strDelimiters As String, ByVal strSubstr As String) As Integer
        If strSource Is Nothing OrElse strDelimiters Is Nothing OrElse strSubstr Is Nothing Then Return -1
        ' strDelimiters is a single regex pattern. The match is case-sensitive and the index is
        ' 0-based, with -1 when no field equals strSubstr.
        Return Array.IndexOf(Regex.Split(strSource, strDelimiters), strSubstr)
    End Function


    '''<summary>
    ''' 过程功能: 在字符串中定位第一个按字符串或字符指定的一组字符串(C#风格--不考虑"')
    ''' 	   	  返回起止字符串之间的子字符串
    '''           调    用: 子字符串不包括字符strBegin和strEnd
    '''           成功时移动源字符串的字符串指针,失败时不操作指针
    ''' 过程名称: KHSubstrBetween
    ''' 参数说明: strSource -- 源字符串
    ''' 		   	strBegin  -- 开始分隔符(不含分隔符strBegin)
    ''' 		   	strEnd    -- 结束分隔符(不含分隔符strEnd)
    ''' 		   	strSubstr -- 返回转换后的字符串
    ''' 		   	intCount  -- 可选项:0或大于0整数,获取子串的次数,0表示获取下一个值
    '''                                                 大于0获取次数,超过子串总数按失败处理返回False
    '''           blnIgnoreCase--False表示区分大小写
    ''' 返回类型: Boolean   -- 成功返回True,失败返回False
    '''</summary>
    Public Shared Function KHSubstrBetween(ByVal strSource As String, ByVal strBegin As String, ByVal strEnd As String, ByRef strSubstr As String, Optional ByVal intCount As Integer = 0, Optional ByVal blnIgnoreCase As Boolean = True) As Boolean
        ' This Shared Static index of the last pair returned is shared by every caller, including
        ' the many calls from KHFormatString.
        Static intStrCount As Integer
        If strSource Is Nothing OrElse strBegin Is Nothing OrElse strEnd Is Nothing OrElse intCount < 0 Then strSubstr = "" : Return False
        '替换正则表达式用到的字符串
        strBegin = KHReplaceRegexUsedChars(strBegin)
        strEnd = KHReplaceRegexUsedChars(strEnd)
        '获取"strBegin1(任何字符或字符串)strEnd1" 
        Dim strFind As String = strBegin & "[\s\S]*?" & strEnd
        If blnIgnoreCase = True Then strFind = "(?i:" & strFind & ")"
        Dim MatchCol As MatchCollection = Regex.Matches(strSource, strFind)
        ' The index is updated only after matching. A positive intCount sets it, and 0 advances
        ' it. In the example, intCount 2 selects "<<z>>".
        intStrCount = CInt(IIf(intCount = 0, intStrCount + 1, intCount))
        '获取第intCount个子串
        If intStrCount <= MatchCol.Count Then
            strSubstr = MatchCol(intStrCount - 1).Value
            '截去开始和结束字符串,获取字符串
            strSubstr = KHReplacestr(strSubstr, strBegin, "", blnIgnoreCase)
            strSubstr = KHReplacestr(strSubstr, strEnd, "", blnIgnoreCase)
            Return True
        End If
        strSubstr = ""
        Return False
    End Function


    '''<summary>
    ''' 过程功能: 加反斜线(\)替换正则表达式用到的字符串("]","/","}")
    ''' 过程名称: KHReplaceRegexUsedChars
    ''' 参数说明: strSource -- 源字符串
    ''' 返回类型: String  -- 返回替换后的字符串
    '''</summary>
    Public Shared Function KHReplaceRegexUsedChars(ByVal strSource As String) As String
        ' Regex.Escape does not escape "]" or "}", so those are escaped next, along with "/". A
        ' backslash before these characters still matches them literally in .NET patterns.
        strSource = Regex.Escape(strSource)
        strSource = strSource.Replace("]", "\]")
        strSource = strSource.Replace("/", "\/")
        strSource = strSource.Replace("}", "\}")
        Return strSource
    End Function

    '''<summary>
    ''' 过程功能: 判断是否是有效的Email地址
    ''' 过程名称: KHIsEmailAddress
    ''' 参数说明: strEmailAddress -- 邮件地址
    ''' 返回类型: True -- 有效的Email地址
    '''           False -- 无效的Email地址
    '''</summary>
    Public Shared Function KHIsEmailAddress(ByVal strEmailAddress As String) As Boolean
        Dim szRegex As New StringBuilder()
        ' The part before "@" is either dot-separated runs that exclude brackets, quotes,
        ' separators and control characters (a backslash escapes any one character) or a quoted
        ' form.
        szRegex.Append("^(?<person>([^<>()\[\]\\.,;:@""\x00-\x20\x7F]|\\.)+(\.([^<>()\[\]\\.,;:@""\x00-\x20\x7F]|\\.)+)*|(""""""([^\x0A\x0D""\\]|\\\\)+""""""))")
        ' The domain alternative requires labels of at least two letters or digits, a "#digits"
        ' form, and a final label of 2 to 4 letters. No ignore-case option is set, so only
        ' lowercase letters match here.
        szRegex.Append("@(?<domain>(([a-z]|#\d+?)([a-z0-9]|#\d+?)*([a-z0-9]|#\d+?)\.)+([a-z]{2,4})")
        ' The "|" sits inside the domain group, so the domain may instead be a dotted IPv4 address
        ' with octets from 0 to 255.
        szRegex.Append("|((1??\d{1,2}|2[0-4]\d|25[0-5])\.){3}(1??\d{1,2}|2[0-4]\d|25[0-5]))$")
        ' Regex.IsMatch throws ArgumentNullException when strEmailAddress is Nothing.
        Return Regex.IsMatch(strEmailAddress, szRegex.ToString())
    End Function

    '''<summary>
    ''' 过程功能: 判断是否是有效的IP地址(合法的IP地址数字范围为 0.0.0.0 － 255.255.255.255)
    ''' 过程名称: KHIsIPAddress
    ''' 参数说明: strIPAddress -- IP地址
    ''' 返回类型: True -- 有效的IP地址
    '''           False -- 无效的IP地址
    '''</summary>
    Public Shared Function KHIsIPAddress(ByVal strIPAddress As String) As Boolean
        Return Regex.IsMatch(strIPAddress, "^((1??\d{1,2}|2[0-4]\d|25[0-5])\.){3}(1??\d{1,2}|2[0-4]\d|25[0-5])$")
    End Function


    '''<summary>
    ''' 过程功能: 判断是否是有效的DoMain地址
    ''' 过程名称: KHIsDoMainAddress
    ''' 参数说明: strDoMainAddress -- DoMain地址
    ''' 返回类型: True -- 有效的DoMain地址
    '''           False -- 无效的DoMain地址
    '''</summary>
    Public Shared Function KHIsDoMainAddress(ByVal strDoMainAddress As String) As Boolean
        ' The match ignores case. Each label starts with a letter, has at least two characters,
        ' and uses only letters and digits. The last label has 2 to 4 letters, so "ab.com" passes
        ' and "a.com" fails.
        Return Regex.IsMatch(strDoMainAddress, "(?i:^(([a-z]|#\d+?)([a-z0-9]|#\d+?)*([a-z0-9]|#\d+?)\.)+([a-z]{2,4})$)")
    End Function
#End Region

#Region "字符串编码,加密"
    Const cstrSoftSerialKey = "<SOFT_SERIAL_KEY>"          '软件序列号

    Const cstrLoginPassWord = "<LOGIN_PASSWORD>"       '登陆密码字符串
    ''' <summary>
    ''' KhEncrypt and KhDecrypt cycle through this key. Text encoded under one key value decodes
    ''' correctly only with the same key.
    ''' </summary>
    Const cstrLoginPassWordKey = "<LOGIN_PASSWORD_KEY>" '登陆密码字符串关键字

    '''<summary>
    ''' 软件序列号
    '''</summary>
    Public Shared ReadOnly Property SoftSerialKey() As String
        Get
            Return cstrSoftSerialKey
        End Get
    End Property

    '''<summary>
    ''' 登陆密码字符串
    '''</summary>
    Public Shared ReadOnly Property LoginPassWord() As String
        Get
            Return cstrLoginPassWord
        End Get
    End Property

    '''<summary>
    ''' 过程功能:字符串异或后再倒置加密
    ''' 过程名称:KHEncrypt
    ''' 参数说明:strSource 原字串
    ''' 返回类型:返回编码后字符串
    '''          
    ''' 调    用:用KHDecrypt(KHEncrypt(x))=x,Asc(x),Chr(x)
    '''</summary>
    Public Shared Function KhEncrypt(ByVal strSource As String) As String
        Dim StrKey As String    '密钥(按Cstr内容输出)
        Dim StrEncrypt As String    '习惯加密字符串
        Dim intStrNumber As Integer = 1         '取密钥下标值
        Dim StrReturn As String       '返回字符串
        ' Each character is XORed with the key character at the same cycled position, and then 1
        ' is added to the code.
        For intCount As Integer = 1 To Len(strSource)
            StrEncrypt = Mid(strSource, intCount, 1)
            StrKey = Mid(cstrLoginPassWordKey, intStrNumber, 1)
            StrReturn += Chr((Asc(StrEncrypt) Xor Asc(StrKey)) + 1)
            ' The key index runs 1, 2, … up to Len(key) and wraps. With a three-character key,
            ' characters 1 to 5 use key positions 1, 2, 3, 1, 2.
            If intStrNumber = Len(cstrLoginPassWordKey) Then
                intStrNumber = 0
            End If
            intStrNumber = (intStrNumber + 1)
        Next
        ' Only even-length results are scrambled further: each half is reversed in place. For
        ' example, "WXYZ" becomes "XW" + "ZY". An odd length skips this step.
        If Len(StrReturn) Mod 2 = 0 Then
            Dim strFirstHalf As String = StrReverse(Left(StrReturn, Len(StrReturn) / 2))
            Dim strSecondHalf As String = StrReverse(Right(StrReturn, Len(StrReturn) / 2))
            StrReturn = strFirstHalf + strSecondHalf
        End If
        ' An empty source never assigns StrReturn, so Nothing is returned.
        Return StrReturn
    End Function

    '''<summary>
    ''' 过程功能:字符串倒置再异或解密
    ''' 过程名称:KHDecrypt
    ''' 参数说明:strSource 原字串
    ''' 返回类型:返回解码后的字符串
    '''          
    ''' 调    用:用KHDecrypt(KHEncrypt(x))=x,Asc(x),Chr(x)
    '''</summary>
    Public Shared Function KhDecrypt(ByVal strSource As String) As String
        Dim StrKey As String    '密钥(按Cstr内容输出)
        Dim StrDecrypt As String    '习惯加密字符串
        Dim intStrNumber As Integer = 1         '取密钥下标值
        Dim StrReturn As String       '返回字符串
        ' Reversing each half again undoes the last step of KhEncrypt, so it must come before the
        ' XOR. For example, "XWZY" returns to "WXYZ".
        If Len(strSource) Mod 2 = 0 Then
            Dim strFirstHalf As String = StrReverse(Left(strSource, Len(strSource) / 2))
            Dim strSecondHalf As String = StrReverse(Right(strSource, Len(strSource) / 2))
            strSource = strFirstHalf + strSecondHalf
        End If
        For intCount As Integer = 1 To Len(strSource)
            StrDecrypt = Mid(strSource, intCount, 1)
            StrKey = Mid(cstrLoginPassWordKey, intStrNumber, 1)
            ' Subtracting 1 before the XOR is the exact inverse of KhEncrypt's XOR followed by +1.
            ' The same cycled key position is used.
            StrReturn += Chr((Asc(StrDecrypt) - 1) Xor Asc(StrKey))
            If intStrNumber = Len(cstrLoginPassWordKey) Then
                intStrNumber = 0
            End If
            intStrNumber = (intStrNumber + 1)
        Next
        Return StrReturn
    End Function

    '''<summary>
    '''过程功能:字节数组转化为字符串
    '''过程名称:KHByteToChar
    ''' 参数说明:bytbuf()--可用字符字节数组
    '''           intFieldStart--开始位置,可以大于10个数据位置加3
    '''           intFieldLen--转换数组长度,<=10个数据位置加3
    '''返回类型:字符串
    ''' 调    用:
    '''</summary>
    Public Shared Function KhByteToChar(ByVal bytbuf() As Byte, _
                    ByVal intFieldStart As Integer, ByVal intFieldLen As Integer) As String
        Dim StrValue As String
        Dim StrResult As Object = ""

        ' The bytes from intFieldStart to intFieldStart + intFieldLen - 1 are read. The caller
        ' must make sure this range lies inside bytbuf.
        For intCount As Integer = intFieldStart To intFieldStart + intFieldLen - 1
            ' A byte above 128 that is not the last in the field is taken as the first byte of a
            ' two-byte character. A byte of exactly 128, or a high byte in the final position,
            ' becomes a single Chr.
            If bytbuf(intCount) > 128 And intCount < intFieldStart + intFieldLen - 1 Then
                ' The pair is folded into the negative code that Chr expects for double-byte
                ' characters. For example, bytes 176 and 161 give 176*256+161-65536 = -20319.
                StrValue = Chr(bytbuf(intCount) * 256 + bytbuf(intCount + 1) - 65536)
                StrResult = StrResult + StrValue.Substring(0, 1)
                ' Changing the For variable skips the second byte, which has already been used.
                intCount += 1
            Else
                StrResult = StrResult + Chr(bytbuf(intCount))
            End If
        Next
        Return StrResult
    End Function

    '''<summary>
    ''' 过程名称:KHCharToByte(字符串转化为字节)
    ''' 过程功能:根据指定字符转化为字节数组
    ''' 参数说明:intFieldStart--开始位置,可以大于10个数据位置加3
    ''' 返回类型:字节整数值
    ''' 调    用:
    '''</summary>
    Public Shared Function KhCharToByte(ByRef bytbuf() As Byte, ByVal intFieldStart As Integer, _
        ByVal intFieldLen As Integer, ByVal strSource As String) As Integer
        Dim StrValue As String
        Dim intTmpValue As Integer
        Dim intReturnValue As Integer
        Dim intRecvPtr As Integer = 0
        ' Exactly intFieldLen bytes starting at intFieldStart are always written. Once strSource
        ' runs out, the remaining bytes are filled with spaces.
        For intCount As Integer = intFieldStart To intFieldStart + intFieldLen - 1
            If intRecvPtr <= strSource.Length - 1 Then
                StrValue = strSource.Substring(intRecvPtr, 1)
                intRecvPtr += 1
            Else
                StrValue = " "
            End If
            ' Asc returns a negative code for double-byte characters in the system code page. Such
            ' a character takes two bytes.
            If Asc(StrValue) < 0 Then '汉字内码
                If intCount < intFieldStart + intFieldLen - 1 Then
                    ' Adding 65536 gives back the unsigned 16-bit code, which is then split into a
                    ' high byte and a low byte. For example, -20319 becomes 45217, which splits
                    ' into 176 and 161.
                    intTmpValue = 65536 + Asc(StrValue)
                    bytbuf(intCount) = CByte(intTmpValue \ 256)
                    bytbuf(intCount + 1) = CByte(intTmpValue Mod 256)
                    intCount += 1
                Else
                    ' If only one byte of the field is left, a space is written in place of half a
                    ' character, so the field length is never exceeded.
                    bytbuf(intCount) = CByte(32)
                End If
            Else
                bytbuf(intCount) = CByte(Asc(StrValue))
            End If
        Next
        ' intReturnValue is never assigned, so callers get 0 back. The converted bytes are in
        ' bytbuf.
        Return intReturnValue
    End Function

#End Region

#Region "货币数字值转化为中文大写字符串"
    '''<summary>
    ''' 过程功能:单位：分　　角　　圆　　		拾　　佰　　仟　　万　　拾　　佰　　仟　　亿　　拾　　佰　　仟
    ''' 过程名称:KhToChineseCurrency
    ''' 参数说明:decNumber　　货币数字值
    ''' 返回类型:返回中文大写字符串
    ''' 			656.68  　　　　　Chr(肆)Chr(零)Chr(万)Chr(捌)Chr(仟)Chr(肆)Chr(佰)Chr(贰)Chr(拾)Chr(圆)Chr(陆)Chr(角)Chr(捌)Chr(分)
    ''' 调    用:
    ''' 
    '''</summary>
    Public Shared Function KhToChineseCurrency(ByVal decNumber As Decimal) As String
        Dim intStrNumber2 As Integer = 2     '默认乘以精度
        Dim lngStrCount As Long
        Dim blnZero As Boolean = False    '零标志
        Dim intValue As Integer
        Dim intLenValue As Integer
        Dim strStrA As String = ""
        Dim strValue As String
        If Not IsNumeric(decNumber) Then
            MsgBox("货币数字值为非数字型,不能转换成中文大写字符串!!!", CType(MsgBoxStyle.OkOnly + _
                    MsgBoxStyle.Exclamation, MsgBoxStyle), _
                   "货币数字值为非数字型,不能转换成中文大写字符串!!!")
        Else
            ' The amount is rounded to fen, made positive, scaled by 100 and printed by Str as
            ' plain digits, with the leading sign space trimmed. For example, 1005 becomes
            ' "100500".
            strValue = LTrim(Str(Math.Abs(Math.Round(decNumber, intStrNumber2)) * 10 ^ intStrNumber2))

            ' When the value is too large for Str to print in plain digits, Str uses exponent
            ' notation. The "E" check catches that case.
            If InStr(1, strValue, "E", CompareMethod.Text) > 0 Then
                MsgBox("货币数字值超过15位有效数字,不能转换成中文大写字符串!!!", _
                    CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), _
                    "货币数字值超过15位有效数字,不能转换成中文大写字符串!!!")
            ElseIf decNumber = 0 Then
                ' Zero skips the digit loop completely.
                strStrA += "零元整"
            Else
                ' Digit k lines up with the unit at position 15 - Len + k of the 15-unit string.
                ' So the last digit is always 分, the one before it 角, and the third from the end
                ' 元.
                For lngStrCount = 1 To Len(strValue)
                    intValue = CInt(Val(Mid(strValue, lngStrCount, 1)))
                    If intValue > 0 Then
                        ' A run of zeros before a non-zero digit is shown as a single 零.
                        If blnZero Then
                            strStrA += Mid("零壹贰叁肆伍陆柒捌玖拾", 1, 1)
                            blnZero = False
                        End If
                        ' For "100500", digit 1 takes unit position 10 and gives 壹仟. After two
                        ' zeros, digit 5 at position 13 adds 零伍元.
                        strStrA += Mid("零壹贰叁肆伍陆柒捌玖拾", intValue + 1, 1) + Mid("万仟佰拾亿仟佰拾万仟佰拾元角分", Len("万仟佰拾亿仟佰拾万仟佰拾元角分") - Len(strValue) + lngStrCount, 1)
                    Else
                        intLenValue = Len(strValue) - lngStrCount
                        ' A zero still writes its section unit when it falls on 元 (intLenValue 2),
                        ' 万 (6) or 亿 (10). 万 is skipped if the text already ends with 亿, so 亿 is
                        ' never followed directly by 万. For example, 1000 gives 壹仟元.
                        If (intLenValue = 2 Or intLenValue = 6 Or intLenValue = 10) AndAlso _
                            Not (intLenValue = 6 And StrComp(Right(strStrA, 1), Mid("万仟佰拾亿仟佰拾万仟佰拾元角分", _
                                    Len("万仟佰拾亿仟佰拾万仟佰拾元角分") - 10, 1), CompareMethod.Text) = 0) Then _
                            strStrA += Mid("万仟佰拾亿仟佰拾万仟佰拾元角分", Len("万仟佰拾亿仟佰拾万仟佰拾元角分") - Len(strValue) + lngStrCount, 1)
                        ' The zero itself is not written here. The flag makes the next non-zero
                        ' digit add one 零.
                        blnZero = True
                    End If
                Next
                ' A zero fen digit adds 整, so "100500" ends as 壹仟零伍元整.
                If Right(strValue, 1) = "0" Then strStrA += "整"
                ' The sign is written as " 负", with a leading space, in front of the text.
                If decNumber < 0 Then strStrA = " 负" + strStrA
            End If
        End If
        Return strStrA
    End Function

#End Region

#Region "字符串转换"
    '''<summary>
    '''过程功能:字体对象转化为字符串
    '''		  
    '''过程名称:KhFontToString
    ''' 
    '''参数说明:fntTemp 字体对象
    '''
    '''返回类型:字符串":XX,粗体,斜体"
    ''' 
    '''调    用:
    '''</summary>
    Public Shared Function KhFontToString(ByVal fntTemp As Font) As String
        Dim strFont As String
        ' CStr(Size) follows the current culture. KhStringToFont reads the size back with Val,
        ' which only accepts a period as the decimal separator.
        strFont = fntTemp.Name + "," + CStr(fntTemp.Size)
        ' The style words are appended in a fixed order: bold, italic, underline, strikeout.
        ' KhStringToFont reads the same words back.
        strFont = strFont + CStr(IIf(fntTemp.Bold, ",粗体", ""))
        strFont = strFont + CStr(IIf(fntTemp.Italic, ",斜体", ""))
        strFont = strFont + CStr(IIf(fntTemp.Underline, ",下划线", ""))
        strFont = strFont + CStr(IIf(fntTemp.Strikeout, ",删除线", ""))
        Return strFont
    End Function

    '''<summary>
    ''' 过程功能:字符串转化字体(style:0-普通 1-粗体 2-斜体 4-下划线 8-删除线)
    ''' 过程名称:KHStringToFont
    ''' 参数说明:strFont 字体字符串(XX,粗体,斜体)
    '''          strDefaultFont 默认字符串值
    ''' 返回类型:成功返回字体对象
    ''' 调    用:
    '''</summary>
    Public Shared Function KhStringToFont(ByVal strFont As String, Optional ByVal strDefaultFont As String = "宋体,10.5") As Font
        ' An empty or Nothing string falls back to strDefaultFont.
        If Len(strFont) = 0 Then strFont = strDefaultFont
        Dim strFontName As String
        Dim strFontSize As String
        Dim intstyle As Integer
        ' The name and size are the first and second comma-separated fields. Explicit indexes 1
        ' and 2 reset the shared counter of KhSubstr.
        KhSubstr(strFont, ",", strFontName, 1)
        KhSubstr(strFont, ",", strFontSize, 2)
        intstyle = 0
        ' If the name is missing or the size reads as zero, the result is 宋体 10.5 regular, not
        ' strDefaultFont.
        If Len(strFontName) = 0 Or Val(strFontSize) = 0 Then Return New Font("宋体", 10.5, CType(intstyle, FontStyle), GraphicsUnit.Point)
        ' Style words are searched anywhere in the lowered string, including the name field, and
        ' either the Chinese or the English word counts. For example, "Arial,12,bold,斜体" gives
        ' Bold Or Italic.
        strFont = strFont.ToLower
        If strFont.IndexOf("粗体") >= 0 Or strFont.IndexOf("bold") >= 0 Then intstyle = intstyle Or FontStyle.Bold
        If strFont.IndexOf("斜体") >= 0 Or strFont.IndexOf("italic") >= 0 Then intstyle = intstyle Or FontStyle.Italic
        If strFont.IndexOf("下划线") >= 0 Or strFont.IndexOf("underline") >= 0 Then intstyle = intstyle Or FontStyle.Underline
        If strFont.IndexOf("删除线") >= 0 Or strFont.IndexOf("strikeout") >= 0 Then intstyle = intstyle Or FontStyle.Strikeout
        Return New Font(strFontName, CSng(Val(strFontSize)), _
            CType(intstyle, FontStyle), GraphicsUnit.Point)
    End Function

    '''<summary>
    ''' 过程功能:字符串转化为边距对象
    ''' 过程名称:KHStringToMargin
    ''' 参数说明:strMargin 边距字符串("左,右,上,下")
    '''          strDefaultMargin 默认边距字符串
    '''          
    ''' 返回类型:成功返回边距对象(Margins)
    ''' 调    用:
    '''</summary>
    Public Shared Function KHStringToMargin(ByVal strMargin As String, _
   Optional ByVal strDefaultMargin As String = "10,55,30,130")
        ' The string is checked twice, so an empty default also falls back to the built-in
        ' 10,55,30,130.
        If Len(strMargin) = 0 Then strMargin = strDefaultMargin
        If Len(strMargin) = 0 Then strMargin = "10,55,30,130"
        Dim StrArray As String() = strMargin.Split(","c)
        ' With fewer than four fields the built-in margins are used. Fields after the fourth are
        ' ignored.
        If StrArray.Length < 4 Then
            Return New Printing.Margins(10, 55, 30, 130)
        Else
            ' The fields go to the Margins constructor in left, right, top, bottom order.
            ' Integer.Parse throws FormatException on a field that is not a whole number.
            Return New Printing.Margins(Integer.Parse(StrArray(0)), _
                                        Integer.Parse(StrArray(1)), _
                                        Integer.Parse(StrArray(2)), _
                                        Integer.Parse(StrArray(3)))
        End If
    End Function

#End Region

#Region "字符串打印处理"
    '''<summary>
    ''' 过程功能: 过程功能:删除字符串中的0-31的控制符号
    ''' 过程名称: KhDeleteControlChar
    ''' 参数说明: strSource -- 源字符串
    ''' 返回类型: String
    '''</summary>
    Public Shared Function KhDeleteControlChar(ByVal strSource As String) As String
        If strSource Is Nothing Then Return Nothing
        ' All codes from 0 to 31, including tab, carriage return and line feed, are removed. Text
        ' that has been laid out for printing therefore holds no line breaks.
        For intCharNumber As Integer = 0 To 31
            strSource = strSource.Replace(Chr(intCharNumber), "")
        Next
        Return strSource
    End Function

    '''<summary>
    ''' KHFormatString 返回的二维数组第2维中报表用到的列:行号,行高度,缩进,字符串长度,分段打印号
    '''</summary>
    Public Enum PrintColPageLine
        ''' <summary>
        ''' The values are column indexes in the second dimension of KHFormatString's result. Column
        ''' 0 (text), 1 (font string) and 5 (font height for a single line) have no member. Column 2
        ''' holds the output line number.
        ''' </summary>
        PageNumber = 2      '行号
        Height = 3          '行高度
        BeginX = 4          '缩进
        Width = 6           '字符串长度
        WidthNumber = 7     '分段打印号
    End Enum

    '''<summary>
    ''' 过程功能: 格式化字符串为分段打印形式
    ''' 过程名称: KHFormatString
    ''' 参数说明: g            -- 用于计算的 Graphics 对象
    '''           FontSource   -- 标准字体名称(计算字体的高度，宽度调用函数int KHStringPrintWidth()和int KHStringPrintWidth()
    '''           sngFontMHeigth--系数,按mm为单位之后获得
    '''           strSource    -- 源字符串:可包含0或多个指令组{para1}{para2}{para3}{paran...},每个{}为一个指令组
    '''                      指令: [......]--为指令开始到换行符前结束
    '''                      \h  -- 隐藏文本; 缺省为 显示
    '''                      \a  -- 排斥; 缺省为 空间
    '''                      \t " 字体名称,#字体大小,粗体常规斜体 "  -- 字体名称(、#和空格表示括号中内容可以没有) 缺省为 标准字体
    '''                      \s  -- 向右移动(与前一字符的间隔值             ,单位 0.01 英寸)
    '''                      \l  -- 绝对移动(离纸张左边缘的位置值,单位 0.01 英寸)
    '''                      \n  -- 换行
    '''                      \v# -- 以剩下的空间的#%设置字符串; 0 <= # <= 1 为百分比; # > 1 为绝对值(字符数)
    '''                      \z#-- 以剩下的空间的#个字符的空格设置字符串;0 <= # <= 1 为百分比 # > 1 为绝对值(字符数)
    '''                      \w# -- 读写字符串宽度不超过设定值;# > 1 为绝对值(字符数); 0 <= # <= 1 为相对于整个纸张的宽度的百分比
    '''                      \f  -- 计算打印时换行数(\v#或\z#才有效指令,此指令缺失则认为项目一行,返回的多项都只有第一个附加此指令,分段打印使用)
    '''                      \c#  -- 绝对移动(当前行的有效空间中间)以剩下的空间的中间为基点,+数字则向右移动,-则向左
    '''                      \r#  -- 绝对移动(离纸张右边缘的位置值,单位 0.01 英寸)
    '''           intPaperWidth--纸张除去边距后的宽度(单位 0.01 英寸)
    ''' 返回类型: String(,)   -- 成功返回二维数组,第2维含字符串内容,字体字符串,行号,行高度,缩进,行字符串高度,字符串长度,分段打印号
    ''' 调    用: 
    ''' 
    '''</summary>
    Public Shared Function KHFormatString(ByVal g As Graphics, ByVal FontSource As Font, ByVal sngFontMHeigth As Single, ByVal strSource As String, ByVal intPaperWidth As Integer) As String(,)
        Dim astrtmp As String(,)
        Dim astrtmp1 As String(,)
        Dim intFlagRow As Integer = 0                                                        '标记行号
        Dim intReturnRow As Integer = 0, intRowCount As Integer '返回二维数组行号
        Dim intReturnCol As Integer = 0                                         '返回二维数组列号
        Dim intDelimiters As Integer = 0                                                     '缩进字符数
        Dim strGroupInfo As String() = Nothing, strGroupTmp As String       '组信息
        Dim strGroupArrayInfo As String                     '分隔符间的子串
        Dim strTmp As String       '段落字符串
        Dim strFilterInfo As String                         '过滤字符串
        Dim fntFont1 As Font  '中间用于转换区域信息的字体，用于输出多段字符时设置默认值
        Dim intBeginX As Integer = 0                                                            '当前行已用位置(缩进)
        Dim intReturnWidth As Integer                                                           '返回宽度
        Dim intReturnFrom As Integer                                                            '返回纸张起始位置
        Dim intStrCount As Integer, intStrCount1 As Integer, intStrCount2 As Integer    '分段序号,起始分段序号,格式化字符串缩进数
        Dim strParagraphInfo As String, strGroupIsNull As String '段落指令,段落信息
        Dim intRow As Integer               '段落行数
        Dim intLineHeight As Integer        '段落行高度
        ' Any invalid argument skips layout entirely and goes to the fallback row built near the
        ' end.
        If Len(strSource) > 0 And (FontSource IsNot Nothing) And intPaperWidth > 0 Then
            '获取所有组
            KhStrGetGroup(strSource, strGroupInfo)      '获取所有组
            ' KHStrGetGroup returns an empty array for empty input, so the loop needs no Nothing
            ' check.
            For intCount As Integer = 0 To strGroupInfo.Length - 1
                strGroupTmp = strGroupInfo(intCount)
                ' intRowCount remembers the first result row of this group, for the \f fix-up
                ' after the group.
                intRowCount = intReturnRow
                If Len(strGroupTmp) > 0 Then
                    ' The group is normalized so that it opens with "[\". Plain text gets an empty
                    ' directive block "[\]" in front, and text that has "]" but no "[" gets the
                    ' missing opening.
                    If strGroupTmp.IndexOf("[") < 0 And strGroupTmp.IndexOf("]") < 0 Then
                        strGroupTmp = "[\]" & strGroupTmp
                    ElseIf strGroupTmp.IndexOf("[") < 0 Then
                        If strGroupTmp.Substring(0, 1) <> "\" Then
                            strGroupTmp = "[\" & strGroupTmp
                        Else
                            strGroupTmp = "[" & strGroupTmp
                        End If
                    End If
                End If
                '获取组的显示情况
                If Len(strGroupTmp) >= 2 AndAlso strGroupTmp.Substring(0, 2) = "[\" Then
                    intStrCount = 1
                Else
                    intStrCount = 0
                End If
                ' intStrCount1 records the index of the group's first segment. From the second
                ' segment on, earlier hanging indents are applied.
                intStrCount1 = intStrCount  '默认移动行号
                ' intStrCount2 will hold the hanging indent, in characters, taken from a "label:"
                ' prefix of the first segment.
                intStrCount2 = 0 : strGroupArrayInfo = ""  '第1行的开始位置 : 组信息
                ' Each pass either fetches the next "[\" segment or, when strGroupArrayInfo holds
                ' wrapped leftover text, handles that leftover as a continuation line.
                Do '获取分隔符间的子串,最后一行分隔符]后面的信息也取出
                    If Len(strGroupArrayInfo) = 0 Then
                        intStrCount += 1
                        ' The pattern "\[\\" splits on the literal "[\". For example,
                        ' "[\t宋体,12]Hello[\n]World" gives the segments "t宋体,12]Hello" and
                        ' "n]World".
                        If KhSubstr(strGroupTmp, New String() {"\[\\"}, strGroupArrayInfo, intStrCount) = False Then Exit Do
                        ' The "[\" eaten by the split is put back so the directive block can be
                        ' parsed below.
                        If strGroupArrayInfo.IndexOf("]") >= 0 Then strGroupArrayInfo = "[\" & strGroupArrayInfo
                        intRow = 0
                        ' Later segments are indented by the hanging indent plus any indent
                        ' measured while wrapping. The spaces go after the directive block so they
                        ' become part of the printed text.
                        If intStrCount2 + intDelimiters > 0 And intStrCount > intStrCount1 + 1 Then
                            If strGroupArrayInfo.LastIndexOf("]") >= 0 Then
                                strGroupArrayInfo = strGroupArrayInfo.Substring(0, strGroupArrayInfo.LastIndexOf("]") + 1) + Space(intStrCount2 + intDelimiters) + strGroupArrayInfo.Substring(strGroupArrayInfo.LastIndexOf("]") + 1)
                            Else
                                strGroupArrayInfo = Space(intStrCount2 + intDelimiters) + strGroupArrayInfo
                            End If
                        End If
                        intDelimiters = 0
                        '将第一段分组值移至第一行
                        If Not (KHSubstrBetween(strGroupArrayInfo, "\a", "\", strTmp, 1) Or KHSubstrBetween(strGroupArrayInfo, "\a", "]", strTmp, 1)) _
                          And (KHSubstrBetween(strGroupTmp, "\a", "\", strTmp, 1) Or KHSubstrBetween(strGroupTmp, "\a", "]", strTmp, 1)) Then
                            strGroupArrayInfo = strGroupArrayInfo.Substring(0, 1) & "\a\n" & strGroupArrayInfo.Substring(1)
                        End If
                        '将第一段分组值移至第一行
                        If Not (KHSubstrBetween(strGroupArrayInfo, "\t", "\", strTmp, 1) Or KHSubstrBetween(strGroupArrayInfo, "\t", "]", strTmp, 1)) _
                          And (KHSubstrBetween(strGroupTmp, "\t", "\", strTmp, 1) Or KHSubstrBetween(strGroupTmp, "\t", "]", strTmp, 1)) Then
                            strGroupArrayInfo = strGroupArrayInfo.Substring(0, 1) & "\t" & strTmp & strGroupArrayInfo.Substring(1)
                        End If
                    Else                                                    '一个分组结束
                        ' A continuation line from wrapping counts as another row of the same
                        ' segment, and gets the same indent.
                        intRow += 1
                        If intStrCount2 + intDelimiters > 0 Then
                            If strGroupArrayInfo.LastIndexOf("]") >= 0 Then
                                strGroupArrayInfo = strGroupArrayInfo.Substring(0, strGroupArrayInfo.LastIndexOf("]") + 1) + Space(intStrCount2 + intDelimiters) + strGroupArrayInfo.Substring(strGroupArrayInfo.LastIndexOf("]") + 1)
                            Else
                                strGroupArrayInfo = Space(intStrCount2 + intDelimiters) + strGroupArrayInfo
                            End If
                        End If
                    End If
                    '从分组信息中获取非字符信息的字符串
                    strFilterInfo = KhDeleteControlChar(strGroupArrayInfo)
                    strGroupArrayInfo = ""  '将分组数据中包含要显示的数据抽取出来
                    intReturnCol = Math.Max(strFilterInfo.IndexOf("["), strFilterInfo.IndexOf("]"))
                    ' Only a "[" that comes before "]" marks a directive block. The text after "]"
                    ' is what gets printed.
                    If intReturnCol >= 0 And strFilterInfo.IndexOf("[") >= 0 And strFilterInfo.IndexOf("[") < strFilterInfo.IndexOf("]") Then
                        KHSubstrBetween(strFilterInfo, "[", "]", strGroupIsNull, 1)
                        If intReturnCol < strFilterInfo.Length - 1 Then
                            strFilterInfo = strFilterInfo.Substring(intReturnCol + 1)
                        Else
                            strFilterInfo = ""
                        End If
                    Else
                        strGroupIsNull = ""
                    End If
                    ' Directives are lowered and given a trailing "\" so that even the last one
                    ' has an end marker for the KHSubstrBetween calls that follow.
                    strGroupIsNull = strGroupIsNull.ToLower & "\"  '将分组信息转小写
                    '是本分组显示情况
                    If KHSubstrBetween(strGroupIsNull, "\h", "\", strTmp, 1) = False Then
                        If intStrCount = 1 Then
                            KHSubstrBetween(strGroupIsNull, "\t", "\", strTmp, 1)
                            If Len(strTmp) > 0 Then
                                fntFont1 = KhStringToFont(strTmp, "宋体,10.5")
                            Else
                                fntFont1 = FontSource
                            End If
                            ' These directives are kept so that later segments in the group
                            ' inherit them.
                            strParagraphInfo = strGroupIsNull       '更新段落指令信息
                            '累加匹配关键字符
                            If strFilterInfo.IndexOf(":") >= 0 AndAlso _
                                KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf(":") + 1)) <= KHStringPrintWidth(g, fntFont1, 13) Then
                                ' A "label:" prefix no wider than 13 "A" widths sets the hanging
                                ' indent. For example, if the prefix is 60 wide and one "A" is 16
                                ' wide, the indent is CInt(60 / 10) = 6 characters.
                                intStrCount2 = CInt(KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf(":") + 1)) / (KHStringPrintWidth(g, fntFont1, 1) - 6))
                            ElseIf strFilterInfo.IndexOf("：") >= 0 AndAlso _
                            KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf("：") + 1)) <= KHStringPrintWidth(g, fntFont1, 13) Then
                                intStrCount2 = CInt(KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf("：") + 1)) / (KHStringPrintWidth(g, fntFont1, 1) - 6))
                            End If
                        Else                        '继承父组的指令信息
                            ' The inherited directives go first, and lookups take the first match,
                            ' so a directive found in both is read from the inherited part.
                            strGroupIsNull = strParagraphInfo & strGroupIsNull
                            KHSubstrBetween(strGroupIsNull, "\t", "\", strTmp, 1)
                            If Len(strTmp) > 0 Then
                                fntFont1 = KhStringToFont(strTmp, "宋体,10.5")
                            Else
                                fntFont1 = FontSource
                            End If
                        End If

                        '获取宽度关键字(\v#,\w#)及\a
                        KHSubstrBetween(strGroupIsNull, "\v", "\", strTmp, 1)  '获取设置字符串值
                        ' For \v#, a value above 1 means that many "A" widths and a value up to 1
                        ' means a fraction of the paper width. The width is then rounded up to a
                        ' whole number of those units.
                        If Val(strTmp) > 0 Then
                            intReturnWidth = CInt(IIf(Val(strTmp) > 1, KHStringPrintWidth(g, fntFont1, CInt(Val(strTmp))), CInt(intPaperWidth * Val(strTmp))))
                            ' For example, with a unit of 100 and text 250 wide,
                            ' Int((250-0.1)/100)+1 = 3, so the width becomes 300.
                            intReturnWidth = (Int((KHStringPrintWidth(g, fntFont1, strFilterInfo) - 0.1) / intReturnWidth) + 1) * intReturnWidth
                        Else
                            ' Without \v, \w# sets a fixed width. Otherwise the text's own width
                            ' is used.
                            KHSubstrBetween(strGroupIsNull, "\w", "\", strTmp, 1)  '获取宽度值
                            If Val(strTmp) > 0 Then
                                intReturnWidth = CInt(IIf(Val(strTmp) > 1, KHStringPrintWidth(g, fntFont1, CInt(Val(strTmp))), CInt(intPaperWidth * Val(strTmp))))
                            Else
                                intReturnWidth = KHStringPrintWidth(g, fntFont1, strFilterInfo)
                            End If
                        End If
                        ' Without \a, no item may be wider than the paper.
                        If KHSubstrBetween(strGroupIsNull, "\a", "\", strTmp, 1) = False AndAlso _
                            intReturnWidth > intPaperWidth Then intReturnWidth = intPaperWidth
                        '\v# \w# 获取设置字符串值,求实际打印的字符串
                        If KHSubstrBetween(strGroupIsNull, "\v", "\", strTmp, 1) = False AndAlso _
                            KHStringPrintWidth(g, fntFont1, strFilterInfo) > intReturnWidth Then
                            For intCount1 As Integer = 0 To strFilterInfo.Length - 1
                                strTmp = strFilterInfo.Substring(0, intCount1 + 1) + "…"
                                If KHStringPrintWidth(g, fntFont1, strTmp) > intReturnWidth Then
                                    strFilterInfo = strFilterInfo.Substring(0, intCount1) + "…"
                                    Exit For
                                End If
                            Next
                        End If

                        '获取下一行
                        If strGroupIsNull.IndexOf("\n") >= 0 And intBeginX > 0 Then
                            intFlagRow += 1 : intBeginX = 0 '换行后，前一行行号变为下一行号
                        End If

                        ' Only the first of \s, \l, \c or \r applies, in that order. \s and \l
                        ' subtract intReturnFrom, the x position saved when the last line wrapped.
                        If KHSubstrBetween(strGroupIsNull, "\s", "\", strTmp, 1) Then
                            intBeginX += KHStringPrintWidth(g, FontSource, CInt(Val(strTmp))) - intReturnFrom
                        ElseIf KHSubstrBetween(strGroupIsNull, "\l", "\", strTmp, 1) Then
                            intBeginX = KHStringPrintWidth(g, FontSource, CInt(Val(strTmp))) - intReturnFrom
                        ElseIf KHSubstrBetween(strGroupIsNull, "\c", "\", strTmp, 1) Then
                            ' \c centres the item, then subtracts the width of # "A" characters. A
                            ' positive # lowers intBeginX and a negative # raises it.
                            intBeginX = Int((intPaperWidth - intReturnWidth) / 2) - KHStringPrintWidth(g, FontSource, CInt(Val(strTmp)))
                        ElseIf KHSubstrBetween(strGroupIsNull, "\r", "\", strTmp, 1) Then
                            ' \r places the item's right edge # "A" widths in from the right edge
                            ' of the paper.
                            intBeginX = intPaperWidth - KHStringPrintWidth(g, FontSource, CInt(Val(strTmp))) - intReturnWidth
                        End If
                        '\a,\v,\w Expo
                        If KHSubstrBetween(strGroupIsNull, "\a", "\", strTmp, 1) Then
                            If intBeginX + intReturnWidth > intPaperWidth Then
                                ' A first row that would overflow moves to a new line before it is
                                ' split, if the line already has content.
                                If intRow = 0 And intBeginX > 0 And intBeginX + intReturnWidth > intPaperWidth Then
                                    intFlagRow += 1 : intBeginX = 0
                                End If

                                ' The first prefix that crosses the paper edge decides where the
                                ' text is split. The character at that index starts the
                                ' carried-over text.
                                For intCount1 As Integer = 0 To strFilterInfo.Length - 1
                                    strTmp = strFilterInfo.Substring(0, intCount1 + 1)
                                    If intBeginX + KHStringPrintWidth(g, fntFont1, strTmp) > intPaperWidth Then
                                        If KHSubstrBetween(strGroupIsNull, "\v", "\", strTmp, 1) Then
                                            ' The leftover text gets its own "[\a\n]" block, with
                                            ' the \v value kept, so the next pass treats it as a
                                            ' new wrapping line.
                                            strGroupArrayInfo = "[\v" & strTmp & "\a\n]" & strFilterInfo.Substring(intCount1)
                                        Else
                                            strGroupArrayInfo = "[\a\n]" & strFilterInfo.Substring(intCount1)
                                        End If
                                        If KHSubstrBetween(strGroupIsNull, "\t", "\", strTmp, 1) Then
                                            strGroupArrayInfo = strGroupArrayInfo.Substring(0, 1) & "\t" & strTmp & strGroupArrayInfo.Substring(1)
                                        End If
                                        ' On the first row, a "label:" prefix up to 26 "A" widths
                                        ' wide sets an extra indent, beyond intStrCount2, for
                                        ' continuation lines.
                                        If intRow = 0 Then  '加速段落分隔符空格数
                                            If strFilterInfo.IndexOf(":") >= 0 AndAlso _
                                                KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf(":") + 1)) <= KHStringPrintWidth(g, fntFont1, 26) Then
                                                intDelimiters = CInt(KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf(":") + 1)) / (KHStringPrintWidth(g, fntFont1, 1) - 6)) - intStrCount2
                                            ElseIf strFilterInfo.IndexOf("：") >= 0 AndAlso _
                                                    KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf("：") + 1)) <= KHStringPrintWidth(g, fntFont1, 26) Then
                                                intDelimiters = CInt(KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf("：") + 1)) / (KHStringPrintWidth(g, fntFont1, 1) - 6)) - intStrCount2
                                            End If
                                        End If
                                        ' Only the part that fits stays, and its width is measured
                                        ' again.
                                        strFilterInfo = strFilterInfo.Substring(0, intCount1)
                                        intReturnWidth = KHStringPrintWidth(g, fntFont1, strFilterInfo)
                                        Exit For
                                    End If
                                Next
                            Else
                                ' When the first row fits, the extra continuation indent is still
                                ' measured, for segments that wrap later.
                                If intRow = 0 Then  '加速段落分隔符空格数
                                    If strFilterInfo.IndexOf(":") >= 0 AndAlso _
                                        KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf(":") + 1)) <= KHStringPrintWidth(g, fntFont1, 26) Then
                                        intDelimiters = CInt(KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf(":") + 1)) / (KHStringPrintWidth(g, fntFont1, 1) - 6)) - intStrCount2
                                    ElseIf strFilterInfo.IndexOf("：") >= 0 AndAlso _
                                            KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf("：") + 1)) <= KHStringPrintWidth(g, fntFont1, 26) Then
                                        intDelimiters = CInt(KHStringPrintWidth(g, fntFont1, strFilterInfo.Substring(0, strFilterInfo.IndexOf("：") + 1)) / (KHStringPrintWidth(g, fntFont1, 1) - 6)) - intStrCount2
                                    End If
                                End If
                            End If
                        End If
                        ' When there is no \n and the item overflows, the line counter moves on
                        ' and the x position is reset. The x where the break happened is saved in
                        ' intReturnFrom for \s and \l.
                        If strGroupIsNull.IndexOf("\n") < 0 AndAlso intBeginX + intReturnWidth > intPaperWidth Then intFlagRow += 1 : intReturnFrom = intBeginX : intBeginX = 0
                        ' ReDim Preserve can only resize the last dimension, so rows are stored as
                        ' columns and the array is transposed at the end.
                        ReDim Preserve astrtmp(7, intReturnRow)
                        astrtmp(0, intReturnRow) = strFilterInfo
                        astrtmp(1, intReturnRow) = KhFontToString(fntFont1)
                        astrtmp(2, intReturnRow) = CStr(intFlagRow)
                        astrtmp(3, intReturnRow) = CStr(Int(fntFont1.GetHeight(g) * sngFontMHeigth))
                        astrtmp(4, intReturnRow) = CStr(intBeginX)
                        astrtmp(5, intReturnRow) = CStr(Int(fntFont1.GetHeight(g)))
                        ' Fonts built from \t are disposed once measured. The caller's FontSource
                        ' is never disposed.
                        If fntFont1 IsNot FontSource Then fntFont1.Dispose()
                        astrtmp(6, intReturnRow) = CStr(intReturnWidth)
                        ' Column 7 is "1" when the item has \f. After the group ends, this becomes
                        ' a line count on the group's first row.
                        If strGroupIsNull.IndexOf("\f") >= 0 Then
                            astrtmp(7, intReturnRow) = "1"
                        Else
                            astrtmp(7, intReturnRow) = "0"
                        End If
                        ' The next item on the same line starts right after this one.
                        intBeginX += intReturnWidth : intReturnRow += 1
                    End If
                Loop
                '将分行打印设置为0
                If intRowCount < intReturnRow - 1 AndAlso Val(astrtmp(7, intRowCount)) > 0 Then
                    astrtmp(7, intRowCount) = Str(intFlagRow - Val(astrtmp(2, intRowCount)) + 1)
                    ' After a group that spans several lines, the next group starts on a fresh
                    ' line.
                    If intBeginX > 0 And Val(astrtmp(7, intRowCount)) > 1 Then intFlagRow += 1 : intBeginX = 0
                    For intReturnCol = intRowCount + 1 To intReturnRow - 1
                        astrtmp(7, intReturnCol) = "0"
                    Next
                End If
            Next
        End If
        If intReturnRow > 0 Then
            '设置段落行
            intReturnCol = 0        '开始段落行号
            ' intReturnWidth is reused here to hold the line number of the current run.
            intReturnWidth = CInt(Val(astrtmp(2, intReturnCol)))
            intLineHeight = CInt(Val(astrtmp(3, intReturnCol)))
            For intCount As Integer = 0 To intReturnRow - 1
                If Val(astrtmp(3, intCount)) > intLineHeight Then intLineHeight = CInt(Val(astrtmp(3, intCount)))
                ' A run ends at the last row or where the next row's line number changes.
                If intCount = intReturnRow - 1 OrElse Val(astrtmp(2, intCount + 1)) <> intReturnWidth Then  '设置段落行数
                    ' The loop goes on from the start of the run. Afterwards intReturnCol points
                    ' at the first row of the next run.
                    For intReturnCol = intReturnCol To intCount
                        astrtmp(3, intReturnCol) = CStr(intLineHeight)
                    Next
                    If intCount < intReturnRow - 1 Then
                        intReturnWidth = CInt(Val(astrtmp(2, intCount + 1)))
                        intLineHeight = CInt(Val(astrtmp(3, intCount + 1)))
                    End If
                End If
            Next
            ' The rows are transposed into a (row, column) array with eight columns.
            ReDim astrtmp1(intReturnRow - 1, 7)   '返回字符串
            '结果赋值
            For intCount As Integer = 0 To astrtmp1.GetLength(0) - 1
                For intRow = 0 To astrtmp1.GetLength(1) - 1
                    astrtmp1(intCount, intRow) = astrtmp(intRow, intCount)
                Next
            Next
            Return astrtmp1
        Else  '参数设置不正确
            ' With no rows, a single row is returned. If the arguments were valid but every
            ' segment was hidden, its cells stay Nothing.
            ReDim astrtmp1(0, 7)
            ' Column 0 carries the text, or a message naming the bad argument. The other columns
            ' describe 宋体 10.5 as the font.
            If strSource = Nothing Or FontSource Is Nothing Or intPaperWidth <= 0 Then
                astrtmp1(0, 0) = CStr(IIf(strSource = Nothing, "", IIf(FontSource Is Nothing, "字体不能为空值", IIf(intPaperWidth <= 0, "打印宽度少于等于0", strSource))))
                astrtmp1(0, 1) = KhFontToString(New Font("宋体", 10.5))
                astrtmp1(0, 2) = "0"
                astrtmp1(0, 3) = CStr(Int(New Font("宋体", 10.5).GetHeight(g) * sngFontMHeigth))
                astrtmp1(0, 4) = "0"
                astrtmp1(0, 5) = CStr(Int(New Font("宋体", 10.5).GetHeight(g)))
                astrtmp1(0, 6) = CStr(IIf(astrtmp1(0, 0) = "", 0, KHStringPrintWidth(g, New Font("宋体", 10.5), astrtmp1(0, 0))))
                astrtmp1(0, 7) = "0"
            End If
            Return astrtmp1
        End If
    End Function

    '''<summary>
    ''' 过程功能: 获取打印指定字符宽度(高度)
    ''' 过程名称: KHStringPrintWidth
    ''' 参数说明: g         -- 用于计算的 Graphics 对象
    '''           fnt     -- 字体
    '''           strSource-- 字符串
    ''' 返回类型: Integer   -- 成功返回大于0,失败为小于0
    ''' 调    用:该函数可不加Try
    '''</summary>
    Public Shared Function KHStringPrintWidth(ByVal g As Graphics, ByVal fnt As Font, ByVal strSource As String) As Integer
        ' The measured width is scaled by a fixed factor, truncated, and increased by 1. So a
        ' measured 100.0 becomes Int(104.3896) + 1 = 105.
        Dim intWidth As Integer = CInt(Int(g.MeasureString(strSource, fnt).Width * 1.043896) + 1)
        Return intWidth
    End Function

    '''<summary>
    ''' 过程功能: 获取打印指定字符数宽度(高度)
    ''' 过程名称: KHStringPrintWidth
    ''' 参数说明: g         -- 用于计算的 Graphics 对象
    '''           fnt     -- 字体
    '''           intcount-- 字符个数
    ''' 返回类型: Integer   -- 成功返回大于0,失败为小于0
    ''' 调    用: 该函数可不加Try
    '''</summary>
    Public Shared Function KHStringPrintWidth(ByVal g As Graphics, ByVal fnt As Font, ByVal intCount As Integer) As Integer
        Dim intWidth As Integer
        ' The width of a count of characters is the width of that many "A" characters.
        Dim strSource As String = New String("A"c, Math.Abs(intCount))
        ' A negative count gives a negative width, which callers use for offsets to the left.
        If intCount >= 0 Then
            intWidth = KHStringPrintWidth(g, fnt, strSource)
        Else
            intWidth = -KHStringPrintWidth(g, fnt, strSource)
        End If
        Return intWidth
    End Function

    '''<summary>
    ''' 过程功能: 求有效宽度的字符串
    ''' 过程名称: KHStringPrintWidth
    ''' 参数说明: g         -- 用于计算的 Graphics 对象
    '''           fnt     -- 字体
    '''           strSource-- 字符串
    '''           intWidth -- 有效宽度
    ''' 返回类型: String    -- 成功返回有效宽度的字符串
    '''</summary>
    Public Shared Function KHStringPrintWidth(ByVal g As Graphics, ByVal fnt As Font, ByVal strSource As String, ByVal intWidth As Integer) As String
        ' Text that already fits is returned whole. Otherwise a binary search looks for the
        ' longest prefix that fits.
        If KHStringPrintWidth(g, fnt, strSource) <= intWidth Then Return strSource
        Dim intLowSubscript As Integer = 0, intTmp As Integer, intHighSubscript As Integer = strSource.Length
        Do
            ' CInt rounds a midpoint of .5 to even. For example, with low 0 and high 5 the probe
            ' is 0 + CInt(2.5) = 2.
            intTmp = intLowSubscript + CInt((intHighSubscript - intLowSubscript) / 2)
            Dim intPartWidth As Integer = KHStringPrintWidth(g, fnt, strSource.Substring(0, intTmp))
            ' A prefix whose width equals intWidth exactly is accepted at once.
            If intPartWidth = intWidth Then
                Exit Do
            ElseIf intHighSubscript - intLowSubscript = 1 Then
                ' When the bounds are one apart, the lower bound is the longest prefix known to
                ' fit.
                intTmp = intLowSubscript : Exit Do
            ElseIf intPartWidth > intWidth Then
                intHighSubscript = intTmp
            Else
                intLowSubscript = intTmp
            End If
        Loop
        Return strSource.Substring(0, intTmp)
    End Function

#End Region

#Region "几个常用函数"

    '''<summary>
    ''' 过程功能: 获取汉字拼音简码
    ''' 过程名称: KHGetPinYin
    ''' 参数说明: strSource -- 汉字字符串
    ''' 返回类型: String  -- 返回首字母
    '''          ’啊’指示文件内容
    '''          ’AA’返回首字母
    ''' 调    用:
    ''' 
    '''</summary>
    Public Shared Function KHGetPinYin(ByVal strSource As String) As String
        ' Each entry is a marker character followed by a letter, and the entries are separated by
        ' commas. That gives 23 entries of three characters each.
        Dim strRule As String = "啊A,芭B,擦C,搭D,蛾E,发F,噶G,哈H,击J,喀K,垃L,妈M,拿N,哦O,啪P,期Q,然R,撒S,塌T,挖W,昔X,压Y,匝Z"
        Dim i As Integer, j As Integer
        Dim strValue As String, strValue1 As String
        Dim strReturn As String
        Dim intRow As Integer   '行数
        Dim intCol As Integer = strRule.IndexOf(",") + 1            '设置匹配规则列数
        ' With 68 characters and a step of 3, Int(67 / 3) + 1 = 23 table rows.
        intRow = Int((Len(strRule) - 1) / intCol) + 1
        strReturn = ""
        For i = 0 To Len(strSource) - 1
            strValue = strSource.Substring(i, 1)
            ' Characters with a positive Asc are single-byte. Letters are uppercased, and digits
            ' and punctuation pass through unchanged.
            If Asc(strValue) > 0 Then
                If UCase(strValue) >= "A" And UCase(strValue) <= "Z" Then
                    strValue1 = UCase(strValue)
                Else
                    strValue1 = strValue
                End If
            Else
                strValue1 = ""
                ' For a double-byte character, the table is scanned from the last entry back. The
                ' letter of the first marker whose Asc is not above the character's Asc is taken.
                ' A character below the first marker adds nothing.
                For j = intRow - 1 To 0 Step -1
                    If Asc(strValue) >= Asc(strRule.Substring(j * intCol + 0, 1)) Then
                        strValue1 = strRule.Substring(j * intCol + 1, 1)
                        Exit For
                    End If
                Next
            End If
            strReturn += strValue1
        Next
        Return strReturn
    End Function


    '''<summary>
    ''' 过程功能: 获取Find在Array中的索引(失败返回-1)
    ''' 过程名称: KHArrayIndexof
    ''' 参数说明: astrSource-- 包含待搜索项目的字符串数组
    '''           strSeach -- 待搜索项目
    ''' 返回类型: Integer   -- 成功返回项目的搜索索引，失败-1
    '''</summary>
    Public Shared Function KHArrayIndexof(ByVal astrSource() As String, ByVal strSeach As String) As Integer
        Dim intReturn As Integer = -1
        If astrSource IsNot Nothing AndAlso strSeach IsNot Nothing Then
            For intCount As Integer = 0 To astrSource.Length - 1
                ' The comparison ignores case through ToLower, and the first matching index is
                ' returned.
                If astrSource(intCount).ToLower = strSeach.ToLower Then intReturn = intCount : Exit For
            Next
        End If
        Return intReturn
    End Function

    '''<summary>
    ''' 过程功能: 获取指定编码的子串(返回子串)
    ''' 过程名称: KHSubstring
    ''' 参数说明: Encoding  -- 字符串编码方式，例如,对汉字要获取长度等
    '''           strSource -- 源字符串
    '''           intStart  -- 子串开始下标值
    '''           intLength -- s包含在子串里的字符串数
    ''' 返回类型: String    -- 成功返回按编码指定的子串
    ''' 调    用: 源字符串包含Unicode字符时按GB2312(简体中文)获取正常的子串
    '''</summary>
    Public Shared Function KHSubstring(ByVal Encoding As System.Text.Encoding, ByVal strSource As String, ByVal intStart As Integer, Optional ByVal intLength As Integer = -1) As String
        ' intStart and intLength count bytes in the given encoding, not characters. For example,
        ' if "ab中" encodes to four bytes, start 2 with length 2 returns "中".
        Dim abytsource() As Byte = Encoding.GetBytes(strSource)
        Dim intsourcelength As Integer = abytsource.Length
        ' A negative length takes everything from intStart to the end of the bytes.
        If intLength < 0 Then intLength = intsourcelength - intStart
        ' A length of 0 gives an empty array, and so an empty string.
        Dim abytreturn(intLength - 1) As Byte
        Array.Copy(abytsource, intStart, abytreturn, 0, intLength)
        Return Encoding.GetString(abytreturn)
    End Function

    '''<summary>
    ''' 过程功能: 获取所有匹配的组
    ''' 过程名称: KHStrGetGroup
    ''' 参数说明: strSource -- 源字符串
    '''           strGroup  -- 组数组
    ''' 返回类型: 
    '''</summary>
    Public Shared Sub KHStrGetGroup(ByVal strSource As String, ByRef strGroup As String())
        Dim intCount As Integer, intFlagRow As Integer = 0  '返回字符串的行号
        Dim intCount1 As Integer, intCount2 As Integer   '{和}匹配数
        Dim strGroupInfo As String = "" '组信息
        ' The array starts empty, with upper bound -1. Empty input therefore returns zero groups,
        ' not Nothing.
        ReDim Preserve strGroup(intFlagRow - 1)
        If Len(strSource) > 0 Then
            For intCount = 0 To strSource.Length - 1
                strGroupInfo += strSource.Substring(intCount, 1)
                If strSource.Substring(intCount, 1) = "{" Then intCount1 += 1
                If strSource.Substring(intCount, 1) = "}" Then intCount2 += 1
                ' And binds tighter than Or. A group closes when its braces balance and it started
                ' with "{", or when the last character is reached. So "{a}{b}x" gives a, b and x,
                ' while "x{a}" stays a single group.
                If intCount1 = intCount2 And intCount1 > 0 And strGroupInfo.Substring(0, 1) = "{" Or _
                                                        intCount = strSource.Length - 1 Then '一个指令段结束或到达最后一个字符
                    ReDim Preserve strGroup(intFlagRow)
                    ' The outer braces are removed only when the group both starts and ends with
                    ' one. So "{a{b}}" becomes "a{b}".
                    If Len(strGroupInfo) >= 2 And strGroupInfo.StartsWith("{") And strGroupInfo.EndsWith("}") Then
                        strGroupInfo = strGroupInfo.Substring(1, strGroupInfo.Length - 2)
                    End If
                    strGroup(intFlagRow) = strGroupInfo     '分组数据
                    ' Both brace counters are reset along with the text, so the next group is
                    ' counted from zero.
                    intFlagRow += 1 : intCount1 = 0    '更新行数
                    intCount2 = 0 : strGroupInfo = ""       '清除分组信息
                End If
            Next
        End If
    End Sub
#End Region

End Class
