' Writes a DataSet to disk as XML or as an HTML page, or mails that HTML page as an attachment.
' Export asks for a target file and hands it to ExportXml or ExportHtml. SendEMail asks for or
' receives the addresses, writes the HTML to a file in the temp folder, sends it through SmtpMail,
' and then deletes the file. Failures in Export and in the full SendEMail are rethrown as a new
' Exception that carries the original as InnerException.
Imports System.IO
Imports System
Imports System.Data
Imports System.Web.Mail
Imports System.Windows.Forms

''' <summary>
''' DataSet数据导出（Xml、HTML、Email）
''' </summary>
Public Class DataSetExport
    ''' <summary>
    ''' DataSet数据导出（Xml、HTML）
    ''' </summary>
    ''' <param name="ds">DataSet对象</param>
    Public Shared Sub Export(ByVal ds As DataSet)
        Dim sfd As SaveFileDialog
        sfd = New SaveFileDialog
        sfd.Filter = "Xml文件 (*.xml)|*.xml|Html文件 (*.htm)|*.htm|图片文件 (*.jpg)|*.jpg|所有文件 (*.*)|*.*"
        sfd.Title = "Esportazione dei Dati"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                ' Only a name whose last three characters are "xml", in any case, is written as
                ' XML. Every other choice in the filter list, including *.jpg and *.*, produces
                ' HTML.
                If Right$(sfd.FileName, 3).ToLower = "xml" Then
                    ExportXml(sfd.FileName, ds)
                Else
                    ExportHtml(sfd.FileName, ds)
                End If
            Catch ex As Exception
                ' The dialog is disposed here because the rethrow skips the disposal after the If
                ' block.
                sfd.Dispose()
                Throw New Exception("报表导出时发生错误!!!", ex)
            End Try
        End If
        sfd.Dispose()
        sfd = Nothing
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' 导出DataSet为Xml
    ''' </summary>
    ''' <param name="fileName">保存路径,包括文件名，如(c:\1.xml)</param>
    ''' <param name="ds">DataSet对象</param>
    Public Shared Sub ExportXml(ByVal fileName As String, ByVal ds As DataSet)
        ' WriteXml with only a file name writes the data without an inline schema.
        ds.WriteXml(fileName)
    End Sub

    ''' <summary>
    ''' 导出DataSet为HTM,导出时,把所有的数据保存在一个文件中
    ''' </summary>
    ''' <param name="fileName">保存路径,包括文件名，如(c:\1.htm)</param>
    ''' <param name="ds">DataSet对象</param>
    Public Shared Sub ExportHtml(ByVal fileName As String, ByVal ds As DataSet)
        Dim fs As System.IO.FileStream
        fs = New System.IO.FileStream(fileName, FileMode.Create, System.IO.FileAccess.Write)
        Dim bs As BufferedStream = New System.IO.BufferedStream(fs)
        ' StreamWriter's default encoding is UTF-8, which matches the charset declared in the meta
        ' tag below.
        Dim sw As StreamWriter = New StreamWriter(bs)
        sw.WriteLine("<html>")
        sw.WriteLine("<head>")
        sw.WriteLine("<title>")
        sw.WriteLine(System.Web.HttpUtility.HtmlEncode(ds.DataSetName))
        sw.WriteLine("</title>")
        sw.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">")
        sw.WriteLine("</head>")
        sw.WriteLine("<body>")
        sw.WriteLine("<center>表格</center><br>")
        Dim t As String
        Dim row As Integer
        Dim col As Integer
        Dim table As Integer
        ' Each DataTable becomes its own bordered HTML table: a header row of column names, then
        ' one row per data row, with all text HTML-encoded.
        For table = 0 To ds.Tables.Count - 1
            sw.WriteLine("<table border=1>")
            sw.WriteLine("<tr>")
            For col = 0 To ds.Tables(table).Columns.Count - 1
                sw.Write("<td>{0}</td>", System.Web.HttpUtility.HtmlEncode(ds.Tables(table).Columns(col).ColumnName))
            Next
            sw.WriteLine("</tr>")

            For row = 0 To ds.Tables(table).Rows.Count - 1
                sw.WriteLine("<tr>")
                For col = 0 To ds.Tables(table).Columns.Count - 1
                    t = System.Web.HttpUtility.HtmlEncode(ds.Tables(table).Rows(row)(col).ToString)
                    ' An empty cell gets a non-breaking space so the bordered cell is still drawn.
                    ' DBNull values also end up here, since their ToString is empty.
                    sw.Write("<td>{0}</td>", IIf(t = "", "&nbsp;", t))
                Next
                sw.WriteLine("</tr>")
            Next
            sw.WriteLine("</table>")
            sw.WriteLine("<br>")
        Next table
        sw.WriteLine("</body>")
        sw.WriteLine("</html>")
        ' Closing the writer flushes its buffer and closes the buffered stream and file stream
        ' beneath it.
        sw.Close()
    End Sub

    ''' <summary>
    ''' 导出DataSet为html后 然后用System.Web.Mail发送 到指定信箱
    ''' </summary>
    ''' <param name="ds">要导出的dataSet对象</param>
    Public Shared Sub SendEMail(ByVal ds As DataSet)
        Dim ToAddress As String
        ToAddress = InputBox("请输入接收报表的Email地址:", "发送报表到Email地址", "someone@mail.example")
        ' An empty answer, which is also what InputBox returns on Cancel, sends nothing. Otherwise
        ' a fixed sender address is used.
        If Len(ToAddress) = 0 Then Exit Sub
        SendEMail("anonymous@anonymous.com", ToAddress, ds)
    End Sub


    ''' <summary>
    ''' 导出DataSet为html后 然后用System.Web.Mail发送 到指定信箱
    ''' </summary>
    ''' <param name="FromAddress">发件人地址</param>
    ''' <param name="ToAddress">收件人地址</param>
    ''' <param name="ds">要导出的dataSet对象</param>
    Public Shared Sub SendEMail(ByVal FromAddress As String, ByVal ToAddress As String, ByVal ds As DataSet)
        Try
            Dim mail As New MailMessage
            mail.From = FromAddress
            mail.To = ToAddress
            mail.Subject = "报表"
            mail.Body = "请看附件"
            mail.BodyFormat = MailFormat.Text
            Dim tempFile As String
            ' The temp file always has the same name, so each send overwrites the previous report
            ' before attaching it.
            tempFile = Path.GetTempPath() + "Report.htm"
            Call ExportHtml(tempFile, ds)
            Dim attachment As MailAttachment
            attachment = New MailAttachment(tempFile)
            mail.Attachments.Add(attachment)
            SmtpMail.Send(mail)
            File.Delete(tempFile)
        Catch ex As Exception
            Throw New Exception("发送报表数据时发生错误!!!", ex)
        End Try
    End Sub

End Class
