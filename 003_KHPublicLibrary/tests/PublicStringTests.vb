' The jobs of PublicString (zh-CN culture, so Asc/Chr use code page 936, as CI runs).
Public Class PublicStringTests

    <Fact>
    Public Sub KhSubstr_and_KhSplitstr_take_items_by_number_or_as_the_next_one()
        ' s is passed ByRef and receives the chosen item, and the result tells whether that item
        ' exists; with number 2, "a,b,c" split on "," gives "b".
        Dim s As String = Nothing
        Assert.True(PublicString.KhSubstr("a,b,c", ",", s, 2))
        Assert.Equal("b", s)
        ' Without a number the item after the previous call's is taken.
        Assert.True(PublicString.KhSubstr("a,b,c", ",", s))
        ' After item 2 the process-wide counter moves on to item 3, so the call with no number
        ' gives "c".
        Assert.Equal("c", s)
        ' Asking for a further item runs past the last one, so the result is False and s is set to
        ' the empty string rather than left as "c".
        Assert.False(PublicString.KhSubstr("a,b,c", ",", s))
        Assert.Equal("", s)
        ' The array overload takes regular-expression patterns, so each pipe in the delimiter is
        ' escaped.
        Assert.True(PublicString.KhSubstr("a||b", New String() {"\|\|"}, s, 2))
        Assert.Equal("b", s)
        ' Delimiters are patterns matched without case; the others become the first.
        Dim delims() As String = {"x", ";"}
        ' "1x2X3;4" gives four items because "x" matches the capital X as well and ";" splits too.
        Assert.Equal(New String() {"1", "2", "3", "4"}, PublicString.KhSplitstr("1x2X3;4", delims))
        ' The caller's delimiters stay as given, so the same array splits alike again.
        Assert.Equal(New String() {"1", "2", "3", "4"}, PublicString.KhSplitstr("1x2X3;4", delims))
        ' The trailing False turns on case-sensitive matching, so only the lowercase x splits and
        ' item 1 of "1X2x3" is "1X2".
        Assert.True(PublicString.KhSubstr("1X2x3", New String() {"x"}, s, 1, False))
        Assert.Equal("1X2", s)
        ' KhSubstrIndex counts from zero, so "c", the third item, gives 2; an item that is not
        ' present gives -1.
        Assert.Equal(2, PublicString.KhSubstrIndex("a,b,c", ",", "c"))
        Assert.Equal(-1, PublicString.KhSubstrIndex("a,b,c", ",", "d"))
    End Sub

    <Fact>
    Public Sub Instance_helpers_split_on_a_literal_delimiter_and_find_the_single_and_last_items()
        ' The A methods are instance members and split on the delimiter as literal text, so "::"
        ' needs no escaping.
        Dim p As New PublicString()
        Dim s As String = Nothing
        Assert.True(p.KhSubstrA("a::b::c", "::", s, 3))
        Assert.Equal("c", s)
        ' Asking for item 4 of three items fails and returns False.
        Assert.False(p.KhSubstrA("a::b::c", "::", s, 4))
        ' Text without the delimiter counts as a single item 1, so asking for item 2 of it fails.
        Assert.True(p.KhSubstrA("abc", "::", s, 1))
        Assert.Equal("abc", s)
        Assert.False(p.KhSubstrA("abc", "::", s, 2))
        Assert.Equal(New String() {"a", "b", "c"}, p.KhSplitstrA("a::b::c", "::"))
        Assert.Equal(New String() {"abc"}, p.KhSplitstrA("abc", "::"))
        ' Every delimiter in the array splits, ";" and "::" alike.
        Assert.Equal(New String() {"a", "b", "c"}, p.KhSplitstrA("a;b::c", New String() {"::", ";"}))
        ' KhSubstrIndexA counts from one, so the third item gives 3, where KhSubstrIndex gave 2.
        Assert.Equal(3, p.KhSubstrIndexA("x,y,z", ",", "z"))
        Assert.Equal(3, p.KhSubstrIndexA("a::b::c", "::", "c"))
        Assert.Equal(-1, p.KhSubstrIndexA("x,y,z", ",", "w"))
        ' Item 1 is the text between the first "[" and the "]" after it.
        Assert.True(p.KHSubstrBetweenA("x[a]y[b]", "[", "]", s, 1))
        Assert.Equal("a", s)
        ' With no number, the pair after the previous call's pair is taken, which gives "b".
        Assert.True(p.KHSubstrBetweenA("x[a]y[b]", "[", "]", s))
        Assert.Equal("b", s)
    End Sub

    <Fact>
    Public Sub KHSubstrBetween_and_KHStrGetGroup_take_the_bracketed_parts()
        Dim s As String = Nothing
        ' The closing mark is a single backslash, so the result runs from just after "\t" up to
        ' the backslash before "a": "宋体,12".
        Assert.True(PublicString.KHSubstrBetween("[\t宋体,12\a]", "\t", "\", s, 1))
        Assert.Equal("宋体,12", s)
        Assert.True(PublicString.KHSubstrBetween("{a}{B}", "{", "}", s, 2))
        Assert.Equal("B", s)
        ' There are only two {…} pairs, so asking for pair 3 returns False.
        Assert.False(PublicString.KHSubstrBetween("{a}{B}", "{", "}", s, 3))
        Dim groups() As String = Nothing
        ' Each top-level {…} group is stored without its outer braces, and braces nest, so the
        ' inner {b} stays inside the second group.
        PublicString.KHStrGetGroup("{[\c0]标题}{[\n]a{b}}", groups)
        Assert.Equal(New String() {"[\c0]标题", "[\n]a{b}"}, groups)
        ' Empty text gives an empty array, not Nothing.
        PublicString.KHStrGetGroup("", groups)
        Assert.Empty(groups)
    End Sub

    <Fact>
    Public Sub Search_and_replace_helpers_use_patterns()
        ' The result is the zero-based position of the first match, with case ignored by default:
        ' "world" sits at 6 in "Hello World".
        Assert.Equal(6, PublicString.KHFindstrIndex("Hello World", "world"))
        ' False makes the match case-sensitive, so "world" is not found and the result is -1.
        Assert.Equal(-1, PublicString.KHFindstrIndex("Hello World", "world", False))
        ' Without an index every match is returned in order, and when nothing matches the result
        ' is Nothing.
        Assert.Equal(New String() {"1", "22"}, PublicString.KHFindstr("a1b22c", "\d+"))
        Assert.Null(PublicString.KHFindstr("abc", "\d+"))
        ' An index picks one match counting from zero, so 1 gives "22" and 2, past the last match,
        ' gives "".
        Assert.Equal("22", PublicString.KHFindstr("a1b22c", "\d+", 1))
        Assert.Equal("", PublicString.KHFindstr("a1b22c", "\d+", 2))
        ' The pattern is matched without case, and the replacement is put in exactly as given.
        Assert.Equal("SELECT A from T", PublicString.KHReplacestr("Select A from T", "select", "SELECT"))
        ' The Char overload blanks each match with as many characters.
        Assert.Equal("a*b", PublicString.KHReplacestr("a.b", "\.", "*"c))
        Assert.Equal("f_x)", PublicString.KHReplacestr("f(x)", "\(", "_"c))
        ' "ab" also matches "AB", and each two-character match becomes "**".
        Assert.Equal("**c**", PublicString.KHReplacestr("abcAB", "ab", "*"c))
        ' KhTrim cuts the text at its first NUL character, so "xyz" after it is dropped.
        Assert.Equal("abc", PublicString.KhTrim("abc" & Chr(0) & "xyz"))
        ' Tab, CR and LF are all removed, not turned into spaces.
        Assert.Equal("ab", PublicString.KhDeleteControlChar("a" & vbTab & "b" & vbCrLf))
        ' The lookup ignores case and counts from zero, so "B" matches "b" at 1.
        Assert.Equal(1, PublicString.KHArrayIndexof(New String() {"A", "b"}, "B"))
        ' KHSubstring counts bytes of the given encoding: bytes 0 to 2 cover only "中", a
        ' double-byte character in code page 936.
        Assert.Equal("中", PublicString.KHSubstring(System.Text.Encoding.GetEncoding(936), "中a文", 0, 2))
    End Sub

    <Fact>
    Public Sub Validators_accept_addresses_and_refuse_malformed_ones()
        Assert.True(PublicString.KHIsEmailAddress("someone@example.com"))
        Assert.True(PublicString.KHIsEmailAddress("john.doe@example.com"))
        ' A domain part made of IPv4 numbers is accepted.
        Assert.True(PublicString.KHIsEmailAddress("a@1.2.3.4"))
        ' A leading dot, two dots in a row, and a domain with no dot are each refused.
        Assert.False(PublicString.KHIsEmailAddress(".john@example.com"))
        Assert.False(PublicString.KHIsEmailAddress("john..doe@example.com"))
        Assert.False(PublicString.KHIsEmailAddress("john@example"))
        Assert.True(PublicString.KHIsIPAddress("192.168.1.255"))
        ' There must be exactly four parts, each from 0 to 255.
        Assert.False(PublicString.KHIsIPAddress("256.1.1.1"))
        Assert.False(PublicString.KHIsIPAddress("1.2.3"))
        ' Case does not matter, and a name with no dot, such as "localhost", is refused.
        Assert.True(PublicString.KHIsDoMainAddress("Example.COM"))
        Assert.False(PublicString.KHIsDoMainAddress("localhost"))
    End Sub

    <Fact>
    Public Sub KhToChineseCurrency_writes_the_amount_in_capital_figures()
        Assert.Equal("零元整", PublicString.KhToChineseCurrency(0D))
        Assert.Equal("壹佰元整", PublicString.KhToChineseCurrency(100D))
        ' A run of zeros inside the amount becomes a single 零: 1001 gives 壹仟零壹元整.
        Assert.Equal("壹仟零壹元整", PublicString.KhToChineseCurrency(1001D))
        ' For 100010000 the zero places between 亿 and 万 also become one 零, and the zero 万 group
        ' still writes 万.
        Assert.Equal("壹亿零壹万元整", PublicString.KhToChineseCurrency(100010000D))
        Assert.Equal("壹亿贰仟叁佰肆拾伍万陆仟柒佰捌拾玖元壹角贰分", PublicString.KhToChineseCurrency(123456789.12D))
        ' 整 follows 元 or 角, never 分.
        Assert.Equal("壹元壹角整", PublicString.KhToChineseCurrency(1.1D))
        ' With no 角, a 零 stands between 元 and 伍分.
        Assert.Equal("壹佰元零伍分", PublicString.KhToChineseCurrency(100.05D))
        ' Below one yuan, neither 元 nor a leading 零 is written.
        Assert.Equal("伍分", PublicString.KhToChineseCurrency(0.05D))
        ' A negative amount starts with a space followed by 负.
        Assert.Equal(" 负壹佰元整", PublicString.KhToChineseCurrency(-100D))
    End Sub

    <Fact>
    Public Sub Font_text_round_trips_name_size_and_styles()
        ' The text gives the name, then the size, then style words; 粗体 and 斜体 turn on Bold and
        ' Italic.
        Dim f As Font = PublicString.KhStringToFont("Droid Sans Fallback,12,粗体,斜体")
        Assert.Equal("Droid Sans Fallback", f.Name)
        Assert.Equal(12.0F, f.Size)
        Assert.Equal(FontStyle.Bold Or FontStyle.Italic, f.Style)
        Assert.Equal("Droid Sans Fallback,12,粗体,斜体", PublicString.KhFontToString(f))
        ' The English style words are read regardless of case, but KhFontToString writes the
        ' Chinese words.
        Assert.Equal("Droid Sans Fallback,10.5,下划线,删除线", PublicString.KhFontToString(PublicString.KhStringToFont("Droid Sans Fallback,10.5,underline,Strikeout")))
        ' Empty text takes the default; a missing size falls back to 10.5 points.
        Assert.Equal(15.75F, PublicString.KhStringToFont("", "Droid Sans Fallback,15.75").Size)
        ' With no size in the text, the size is 10.5 points.
        Assert.Equal(10.5F, PublicString.KhStringToFont("Droid Sans Fallback").Size)
    End Sub

    <Fact>
    Public Sub KHStringPrintWidth_measures_text_counts_and_the_part_that_fits()
        ' The small bitmap only supplies a Graphics to measure with.
        Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp), f As New Font("Droid Sans Fallback", 10.5F)
            Dim w As Integer = PublicString.KHStringPrintWidth(g, f, "AAAAA")
            Assert.True(w > PublicString.KHStringPrintWidth(g, f, "A"))
            ' For a count of 5, the Integer overload gives the width of "AAAAA"; a negative count
            ' gives the negative width.
            Assert.Equal(w, PublicString.KHStringPrintWidth(g, f, 5))
            Assert.Equal(-w, PublicString.KHStringPrintWidth(g, f, -5))
            ' Given a width limit, the result is the longest start of the text that fits: it fits
            ' in 40, and one more character would not.
            Dim fit As String = PublicString.KHStringPrintWidth(g, f, "Hello World", 40)
            Assert.StartsWith(fit, "Hello World")
            Assert.True(PublicString.KHStringPrintWidth(g, f, fit) <= 40)
            Assert.True(PublicString.KHStringPrintWidth(g, f, "Hello World".Substring(0, fit.Length + 1)) > 40)
            ' When the whole text fits, it comes back whole.
            Assert.Equal("Hello World", PublicString.KHStringPrintWidth(g, f, "Hello World", 1000))
        End Using
    End Sub

    <Fact>
    Public Sub KHFormatString_lays_out_header_items_in_the_columns_the_report_reads()
        Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp), f As New Font("Droid Sans Fallback", 10.5F)
            ' Each row of the result is one laid-out item: column 0 holds its text, column 1 the
            ' font text, and the other columns are read through PrintColPageLine; \c, \l and \r
            ' place an item and \n starts a new line.
            Dim a(,) As String = PublicString.KHFormatString(g, f, 1.0F, "{[\c0]报表标题}{[\n\l0]单位:某某公司}{[\r0]第1页}", 300)
            Assert.Equal(3, a.GetLength(0))
            Assert.Equal("报表标题", a(0, 0))
            Assert.Equal("Droid Sans Fallback,10.5", a(0, 1))
            ' The PageNumber column holds 0 for the title and 1 for both items after \n, so it
            ' counts lines.
            Assert.Equal(New String() {"0", "1", "1"}, {a(0, PublicString.PrintColPageLine.PageNumber), a(1, PublicString.PrintColPageLine.PageNumber), a(2, PublicString.PrintColPageLine.PageNumber)})
            ' Height is the font's height for this Graphics with the fraction cut off.
            Assert.Equal(CStr(Int(f.GetHeight(g))), a(1, PublicString.PrintColPageLine.Height))
            Assert.Equal(CStr(PublicString.KHStringPrintWidth(g, f, "第1页")), a(2, PublicString.PrintColPageLine.Width))
            ' Centred, at the left edge, and ending at the right edge.
            Assert.InRange(Val(a(0, PublicString.PrintColPageLine.BeginX)) + Val(a(0, PublicString.PrintColPageLine.Width)) / 2, 148, 151)
            ' The left item starts at 1 and the right item ends at 299 within a width of 300.
            Assert.Equal("1", a(1, PublicString.PrintColPageLine.BeginX))
            Assert.Equal(299.0, Val(a(2, PublicString.PrintColPageLine.BeginX)) + Val(a(2, PublicString.PrintColPageLine.Width)))
            ' WidthNumber is 0 for an item without \f.
            Assert.Equal("0", a(0, PublicString.PrintColPageLine.WidthNumber))

            ' \a wraps a long item; \f marks its first row with the number of lines it spans.
            a = PublicString.KHFormatString(g, f, 1.0F, "{[\v0.5\a\f]" & StrDup(40, "字") & "}", 300)
            ' The forty characters do not fit in one line, so they wrap onto two rows.
            Assert.Equal(2, a.GetLength(0))
            ' The first row's WidthNumber holds the number of lines, 2.
            Assert.Equal(2.0, Val(a(0, PublicString.PrintColPageLine.WidthNumber)))
            Assert.Equal("1", a(1, PublicString.PrintColPageLine.PageNumber))

            ' Errors come back as text in cell (0,0) rather than being thrown.
            Assert.Equal("字体不能为空值", PublicString.KHFormatString(g, Nothing, 1.0F, "{abc}", 300)(0, 0))
            Assert.Equal("打印宽度少于等于0", PublicString.KHFormatString(g, f, 1.0F, "{abc}", 0)(0, 0))
        End Using
    End Sub

    <Fact>
    Public Sub KhDecrypt_undoes_KhEncrypt()
        ' Each text comes back unchanged after KhEncrypt and then KhDecrypt, and the encrypted
        ' form never equals the plain text.
        For Each plain In New String() {"C", "abc", "Hello123", "中文口令"}
            Dim secret As String = PublicString.KhEncrypt(plain)
            Assert.NotEqual(plain, secret)
            Assert.Equal(plain, PublicString.KhDecrypt(secret))
        Next
    End Sub

    <Fact>
    Public Sub Byte_fields_and_pinyin_initials_use_the_Chinese_code_page()
        Dim buf(3) As Byte
        ' The text fills a four-byte field from offset 0; "中" takes two bytes and the byte left
        ' over is a space.
        PublicString.KhCharToByte(buf, 0, 4, "A中")
        Assert.Equal(New Byte() {&H41, &HD6, &HD0, &H20}, buf)
        Assert.Equal("A中 ", PublicString.KhByteToChar(buf, 0, 4))
        ' A double-byte character that ends the field is kept whole.
        Assert.Equal("中", PublicString.KhByteToChar(buf, 1, 2))
        ' Three bytes end right after the double-byte character, so no padding space is read.
        Assert.Equal("A中", PublicString.KhByteToChar(buf, 0, 3))
        ' One that would not fit becomes a space.
        PublicString.KhCharToByte(buf, 0, 2, "A中")
        ' Only "A" fits in two bytes, and the second byte becomes a space.
        Assert.Equal(New Byte() {&H41, &H20}, buf.Take(2).ToArray())
        ' Chinese characters give their initials, and Latin letters come out in capitals.
        Assert.Equal("ZGAB", PublicString.KHGetPinYin("中国Ab"))
    End Sub

End Class
