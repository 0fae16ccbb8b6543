Imports System.Drawing.Printing
Imports KHPublicLibrary.PublicString

''' <summary>
''' 页面设置: FrmReportPage opened from the preview's toolbar shows the report's page and writes
''' it back on OK, and the preview is drawn anew.
''' </summary>
Public Class FrmReportPageTests
    Private Shared Function Nup(ByVal dlg As Form, ByVal name As String) As NumericUpDown
        Return Ctl(Of NumericUpDown)(dlg, name)
    End Function

    ''' <summary>
    ''' Centimetres as the dialog shows a length in 1/100 inch.
    ''' </summary>
    Private Shared Function Cm(ByVal hundredths As Integer) As Decimal
        ' 2.54 is a Double literal, so the value is worked out in Double and then converted:
        ' Cm(10) is 0.254 and Cm(55) is 1.397.
        Return Convert.ToDecimal(hundredths * 2.54 / 100)
    End Function

    ''' <summary>
    ''' Cancel comes first. OK follows after changing the paper, the orientation, the left margin
    ''' and the title font, and the test ends on the layout of the redrawn preview.
    ''' </summary>
    <Fact>
    Public Sub Page_setup_from_the_toolbar_opens_with_the_report_page_OK_writes_paper_orientation_margins_and_font_back_Cancel_nothing()
        Dim p As New Preview(NewReport())
        Dim rd As ReportDocument = p.Report
        Dim titleFont As String = Nothing
        p.Run(Sub()
                  Assert.False(p.Press("页面设置",
                      Sub(dlg)
                          Nup(dlg, "NupPaperMarginsLeft").Value = 3
                          Ctl(Of RadioButton)(dlg, "RadPaperLandscape2").Checked = True
                          Ctl(Of ComboBox)(dlg, "cobPaperKind").SelectedItem = "A5"
                          Click(dlg, "CmdCancel")
                      End Sub, 1), "Cancel drew the preview anew")
                  ' After Cancel, the paper, the orientation and the left margin are as the report
                  ' had them.
                  Assert.Equal("A4", rd.DefaultPageSettings.PaperSize.PaperName)
                  Assert.False(rd.DefaultPageSettings.Landscape)
                  Assert.Equal(10, rd.DefaultPageSettings.Margins.Left)

                  Assert.True(p.Press("页面设置",
                      Sub(dlg)
                          Assert.Equal("打印页面设置", dlg.Text)
                          Assert.Equal("PDF", Ctl(Of ComboBox)(dlg, "cobPrinterName").Text)
                          Assert.Equal("A4", Ctl(Of ComboBox)(dlg, "cobPaperKind").Text)
                          Assert.True(Ctl(Of RadioButton)(dlg, "RadPaperLandscape1").Checked)
                          ' The constructor's margins: left 10, right 55, top 30, bottom 130.
                          Assert.Equal({Cm(10), Cm(55), Cm(30), Cm(130)}, {Nup(dlg, "NupPaperMarginsLeft").Value, Nup(dlg, "NupPaperMarginsRight").Value, Nup(dlg, "NupPaperMarginsTop").Value, Nup(dlg, "NupPaperMarginsBottom").Value})
                          Assert.Equal(KhFontToString(rd.FontTitle), Ctl(Of TextBox)(dlg, "txtFontTitle").Text)
                          Assert.Equal(KhFontToString(rd.FontGrid), Ctl(Of TextBox)(dlg, "txtFontGrid").Text)

                          Ctl(Of ComboBox)(dlg, "cobPaperKind").SelectedItem = "A5"
                          ' The width follows the paper: 584 hundredths of an inch is 584 × 2.54 /
                          ' 100 = 14.8336 cm.
                          Assert.Equal(Convert.ToDecimal(584 * 2.54 / 100), Nup(dlg, "NupPaperWidth").Value)
                          ' Landscape turns the margins with the paper: the right one goes to the top.
                          Ctl(Of RadioButton)(dlg, "RadPaperLandscape2").Checked = True
                          Assert.Equal({Cm(30), Cm(130), Cm(55), Cm(10)}, {Nup(dlg, "NupPaperMarginsLeft").Value, Nup(dlg, "NupPaperMarginsRight").Value, Nup(dlg, "NupPaperMarginsTop").Value, Nup(dlg, "NupPaperMarginsBottom").Value})
                          ' 2 cm is 78.74 hundredths of an inch, and it comes back stored as 79.
                          Nup(dlg, "NupPaperMarginsLeft").Value = 2
                          ' The font answer is set up before btnTitle is clicked. The font text
                          ' read back afterwards is the name, 20 and 粗体.
                          Dim fonts As Answer = FontAnswer("20", "Bold")
                          Click(dlg, "btnTitle")
                          fonts.Check()
                          titleFont = Ctl(Of TextBox)(dlg, "txtFontTitle").Text
                          Click(dlg, "cmdOk")
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal(rd.FontTitle.Name & ",20,粗体", titleFont)
                  Assert.Equal("A5", rd.DefaultPageSettings.PaperSize.PaperName)
                  Assert.True(rd.DefaultPageSettings.Landscape)
                  Dim m As Margins = rd.DefaultPageSettings.Margins
                  ' The margins are stored as the landscape dialog showed them, with the edited
                  ' left: 79, 130, 55, 10.
                  Assert.Equal({79, 130, 55, 10}, {m.Left, m.Right, m.Top, m.Bottom})
                  Assert.Equal(20.0F, rd.FontTitle.Size)
                  Assert.True(rd.FontTitle.Bold)
                  ' The page settings changed, so IsPdChanged is set.
                  Assert.True(rd.IsPdChanged)
                  ' The redrawn preview is laid out on A5 landscape, in two pages.
                  Assert.Contains("总共需要A5横向打印纸 2 张", p.Form.Text)
                  Assert.Equal(2, p.Pages().Length)
              End Sub)
    End Sub
    ''' <summary>
    ''' This is the opposite turn. A landscape report's margins show unchanged, and switching to
    ''' portrait turns left 10, right 20, top 30, bottom 40 into left 40, right 30, top 10, bottom
    ''' 20, the inverse of the portrait-to-landscape turn.
    ''' </summary>
    <Fact>
    Public Sub A_landscape_report_opens_with_its_margins_as_they_are_and_portrait_turns_them_back()
        Dim rd As ReportDocument = NewReport()
        rd.DefaultPageSettings.Landscape = True
        rd.DefaultPageSettings.Margins = New Margins(10, 20, 30, 40)
        Using frm As New FrmReportPage
            frm.pd = rd
            Dim opened As New Answer(Sub(dlg)
                                         Assert.True(Ctl(Of RadioButton)(dlg, "RadPaperLandscape2").Checked)
                                         Assert.Equal({Cm(10), Cm(20), Cm(30), Cm(40)}, {Nup(dlg, "NupPaperMarginsLeft").Value, Nup(dlg, "NupPaperMarginsRight").Value, Nup(dlg, "NupPaperMarginsTop").Value, Nup(dlg, "NupPaperMarginsBottom").Value})
                                         Ctl(Of RadioButton)(dlg, "RadPaperLandscape1").Checked = True
                                         Click(dlg, "cmdOk")
                                     End Sub)
            ' The steps press cmdOk, so ShowDialog returns OK.
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            opened.Check()
        End Using
        Assert.False(rd.DefaultPageSettings.Landscape)
        Dim m As Margins = rd.DefaultPageSettings.Margins
        Assert.Equal({40, 30, 10, 20}, {m.Left, m.Right, m.Top, m.Bottom})
    End Sub
End Class
