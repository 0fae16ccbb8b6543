Imports KHPublicLibrary

''' <summary>
''' FrmSoftSerial as a host shows it, tried with wrong serials only: the user number is the test's
''' own, and no valid serial is made.
''' </summary>
Public Class FrmSoftSerialTests
    ''' <summary>
    ''' The user number placed in PublicVariable before the form is made; the form is expected to
    ''' show it unchanged in TxtUserSerialNumber.
    ''' </summary>
    Private Const UserNumber As String = "3141592653"

    <Fact>
    Public Sub Shows_the_user_number_warns_on_each_wrong_serial_with_the_tries_left_and_the_third_closes_it_with_Cancel()
        PublicVariable.strSoftUserNumber = UserNumber
        Dim texts As New List(Of String)
        Dim openAfter As New List(Of Boolean)
        Using frm As New FrmSoftSerial
            Dim opened As New Answer(Sub(f)
                                         Assert.Equal(UserNumber, Ctl(Of TextBox)(f, "TxtUserSerialNumber").Text)
                                         Assert.False(f.ControlBox)
                                         ' Three wrong serials of different kinds: letters with a
                                         ' dash, blanks only, and non-Latin text.
                                         For Each wrong As String In {"ABC-DEF", "  ", "序列号"}
                                             Ctl(Of TextBox)(f, "TxtSoftSerialNumber").Text = wrong
                                             Answered(texts, Sub() Click(f, "BtnOk"))
                                             openAfter.Add(f.Visible)
                                         Next
                                     End Sub)
            Assert.Equal(DialogResult.Cancel, frm.ShowDialog())
            opened.Check()
        End Using
        ' Visible is read after each click, so True, True, False means the first two wrong serials
        ' leave the form open and the third has already closed it.
        Assert.Equal({True, True, False}, openAfter)
        Assert.Equal("输入软件序列号不正确!!! " & vbLf & "还有 2 次输入机会.", texts(0))
        Assert.Equal("输入软件序列号不正确!!! " & vbLf & "还有 1 次输入机会.", texts(1))
        ' The third message is checked only for its closing sentence, not in full.
        Assert.Contains("请致信'support@vendor.example'确认你的序列号.", texts(2))
    End Sub

    <Fact>
    Public Sub Cancel_closes_it_with_Cancel()
        PublicVariable.strSoftUserNumber = UserNumber
        Using frm As New FrmSoftSerial
            ' Cancel is clicked at once, with no serial typed.
            Dim opened As New Answer(Sub(f) Click(f, "BtnCancel"))
            Assert.Equal(DialogResult.Cancel, frm.ShowDialog())
            opened.Check()
        End Using
    End Sub
End Class
