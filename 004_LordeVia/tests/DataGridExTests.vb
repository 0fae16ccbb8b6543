''' <summary>
''' DataGridEx set up as FrmReportField's designer code sets it: row numbers, Enter to the next cell.
''' </summary>
Public Class DataGridExTests
    ''' <summary>
    ''' The grid holds five rows by three text columns A, B and C, with values a0 to c4. Each column
    ''' is 60 wide.
    ''' </summary>
    Private Shared Function ShowGrid(ByVal showRowNumber As Boolean) As DataGridEx.DataGridEx
        Dim t As New DataTable("T")
        For Each name As String In New String() {"A", "B", "C"}
            t.Columns.Add(name)
        Next
        For i As Integer = 0 To 4
            t.Rows.Add("a" & i, "b" & i, "c" & i)
        Next
        Dim grid As New DataGridEx.DataGridEx()
        grid.Dock = DockStyle.Fill
        grid.CaptionVisible = False
        grid.EnterKeyMode = EnterMode.MoveEnter
        grid.SelectionMode = GridSelection.CellSelect
        grid.ShowRowNumber = showRowNumber
        grid.RowsInCaption = 1
        grid.PageSettings = Nothing
        grid.RedFontFieldNames = Nothing
        grid.RedFontRowCondition = Nothing
        Dim style As New DataGridTableStyle()
        style.MappingName = "T"
        For Each name As String In New String() {"A", "B", "C"}
            Dim c As New DataGridTextBoxColumnEx()
            c.MappingName = name
            c.Width = 60
            style.GridColumnStyles.Add(c)
        Next
        grid.TableStyles.Add(style)
        grid.DataSource = t
        ShowInForm(grid, 400, 300)
        Return grid
    End Function

    ''' <summary>The dark and light pixels of a row's header, row by row.</summary>
    Private Shared Function HeaderPattern(ByVal grid As DataGridEx.DataGridEx, ByVal row As Integer) As String
        ' The row header is the strip RowHeaderWidth wide to the left of column 0. It is scanned 2
        ' to 3 pixels in from each edge to skip the borders. For example, with cell.Left 50 and
        ' RowHeaderWidth 35, x runs from 17 to 47.
        Dim cell As Rectangle = grid.GetCellBounds(row, 0)
        Dim pattern As New System.Text.StringBuilder()
        Using bmp As New Bitmap(grid.Width, grid.Height)
            ' The grid is rendered into a bitmap the size of the grid, so cell coordinates can be
            ' used as pixel coordinates.
            grid.DrawToBitmap(bmp, New Rectangle(0, 0, grid.Width, grid.Height))
            For y As Integer = cell.Top + 2 To cell.Bottom - 3
                For x As Integer = cell.Left - grid.RowHeaderWidth + 2 To cell.Left - 3
                    ' Pixels darker than 0.4 brightness become "#" and the rest become ".", giving
                    ' one text line per pixel row.
                    pattern.Append(If(bmp.GetPixel(x, y).GetBrightness() < 0.4, "#", "."))
                Next
                pattern.AppendLine()
            Next
        End Using
        Return pattern.ToString()
    End Function

    <Fact>
    Public Sub Row_numbers_are_painted_in_the_row_headers_and_follow_their_rows()
        Dim numbered As DataGridEx.DataGridEx = ShowGrid(True)
        Dim plain As DataGridEx.DataGridEx = ShowGrid(False)
        Try
            ' Index 3 is the fourth row. Its header has dark pixels only when ShowRowNumber is on.
            Dim row4 As String = HeaderPattern(numbered, 3)
            Assert.Contains("#", row4)
            Assert.DoesNotContain("#", HeaderPattern(plain, 3))
            ' Rows 3 and 2 give different patterns, so each header shows its own number rather
            ' than a shared mark.
            Assert.NotEqual(row4, HeaderPattern(numbered, 2))

            ' A short grid scrolls to its current row; row 4 keeps its number.
            Dim top As Integer = numbered.GetCellBounds(3, 0).Top
            ' At 70 pixels high not all five rows fit, so making row 4 current scrolls the grid.
            numbered.FindForm().ClientSize = New Size(400, 70)
            numbered.CurrentCell = New DataGridCell(4, 0)
            Application.DoEvents()
            Assert.NotEqual(top, numbered.GetCellBounds(3, 0).Top)
            ' After scrolling, row 3 is at a new position but its header pattern is unchanged, so
            ' the number follows the row and not the screen position.
            Assert.Equal(row4, HeaderPattern(numbered, 3))
        Finally
            numbered.FindForm().Close()
            plain.FindForm().Close()
        End Try
    End Sub

    Private Shared Sub PressEnter(ByVal editBox As Control)
        ' &H100 is the key-down message with Enter as the key. It is passed through
        ' PreProcessMessage, the path a key takes before the control handles it.
        Dim msg As Message = Message.Create(editBox.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
        editBox.PreProcessMessage(msg)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Enter_in_a_cell_moves_to_the_next_cell_and_keeps_what_was_typed()
        Dim grid As DataGridEx.DataGridEx = ShowGrid(True)
        Dim t As DataTable = CType(grid.DataSource, DataTable)
        Try
            grid.CurrentCell = New DataGridCell(1, 1)
            Application.DoEvents()
            Dim box As TextBox = CType(grid.TableStyles(0).GridColumnStyles(1), DataGridTextBoxColumn).TextBox
            ' The text is typed into the edit box of column B in row 1.
            box.Text = "typed"
            PressEnter(box)
            ' Enter moves to the next column in the same row and commits what was typed into the
            ' table.
            Assert.Equal(New DataGridCell(1, 2), grid.CurrentCell)
            Assert.Equal("typed", t.Rows(1)("B"))
            Assert.False(grid.IsSelected(1))

            ' From the last column, Enter goes on to the first cell of the next row.
            PressEnter(CType(grid.TableStyles(0).GridColumnStyles(2), DataGridTextBoxColumn).TextBox)
            Assert.Equal(New DataGridCell(2, 0), grid.CurrentCell)
        Finally
            grid.FindForm().Close()
        End Try
    End Sub
End Class
