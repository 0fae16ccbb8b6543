Imports System.IO

''' <summary>
''' DataSetExport: a DataSet of two tables to XML, to HTML, and by mail to the SMTP stand-in on
''' localhost (stubs/setup.sh: aiosmtpd keeping each message in /tmp/smtp-maildir).
''' </summary>
Public Class DataSetExportTests
    ''' <summary>
    ''' The second Meals row has an empty name for the empty-cell case and a count in an Integer
    ''' column. People is a second table with one row.
    ''' </summary>
    Private Shared Function NewDataSet() As DataSet
        Dim ds As New DataSet("报表")
        Dim meals As DataTable = ds.Tables.Add("Meals")
        meals.Columns.Add("名称")
        meals.Columns.Add("份数", GetType(Integer))
        meals.Rows.Add("早餐", 12)
        meals.Rows.Add("", 3)
        Dim people As DataTable = ds.Tables.Add("People")
        people.Columns.Add("姓名")
        people.Rows.Add("张三")
        Return ds
    End Function

    <Fact>
    Public Sub ExportXml_and_ExportHtml_write_both_tables()
        ' A GUID in "N" format gives the folder a name no other run uses. The whole folder is
        ' removed in Finally.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dsexport" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim ds As DataSet = NewDataSet()
            DataSetExport.ExportXml(Path.Combine(dir, "r.xml"), ds)
            Dim back As New DataSet()
            ' Reading the XML back into a new DataSet shows both tables and their Unicode values
            ' survived.
            back.ReadXml(Path.Combine(dir, "r.xml"))
            Assert.Equal("早餐", back.Tables("Meals").Rows(0)("名称"))
            Assert.Equal("张三", back.Tables("People").Rows(0)("姓名"))

            DataSetExport.ExportHtml(Path.Combine(dir, "r.htm"), ds)
            Dim html As String = File.ReadAllText(Path.Combine(dir, "r.htm"), System.Text.Encoding.UTF8)
            ' Two tables give two table elements.
            Assert.Equal(2, CountOf(html, "<table border=1>"))
            ' The first row of each table lists its column names as td cells.
            Assert.Contains("<td>名称</td><td>份数</td>", html)
            Assert.Contains("<td>早餐</td><td>12</td>", html)
            ' An empty cell keeps its border.
            Assert.Contains("<td>&nbsp;</td><td>3</td>", html)
            Assert.Contains("<td>张三</td>", html)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ExportHtml_writes_markup_characters_as_text()
        Dim file As String = Path.Combine(Path.GetTempPath(), "dsexport" & Guid.NewGuid().ToString("N") & ".htm")
        Dim ds As New DataSet("R&D")
        Dim t As DataTable = ds.Tables.Add("T")
        t.Columns.Add("<份数>")
        t.Rows.Add("鱼 & 肉 <b>")
        Try
            DataSetExport.ExportHtml(file, ds)
            Dim html As String = IO.File.ReadAllText(file, System.Text.Encoding.UTF8)
            ' The DataSet's own name is written to the HTML and escaped like the cell text.
            Assert.Contains("R&amp;D", html)
            Assert.Contains("<td>&lt;份数&gt;</td>", html)
            Assert.Contains("<td>鱼 &amp; 肉 &lt;b&gt;</td>", html)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' This counts non-overlapping occurrences from the length lost by removing them. For "xabyab"
    ''' and "ab": (6 - 2) \ 2 = 2.
    ''' </summary>
    Private Shared Function CountOf(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub SendEMail_reaches_the_mail_server_with_the_report_attached()
        ' A unique recipient lets this message be told apart from any others already delivered.
        Dim recipient As String = "r" & Guid.NewGuid().ToString("N") & "@example.com"
        DataSetExport.SendEMail("anonymous@anonymous.com", recipient, NewDataSet())

        Dim message As String = Nothing
        For Each file As String In Directory.GetFiles("/tmp/smtp-maildir/new")
            Dim text As String = IO.File.ReadAllText(file)
            ' The matching message is the one whose X-RcptTo header names this recipient.
            If text.Contains("X-RcptTo: " & recipient) Then message = text
        Next
        Assert.NotNull(message)
        Assert.Contains("filename=""Report.htm""", message)
        ' The attachment is the HTML export, in base64 up to the next blank line.
        Dim start As Integer = message.IndexOf(vbLf & vbLf, message.IndexOf("filename=""Report.htm""")) + 2
        ' start points just past the blank line that ends the attachment's part headers. The body
        ' runs to the next LF LF.
        Dim base64 As String = message.Substring(start, message.IndexOf(vbLf & vbLf, start) - start)
        ' Convert.FromBase64String skips line breaks, so a body wrapped over several lines still
        ' decodes.
        Dim html As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(base64))
        Assert.Contains("<td>早餐</td><td>12</td>", html)
        Assert.Contains("<td>张三</td>", html)
        ' No Report.htm is left behind in the temp folder after the mail is sent.
        Assert.False(IO.File.Exists(Path.Combine(Path.GetTempPath(), "Report.htm")))
    End Sub
End Class
