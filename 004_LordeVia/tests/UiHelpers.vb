' Forms under Xvfb share one X display and Application.OpenForms: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers for driving forms: finding controls, calling protected members, answering the modal
''' dialogs that the code under test opens.
''' </summary>
Friend Module UiHelpers
    Friend Function FindControl(ByVal parent As Control, ByVal match As Func(Of Control, Boolean)) As Control
        For Each c As Control In parent.Controls
            If match(c) Then Return c
            Dim inner As Control = FindControl(c, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Friend Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        Return CType(FindControl(parent, Function(c) TypeOf c Is Button AndAlso c.Text = text), Button)
    End Function

    ''' <summary>
    ''' Calls a non-public instance member that the grid or the dialog calls in the program.
    ''' </summary>
    Friend Function CallProtected(ByVal target As Object, ByVal declaringType As Type, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        For Each m As Reflection.MethodInfo In declaringType.GetMethods(flags)
            If m.Name = name AndAlso m.GetParameters().Length = args.Length Then Return m.Invoke(target, args)
        Next
        Throw New MissingMethodException(declaringType.Name, name)
    End Function

    Friend Function ShowInForm(ByVal c As Control, ByVal width As Integer, ByVal height As Integer) As Form
        Dim f As New Form()
        f.ClientSize = New Size(width, height)
        f.Controls.Add(c)
        f.Show()
        Application.DoEvents()
        Return f
    End Function
End Module

''' <summary>
''' Answers the next dialog that opens: a timer on this thread, run by the dialog's own modal loop,
''' hands the first new visible form to the action. A failing action closes the dialog, and
''' Check throws its exception once the modal call has returned.
''' </summary>
Friend Class DialogDriver
    Private ReadOnly m_Before As New List(Of Form)
    Private ReadOnly m_Action As Action(Of Form)
    Private WithEvents m_Timer As New Timer()
    Private m_Failure As Exception
    Private m_Ticks As Integer
    Public Seen As Form

    Public Sub New(ByVal action As Action(Of Form))
        m_Action = action
        For Each f As Form In Application.OpenForms
            m_Before.Add(f)
        Next
        m_Timer.Interval = 200
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        m_Ticks += 1
        If m_Ticks > 150 Then m_Timer.Stop()
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso Not m_Before.Contains(f) Then
                m_Timer.Stop()
                Seen = f
                Try
                    m_Action(f)
                Catch ex As Exception
                    m_Failure = ex
                    f.Close()
                End Try
                Return
            End If
        Next
    End Sub

    Public Sub Check()
        m_Timer.Stop()
        If m_Failure IsNot Nothing Then Throw New Exception("answering the dialog failed", m_Failure)
        Assert.True(Seen IsNot Nothing, "no dialog opened")
    End Sub
End Class
