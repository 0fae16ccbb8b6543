''' <summary>
''' The column styles of LordeVia.DataGridEx in a grid on a form, as FrmReportField uses them.
''' </summary>
Public Class ColumnStyleTests
    ''' <summary>
    ''' Each of the three rows gets a Name from n0 to n2, the first combo item as its Align value
    ''' and False in the Boolean Pin column. The table is named "T" so that ShowGrid's table style
    ''' can map to it.
    ''' </summary>
    Private Shared Function NewTable() As DataTable
        Dim t As New DataTable("T")
        t.Columns.Add("Name")
        t.Columns.Add("Align")
        t.Columns.Add("Pin", GetType(Boolean))
        For i As Integer = 0 To 2
            t.Rows.Add("n" & i, "左对齐", False)
        Next
        Return t
    End Function

    ''' <summary>A DataGridEx on a shown form, bound to t through a table style with these columns.</summary>
    Private Shared Function ShowGrid(ByVal t As DataTable, ByVal ParamArray columns As DataGridColumnStyle()) As DataGridEx.DataGridEx
        Dim grid As New DataGridEx.DataGridEx()
        grid.Dock = DockStyle.Fill
        Dim style As New DataGridTableStyle()
        ' The grid uses a table style only when its MappingName matches the bound table's name. If
        ' it did not match, the grid would generate default columns and the column styles passed
        ' in would never be used.
        style.MappingName = t.TableName
        For Each c As DataGridColumnStyle In columns
            style.GridColumnStyles.Add(c)
        Next
        grid.TableStyles.Add(style)
        grid.DataSource = t
        ' The grid is put on a form of 400 by 300 that is shown on screen. This lets the tests
        ' read the real cell bounds, see whether edit controls are visible and capture painted
        ' pixels.
        ShowInForm(grid, 400, 300)
        Return grid
    End Function

    ''' <summary>
    ''' This plain text column is 80 wide. The tests put it first, so the column under test sits at
    ''' index 1.
    ''' </summary>
    Private Shared Function TextColumn(ByVal name As String) As DataGridTextBoxColumnEx
        Dim c As New DataGridTextBoxColumnEx()
        c.MappingName = name
        c.Width = 80
        Return c
    End Function

    <Fact>
    Public Sub Combo_column_offers_its_list_over_the_cell_and_writes_the_chosen_value()
        Dim t As DataTable = NewTable()
        Dim combo As New DataGridComboBoxColumn(New String() {"左对齐", "居中", "右对齐"})
        combo.MappingName = "Align"
        combo.Width = 100
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, TextColumn("Name"), combo)
        Try
            ' Making row 1, column 1 the current cell begins an edit in the combo column. DoEvents
            ' lets the queued messages run before the combo's placement is checked.
            grid.CurrentCell = New DataGridCell(1, 1)
            Application.DoEvents()
            Assert.True(combo.ComboBox.Visible)
            Assert.Same(grid, combo.ComboBox.Parent)
            ' The combo is a child of the grid itself, so its Left is in grid coordinates and can
            ' be compared with GetCellBounds directly.
            Assert.Equal(grid.GetCellBounds(1, 1).Left, combo.ComboBox.Left)
            Assert.Equal(3, combo.ComboBox.Items.Count)
            ' The combo opens showing the value stored in row 1, which NewTable set to the first
            ' item.
            Assert.Equal("左对齐", combo.ComboBox.Text)

            combo.ComboBox.SelectedIndex = 2
            ' Moving to row 2, column 0 ends the combo edit. This is what writes item 2 into row 1
            ' and hides the combo.
            grid.CurrentCell = New DataGridCell(2, 0)
            Application.DoEvents()
            Assert.Equal("右对齐", t.Rows(1)("Align"))
            Assert.False(combo.ComboBox.Visible)
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Combo_column_shows_its_default_item_for_a_value_not_in_the_list()
        Dim t As DataTable = NewTable()
        ' Row 0 now holds a value that is not one of the three items.
        t.Rows(0)("Align") = "??"
        ' A default index past the end selects the last item.
        Dim combo As New DataGridComboBoxColumn(New String() {"左对齐", "居中", "右对齐"}, ComboBoxStyle.DropDownList, 5)
        combo.MappingName = "Align"
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, combo)
        Try
            grid.CurrentCell = New DataGridCell(0, 0)
            Application.DoEvents()
            ' With three items the last index is 2, so a default of 5 is expected to land on index
            ' 2.
            Assert.Equal(2, combo.ComboBox.SelectedIndex)
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Combo_column_preferred_height_counts_the_lines_of_the_text()
        Dim t As DataTable = NewTable()
        Dim combo As New DataGridComboBoxColumn()
        combo.MappingName = "Align"
        ' NullText is cleared so that an empty cell is measured as no text.
        combo.NullText = ""
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, combo)
        Try
            Using g As Graphics = grid.CreateGraphics()
                ' The minimum height is read first and serves as the expected value for short
                ' text.
                Dim minimum As Integer = CInt(CallProtected(combo, GetType(DataGridComboBoxColumn), "GetMinimumHeight"))
                ' An empty (DBNull) cell and one line need no more than the combo itself.
                Assert.Equal(minimum, CallProtected(combo, GetType(DataGridComboBoxColumn), "GetPreferredHeight", g, DBNull.Value))
                Assert.Equal(minimum, CallProtected(combo, GetType(DataGridComboBoxColumn), "GetPreferredHeight", g, "a"))
                Dim lines As String = String.Join(vbCrLf, New String() {"a", "b", "c", "d"})
                ' Four lines joined by CR LF are expected to give exactly four times the grid
                ' font's height. So from several lines on, the height follows the line count
                ' rather than the minimum.
                Assert.Equal(4 * grid.Font.Height, CallProtected(combo, GetType(DataGridComboBoxColumn), "GetPreferredHeight", g, lines))
            End Using
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Text_box_with_button_raises_Button_Click_for_the_edited_row()
        Dim t As DataTable = NewTable()
        Dim col As New DataGridTextBoxButtonColumn()
        col.MappingName = "Name"
        col.Width = 100
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, col)
        ' These start values can't come from the event, so a Button_Click that never fires fails
        ' the asserts.
        Dim clickedRow As Integer = -1
        Dim clickedField As String = Nothing
        ' Besides sender and e, the handler receives the row number and the field name of the
        ' edited cell.
        AddHandler col.Button_Click, Sub(sender As Object, e As EventArgs, row As Integer, field As String)
                                         clickedRow = row
                                         clickedField = field
                                     End Sub
        Try
            grid.CurrentCell = New DataGridCell(2, 0)
            Application.DoEvents()
            ' The button is found among the grid's child controls, not inside the column style.
            Dim button As Button = CType(FindControl(grid, Function(c) TypeOf c Is Button), Button)
            Dim cell As Rectangle = grid.GetCellBounds(2, 0)
            Assert.True(button.Visible)
            ' The button is 28 pixels wide, flush with the cell's right edge and as tall as the
            ' cell. For a cell running from x=0 to x=100 it spans x=72 to 100.
            Assert.Equal(New Rectangle(cell.Right - 28, cell.Top, 28, cell.Height), button.Bounds)
            button.PerformClick()
            ' Row 2 is the row being edited, and "Name" is the column's MappingName.
            Assert.Equal(2, clickedRow)
            Assert.Equal("Name", clickedField)
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Text_box_with_button_reports_text_it_cannot_store()
        Dim t As DataTable = NewTable()
        ' Only row 0 gets a Count value, so rows 1 and 2 stay DBNull.
        t.Columns.Add("Count", GetType(Integer))
        t.Rows(0)("Count") = 5
        Dim col As New DataGridTextBoxButtonColumn()
        col.MappingName = "Count"
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, col)
        Try
            grid.CurrentCell = New DataGridCell(0, 0)
            Application.DoEvents()
            ' This text cannot be converted to the Integer column's type.
            col.TextBox.Text = "五份"
            ' The CurrencyManager comes from the grid's own BindingContext, so Commit sees the
            ' same list and position the grid uses.
            Dim cm As CurrencyManager = CType(grid.BindingContext(t), CurrencyManager)
            Assert.False(CBool(CallProtected(col, GetType(DataGridTextBoxButtonColumn), "Commit", cm, 0)))
            ' Commit returns False and row 0 keeps its old value of 5.
            Assert.Equal(5, t.Rows(0)("Count"))
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Bool_and_text_Ex_columns_paint_through_CellPaint()
        Dim t As DataTable = NewTable()
        ' Only row 1 is True, so rows 0 and 1 exercise the two branches of the bool column's
        ' painting.
        t.Rows(1)("Pin") = True
        Dim boolCol As New DataGridBoolColumnEx(Color.Yellow)
        boolCol.MappingName = "Pin"
        Dim textCol As DataGridTextBoxColumnEx = TextColumn("Name")
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, textCol, boolCol)
        Try
            Dim cm As CurrencyManager = CType(grid.BindingContext(t), CurrencyManager)
            Using bmp As New Bitmap(60, 20), g As Graphics = Graphics.FromImage(bmp)
                ' Both columns are called through the IDataGridColumnConstraintEx interface, which
                ' is how CellPaint is reached.
                Dim painter As IDataGridColumnConstraintEx = boolCol
                painter.CellPaint(g, New Rectangle(0, 0, 60, 20), cm, 1, Brushes.White, Brushes.Black, False)
                ' A True cell is filled with the colour given to the constructor. A False cell,
                ' painted next, shows the back brush (white).
                Assert.Equal(Color.Yellow.ToArgb(), bmp.GetPixel(2, 2).ToArgb())
                painter.CellPaint(g, New Rectangle(0, 0, 60, 20), cm, 0, Brushes.White, Brushes.Black, False)
                Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(2, 2).ToArgb())

                painter = textCol
                ' Row 0's text, drawn with the black fore brush, should leave dark pixels in the
                ' bitmap.
                painter.CellPaint(g, New Rectangle(0, 0, 60, 20), cm, 0, Brushes.White, Brushes.Black, False)
                Assert.True(CountDark(bmp) > 0, "the text column painted no text")
            End Using
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    ''' <summary>
    ''' A pixel counts as dark when its brightness is under 0.5. Yellow's brightness is (1 + 0) / 2
    ''' = 0.5 exactly, so yellow left over from the bool column's paint is never counted.
    ''' </summary>
    Private Shared Function CountDark(ByVal bmp As Bitmap) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).GetBrightness() < 0.5 Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>
    ''' The column is bound to the Boolean Pin column and is 40 wide.
    ''' </summary>
    Private Shared Function PinColumn() As DataGridPushPinColumn
        Dim pin As New DataGridPushPinColumn()
        pin.MappingName = "Pin"
        pin.Width = 40
        Return pin
    End Function

    <Fact>
    Public Sub Push_pin_column_toggles_a_row_with_a_click_and_commits_it()
        Dim t As DataTable = NewTable()
        Dim pin As DataGridPushPinColumn = PinColumn()
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, TextColumn("Name"), pin)
        Try
            grid.CurrentCell = New DataGridCell(1, 1)
            ' Refresh forces a paint, because the overlay is laid over the edited cell during
            ' painting. Without an edit, the last test shows no overlay.
            grid.Refresh()
            Application.DoEvents()
            Dim overlay As PushPinControl = CType(FindControl(grid, Function(c) TypeOf c Is PushPinControl), PushPinControl)
            ' The overlay covers exactly the bounds of the edited cell and starts from row 1's
            ' stored False.
            Assert.Equal(grid.GetCellBounds(1, 1), overlay.Bounds)
            Assert.False(overlay.Value)

            ' OnClick is protected on Control, so it is invoked through that type to stand for a
            ' user's click.
            CallProtected(overlay, GetType(Control), "OnClick", EventArgs.Empty)
            Application.DoEvents()
            Assert.Equal(True, t.Rows(1)("Pin"))
            ' Committing the toggle disposes the overlay and takes it off the grid, while row 0
            ' keeps its False.
            Assert.True(overlay.IsDisposed)
            Assert.Null(FindControl(grid, Function(c) TypeOf c Is PushPinControl))
            Assert.Equal(False, t.Rows(0)("Pin"))
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Push_pin_column_frees_its_lock_after_repainting_the_edited_row()
        Dim t As DataTable = NewTable()
        Dim pin As DataGridPushPinColumn = PinColumn()
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, TextColumn("Name"), pin)
        ' The column's private Mutex is read by reflection so that its state can be probed.
        Dim lock As Threading.Mutex = CType(GetType(DataGridPushPinColumn).GetField("objCtlMutex", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(pin), Threading.Mutex)
        ' Whether another thread can take the lock at once.
        Dim free As Func(Of Boolean) = Function()
                                           Dim taken As Boolean
                                           Dim other As New Threading.Thread(Sub()
                                                                                 taken = lock.WaitOne(0)
                                                                                 If taken Then lock.ReleaseMutex()
                                                                             End Sub)
                                           other.Start()
                                           other.Join()
                                           Return taken
                                       End Function
        Try
            grid.CurrentCell = New DataGridCell(1, 1)
            grid.Refresh()
            Application.DoEvents()
            Assert.NotNull(FindControl(grid, Function(c) TypeOf c Is PushPinControl))
            ' A second repaint with the overlay already in place must still release the lock.
            grid.Refresh()
            Assert.True(free(), "the grid's repaint kept the lock")
            Dim cm As CurrencyManager = CType(grid.BindingContext(t), CurrencyManager)
            Using g As Graphics = grid.CreateGraphics()
                ' Both Paint overloads, with four and with five arguments, are called directly on
                ' the edited row and must each leave the lock free.
                CallProtected(pin, GetType(DataGridPushPinColumn), "Paint", g, grid.GetCellBounds(1, 1), cm, 1)
                Assert.True(free(), "Paint(g, bounds, source, row) kept the lock")
                CallProtected(pin, GetType(DataGridPushPinColumn), "Paint", g, grid.GetCellBounds(1, 1), cm, 1, False)
                Assert.True(free(), "Paint(g, bounds, source, row, alignToRight) kept the lock")
            End Using
        Finally
            grid.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Push_pin_column_lays_no_control_before_an_edit_and_reports_its_commits()
        Dim t As DataTable = NewTable()
        Dim pin As DataGridPushPinColumn = PinColumn()
        Dim grid As DataGridEx.DataGridEx = ShowGrid(t, TextColumn("Name"), pin)
        Try
            ' Painting row 0 with no edit open lays no control over it.
            grid.Refresh()
            Application.DoEvents()
            Assert.Null(FindControl(grid, Function(c) TypeOf c Is PushPinControl))

            Dim cm As CurrencyManager = CType(grid.BindingContext(t), CurrencyManager)
            ' CommitEdit stores True into row 0 and reports success.
            Assert.True(pin.CommitEdit(cm, 0, True))
            Assert.Equal(True, t.Rows(0)("Pin"))
            ' Once the column is read-only, a commit to row 2 returns False and the stored False
            ' remains.
            t.Columns("Pin").ReadOnly = True
            Assert.False(pin.CommitEdit(cm, 2, True))
            Assert.Equal(False, t.Rows(2)("Pin"))
        Finally
            grid.FindForm().Close()
        End Try
    End Sub
End Class
