Imports System.Drawing.Printing

' Forms under Xvfb share one display and Application.OpenForms: this project's tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers for the dialog tests: controls found by their designer names, the text of a message
''' box, the sample report in its preview, and the preview's added toolbar buttons pressed.
''' </summary>
Friend Module DialogTestHelpers
    Friend Function Ctl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Dim found As Control() = parent.Controls.Find(name, True)
        Assert.True(found.Length > 0, "no control " & name)
        Return CType(found(0), T)
    End Function

    ''' <summary>
    ''' Clicks a button, then lets the message loop run as it does between two clicks.
    ''' </summary>
    Friend Sub Click(ByVal parent As Control, ByVal name As String)
        Ctl(Of Button)(parent, name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The message of a box that MessageBox.Show opened (Mono keeps it in the box's form).
    ''' </summary>
    Friend Function MessageText(ByVal box As Form) As String
        Dim field As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Return If(field Is Nothing, box.Text, CStr(field.GetValue(box)))
    End Function

    ''' <summary>
    ''' Runs click, answering the message box that it opens: its text is added to texts.
    ''' </summary>
    Friend Sub Answered(ByVal texts As List(Of String), ByVal click As Action)
        Dim box As New Answer(Sub(m)
                                  texts.Add(MessageText(m))
                                  m.Close()
                              End Sub)
        click()
        box.Check()
    End Sub

    ''' <summary>
    ''' Lets the message loop run until cond holds, at most the seconds given.
    ''' </summary>
    Friend Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until cond() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return cond()
    End Function

    ''' <summary>
    ''' Opens a CheckCombo's drop-down through its ▼ button and ticks the nodes named.
    ''' </summary>
    Friend Sub Pick(ByVal combo As KHCSharpLibrary.Combos.CheckCombo, ByVal ParamArray names As String())
        Dim tree As TreeView = combo.TreeDropDown
        combo.Controls.OfType(Of Button)().Single().PerformClick()
        Application.DoEvents()
        For Each name As String In names
            tree.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = name).Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Answers the FontDialog that opens next (Mono's: size and style lists, then OK).
    ''' </summary>
    Friend Function FontAnswer(ByVal size As String, Optional ByVal style As String = "Regular") As Answer
        Return New Answer(Sub(fd)
                              Dim lists As List(Of ListBox) = fd.Controls.OfType(Of ListBox)().ToList()
                              lists(0).SelectedIndex = lists(0).FindStringExact(size)
                              lists(1).SelectedIndex = lists(1).FindStringExact(style)
                              fd.Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
                          End Sub)
    End Function

    ''' <summary>
    ''' A cell of a grid, by the MappingName of its column, read or written through the grid.
    ''' </summary>
    Friend Property Cell(ByVal grid As DataGrid, ByVal row As Integer, ByVal column As String) As Object
        Get
            Return grid(row, ColumnOf(grid, column))
        End Get
        Set(ByVal value As Object)
            ' A cell being edited would have its editor's old text written back when left: the
            ' editor is moved off it first, as a click on the next cell does.
            Dim col As Integer = ColumnOf(grid, column)
            If grid.CurrentCell.Equals(New DataGridCell(row, col)) Then grid.CurrentCell = New DataGridCell(row, If(col = 0, 1, 0))
            grid(row, col) = value
        End Set
    End Property

    ''' <summary>
    ''' Clicks a cell of a grid as the mouse does: a press and a release at its middle.
    ''' </summary>
    Friend Sub ClickCell(ByVal grid As DataGrid, ByVal row As Integer, ByVal column As String)
        Dim bounds As Rectangle = grid.GetCellBounds(row, ColumnOf(grid, column))
        Dim press As New MouseEventArgs(MouseButtons.Left, 1, bounds.X + bounds.Width \ 2, bounds.Y + bounds.Height \ 2, 0)
        For Each name As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, New Object() {press})
        Next
        Application.DoEvents()
    End Sub

    Private Function ColumnOf(ByVal grid As DataGrid, ByVal column As String) As Integer
        Return grid.TableStyles(0).GridColumnStyles.IndexOf(grid.TableStyles(0).GridColumnStyles(column))
    End Function

    ''' <summary>
    ''' A column of a grid, top to bottom, as text.
    ''' </summary>
    Friend Function Column(ByVal grid As DataGrid, ByVal name As String) As String()
        Dim rows As Integer = CType(grid.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager).Count
        Return Enumerable.Range(0, rows).Select(Function(r) Convert.ToString(Cell(grid, r, name))).ToArray()
    End Function

    ''' <summary>
    ''' Meals of a week, 24 rows: 部门, 姓名 (String), 份数 (Int32), 金额 (Decimal), 日期 (DateTime),
    ''' 备注 (String, empty in four rows of five).
    ''' </summary>
    Friend Function MealTable() As DataTable
        Dim t As New DataTable("Meals")
        t.Columns.Add("部门", GetType(String))
        t.Columns.Add("姓名", GetType(String))
        t.Columns.Add("份数", GetType(Integer))
        t.Columns.Add("金额", GetType(Decimal))
        t.Columns.Add("日期", GetType(Date))
        t.Columns.Add("备注", GetType(String))
        Dim depts As String() = {"销售部", "财务部", "后勤部"}
        For i As Integer = 0 To 23
            t.Rows.Add(depts(i Mod 3), "员工" & i, 1 + i Mod 2, 10D + i, New Date(2026, 12, 14).AddDays(i Mod 4), If(i Mod 5 = 0, "加餐", Nothing))
        Next
        Return t
    End Function

    Friend Function NewReport(Optional ByVal table As DataTable = Nothing) As ReportDocument
        Dim rd As New ReportDocument(If(table, MealTable()))
        rd.ReportName = "用餐记录"
        rd.PageTitle = "本周用餐"
        rd.PaperCols = 1
        rd.GridPrintFields = "部门,姓名,份数,金额,日期"
        rd.GridSelectStyle = "部门=部门,姓名=姓名,份数=份数,金额=金额,金额.Dec=2,日期=日期"
        Return rd
    End Function
End Module

''' <summary>
''' The report in its preview: PrintPreview runs, the steps act on the open preview, then it is
''' closed. Prints counts the layouts the preview has drawn.
''' </summary>
Friend Class Preview
    Public ReadOnly Report As ReportDocument
    Public Prints As Integer
    Public Form As Form

    Public Sub New(ByVal rd As ReportDocument)
        Report = rd
        AddHandler rd.BeginPrint, Sub() Prints += 1
    End Sub

    Public Sub Run(ByVal steps As Action)
        Dim opened As New Answer(Sub(f)
                                     Form = f
                                     Assert.True(WaitFor(Function() Prints > 0), "the preview drew nothing")
                                     steps()
                                     f.Close()
                                 End Sub)
        Report.PrintPreview()
        opened.Check()
    End Sub

    ''' <summary>
    ''' The pages the preview shows now (Mono's PrintPreviewControl keeps them in page_infos).
    ''' </summary>
    Public Function Pages() As PreviewPageInfo()
        Dim control As PrintPreviewControl = CType(Form, PrintPreviewDialog).PrintPreviewControl
        Return CType(GetType(PrintPreviewControl).GetField("page_infos", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(control), PreviewPageInfo())
    End Function

    ''' <summary>
    ''' Presses the toolbar button whose ToolTipText is tip, as the toolbar raises a click
    ''' (ToolBar.OnButtonClick), so PrintPreviewDialogEx hands it to ReportDocument; dialog answers
    ''' the dialog that opens. Returns whether the preview was drawn anew within the seconds given.
    ''' </summary>
    Public Function Press(ByVal tip As String, ByVal dialog As Action(Of Form), Optional ByVal seconds As Integer = 10) As Boolean
        Dim before As Integer = Prints
        Dim opened As New Answer(dialog)
        PressButton(Form, tip)
        opened.Check()
        Return WaitFor(Function() Prints > before, seconds)
    End Function
End Class

''' <summary>
''' Answers the next form that opens: a timer on this thread, run by that form's modal loop, hands
''' the newest new form, visible on two ticks running, to the action. A failing action, or a modal
''' form left open by it, closes the forms it opened; Check rethrows.
''' </summary>
Friend Class Answer
    Private ReadOnly m_Before As New List(Of Form)
    Private ReadOnly m_Action As Action(Of Form)
    Private WithEvents m_Timer As New Timer()
    Private m_Failure As Exception
    Private m_Ticks As Integer
    Private m_Candidate As Form
    Public Seen As Form

    Public Sub New(ByVal action As Action(Of Form))
        m_Action = action
        For Each f As Form In Application.OpenForms
            m_Before.Add(f)
        Next
        m_Timer.Interval = 150
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        m_Ticks += 1
        If m_Ticks > 200 Then m_Timer.Stop()
        ' The newest form first: a message box that a form's Load shows comes after that form.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Reverse()
            If f.Visible AndAlso Not m_Before.Contains(f) Then
                ' After a failure the forms still open are closed, one a tick, so the modal calls return.
                If m_Failure IsNot Nothing Then
                    f.Close()
                    Return
                End If
                ' A form whose Load lets a tick run (Visible, DoEvents) is answered one tick later.
                If f IsNot m_Candidate Then
                    m_Candidate = f
                    Return
                End If
                m_Timer.Stop()
                Seen = f
                Try
                    m_Action(f)
                    If f.Visible AndAlso f.Modal AndAlso f.DialogResult = DialogResult.None Then Throw New Exception("it stayed open")
                Catch ex As Exception
                    m_Failure = ex
                    f.Close()
                    m_Timer.Start()
                End Try
                Return
            End If
        Next
    End Sub

    Public Sub Check()
        m_Timer.Stop()
        If m_Failure IsNot Nothing Then Throw New Exception("answering " & If(Seen Is Nothing, "", Seen.Text) & " failed", m_Failure)
        Assert.True(Seen IsNot Nothing, "no form opened")
    End Sub
End Class
