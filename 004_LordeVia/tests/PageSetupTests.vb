''' <summary>
''' PageSetup.ShowPageSetup on the default printer (CUPS's PDF queue, stubs/setup.sh).
''' </summary>
Public Class PageSetupTests
    <Fact>
    Public Sub ShowPageSetup_keeps_the_chosen_settings_for_every_caller()
        ' PageSettings is shared by every caller, so it is cleared to start the test with no kept
        ' settings.
        DataGridEx.PageSetup.PageSettings = Nothing
        Dim driver As New DialogDriver(
            Sub(f As Form)
                ' The landscape radio button is found by its name in the dialog and checked before
                ' OK.
                CType(FindControl(f, Function(c) TypeOf c Is RadioButton AndAlso c.Name = "radio_landscape"), RadioButton).Checked = True
                FindButton(f, "OK").PerformClick()
            End Sub)
        DataGridEx.PageSetup.ShowPageSetup()
        driver.Check()
        Assert.True(DataGridEx.PageSetup.PageSettings.Landscape)
        ' The kept settings also carry the printer, here the one named PDF.
        Assert.Equal("PDF", DataGridEx.PageSetup.PageSettings.PrinterSettings.PrinterName)

        ' The next dialog starts from the kept settings; Cancel changes nothing.
        Dim landscapeShown As Boolean
        driver = New DialogDriver(
            Sub(f As Form)
                ' The second dialog only records the orientation it opens with, then presses
                ' Cancel.
                landscapeShown = CType(FindControl(f, Function(c) c.Name = "radio_landscape"), RadioButton).Checked
                FindButton(f, "Cancel").PerformClick()
            End Sub)
        DataGridEx.PageSetup.ShowPageSetup()
        driver.Check()
        Assert.True(landscapeShown)
        ' Cancel leaves the settings from the first dialog in place.
        Assert.True(DataGridEx.PageSetup.PageSettings.Landscape)
    End Sub
End Class
