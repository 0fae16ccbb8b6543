' A grid column style that edits cell values with one hidden ComboBox placed over the current
' cell. The combo's items come from a string array or from one column of a DataTable, and outside
' editing the values are painted as plain text. Editing follows the DataGrid column protocol: Edit
' records the combo's text for rollback, positions and loads the combo, and sets m_InEdit. Commit
' or Abort then hides the combo, and only Commit writes the value back to the row. The combo can
' only appear after SetDataGridInColumn has added it to the grid's Controls.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing

Namespace DataGridEx
Public Class DataGridComboBoxColumn
    Inherits DataGridColumnStyle

#Region " Constants and Vars "

    ''' <summary>
    ''' These margins apply to the combo and to the painted text. A yMargin of -1 moves the combo up
    ''' one pixel and, once subtracted from the height, makes it one pixel taller.
    ''' </summary>
    Private Const xMargin As Integer = 0
    Private Const yMargin As Integer = -1
    Private m_Combo As ComboBox = New ComboBox()
    ''' <summary>
    ''' In DropDownList mode, Edit selects this index when the cell text is not among the items; -1
    ''' leaves nothing selected.
    ''' </summary>
    Private m_DefaultSelectIndex As Integer = -1
    ''' <summary>
    ''' Holds the combo text captured at the start of Edit, which RollBack restores when the edit is
    ''' aborted or the write fails.
    ''' </summary>
    Private m_OldVal As String = String.Empty
    ''' <summary>
    ''' Set to True by Edit and back to False by EndEdit; Commit writes nothing while it is False.
    ''' </summary>
    Private m_InEdit As Boolean = False

#End Region

#Region " Constructor(s) "

    ''' <param name="ComboStyle">Default Style= DropDownList</param>
    Public Sub New(Optional ByVal ComboStyle As ComboBoxStyle = ComboBoxStyle.DropDownList, Optional ByVal intDefaultSelectIndex As Integer = -1)
        m_Combo.DropDownStyle = ComboStyle
        m_DefaultSelectIndex = intDefaultSelectIndex
    End Sub

    ''' <summary>
    ''' string[]作为设置DataSource
    ''' </summary>
    Public Sub New(ByVal strDataSource() As String, Optional ByVal ComboStyle As ComboBoxStyle = ComboBoxStyle.DropDownList, Optional ByVal intDefaultSelectIndex As Integer = -1)
        m_DefaultSelectIndex = intDefaultSelectIndex
        With m_Combo
            .Visible = False
            If Not strDataSource Is Nothing Then
                For i As Integer = 0 To strDataSource.Length - 1
                    .Items.Add(strDataSource(i))
                Next
            End If
            .DropDownStyle = ComboStyle
        End With
    End Sub

    ''' <summary>
    ''' datatable作为设置DataSource
    ''' </summary>
    ''' <param name="DisplayMemberIndex">数据表中的数据列索引</param>
    Public Sub New(ByVal tabDataSource As DataTable, ByVal DisplayMemberIndex As Integer, Optional ByVal ComboStyle As ComboBoxStyle = ComboBoxStyle.DropDownList, Optional ByVal intDefaultSelectIndex As Integer = -1)
        m_DefaultSelectIndex = intDefaultSelectIndex
        With m_Combo
            .Visible = False
            If Not tabDataSource Is Nothing Then
                ' Each row's value in the given column becomes one item as text, so a DBNull value
                ' becomes an empty-string item.
                For i As Integer = 0 To tabDataSource.Rows.Count - 1
                    .Items.Add(tabDataSource.Rows(i)(DisplayMemberIndex).ToString)
                Next
            End If
            .DropDownStyle = ComboStyle
        End With
    End Sub

    ''' <summary>
    ''' datatable作为设置DataSource
    ''' </summary>
    ''' <param name="DisplayMember">数据表中的显示列名</param>
    Public Sub New(ByVal tabDataSource As DataTable, ByVal DisplayMember As String, Optional ByVal ComboStyle As ComboBoxStyle = ComboBoxStyle.DropDownList, Optional ByVal intDefaultSelectIndex As Integer = -1)
        m_DefaultSelectIndex = intDefaultSelectIndex
        With m_Combo
            .Visible = False
            If Not tabDataSource Is Nothing Then
                For i As Integer = 0 To tabDataSource.Rows.Count - 1
                    .Items.Add(tabDataSource.Rows(i)(DisplayMember).ToString)
                Next
            End If
            .DropDownStyle = ComboStyle
        End With
    End Sub
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' ComboBox
    ''' </summary>
    Public ReadOnly Property ComboBox() As ComboBox
        Get
            Return m_Combo
        End Get
    End Property

#End Region

#Region " Private Properties "


    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            ' Returns one pixel for solid grid lines and zero otherwise; GetPreferredSize adds
            ' this to the width.
            If Me.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1

            Else
                Return 0

            End If

        End Get

    End Property

#End Region

#Region " Protected Methods "

    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        ' RollBack runs before EndEdit so the combo shows the earlier text again; the row value
        ' itself is never touched here.
        RollBack()
        HideComboBox()
        EndEdit()

    End Sub

    Protected Overloads Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean
        HideComboBox()

        ' A commit with no open edit succeeds without writing anything.
        If Not m_InEdit Then
            Return True

        End If

        Try
            Dim newValue As Object
            ' In DropDownList mode with no selection, the value becomes NullText. The next check
            ' then turns any NullText into DBNull, whether it got there this way or was typed into
            ' an editable combo.
            If m_Combo.DropDownStyle = ComboBoxStyle.DropDownList And m_Combo.SelectedIndex = -1 Then
                newValue = NullText
            Else
                newValue = m_Combo.Text
            End If

            If NullText.Equals(newValue) Then
                newValue = Convert.DBNull

            End If
            ' On a read-only grid the commit still reports success but leaves the row value
            ' unchanged.
            If Not Me.DataGridTableStyle.DataGrid.ReadOnly Then
                Me.SetColumnValueAtRow(DataSource, RowNum, newValue)

            End If

        Catch e As Exception
            ' When the write fails, the combo is rolled back and False is returned. m_InEdit stays
            ' True because EndEdit is skipped.
            RollBack()
            Return False

        End Try

        EndEdit()
        Return True

    End Function 'Commit

    Protected Overrides Sub ConcedeFocus()
        m_Combo.Visible = False

    End Sub

    Protected Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, _
        ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, _
        ByVal CellIsVisible As Boolean)

        Dim r As Rectangle = Bounds

        ' This is taken before the combo is loaded with this cell's text below, so RollBack
        ' restores whatever the combo showed when Edit began.
        m_OldVal = m_Combo.Text

        ' The combo is shown only for a visible, writable cell. Otherwise it is hidden but still
        ' given the cell's original bounds.
        If CellIsVisible AndAlso Not Me.ReadOnly AndAlso Not Me.DataGridTableStyle.ReadOnly Then
            Bounds.Offset(xMargin, yMargin)

            ' Reduce the size of the bounds to take into
            ' account space for the grid lines and the margin
            Bounds.Width = Bounds.Width - xMargin
            ' Example: cell bounds (10, 20, 80, 17) become (10, 19, 80, 18), which covers the grid
            ' line above the cell.
            Bounds.Height = Bounds.Height - yMargin

            m_Combo.Bounds = Bounds
            m_Combo.Visible = True

        Else
            m_Combo.Visible = False
            m_Combo.Bounds = r

        End If

        Dim CurrentText As String

        ' InstantText is not Nothing when editing starts from a keystroke, and in that case it
        ' replaces the stored value.
        If Not InstantText Is Nothing Then
            CurrentText = InstantText

        Else
            CurrentText = Me.GetText(GetColumnValueAtRow(Source, Rownum))

        End If

        If m_Combo.DropDownStyle = ComboBoxStyle.DropDownList Then
            If m_Combo.Items.Contains(CurrentText) Then
                m_Combo.SelectedIndex = m_Combo.Items.IndexOf(CurrentText)
            Else
                ' Math.Min keeps the default index inside the list. With 3 items and a default of
                ' 5 it selects index 2; with no items, Count - 1 is -1, which clears the
                ' selection.
                m_Combo.SelectedIndex = Math.Min(m_Combo.Items.Count - 1, m_DefaultSelectIndex)
            End If

        Else
            m_Combo.Text = CurrentText

        End If

        m_Combo.RightToLeft = Me.DataGridTableStyle.DataGrid.RightToLeft

        m_Combo.Focus()

        ' A stored value is selected entirely so that typing replaces it; typed text keeps the
        ' caret after its last character.
        If InstantText Is Nothing Then
            m_Combo.SelectAll()

        Else
            m_Combo.Select(m_Combo.Text.Length, 0)

        End If

        If m_Combo.Visible = True Then
            ' Repaints the area under the combo using the unadjusted cell bounds.
            Me.DataGridTableStyle.DataGrid.Invalidate(r)

        End If

        m_InEdit = True
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        ' Returns one pixel less than the combo's preferred height, because yMargin is -1.
        Return m_Combo.PreferredHeight + yMargin

    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Debug.WriteLine("GetPreferredHeight()")

        Dim i As Integer = -1
        Dim numLines As Integer = 0
        Dim sText As String

        sText = GetText(Value)

        ' Counts lines as CRLF pairs plus one. For "a" & vbCrLf & "b", the first search finds
        ' index 1 and the second finds -1, giving 2 lines. With a font height of 13 that asks for
        ' 26 pixels, unless the minimum height is larger.
        Do
            i = sText.IndexOf(vbCrLf, i + 1)
            numLines += 1
        Loop While i <> -1
        Return Math.Max(GetMinimumHeight(), numLines * DataGridTableStyle.DataGrid.Font.Height)
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        Dim sz As Size
        sz = Size.Ceiling(g.MeasureString(Me.GetText(Value), DataGridTableStyle.DataGrid.Font))

        ' The width gains the grid line width, and the height loses one pixel through yMargin.
        sz.Width = sz.Width + (xMargin + Me.DataGridTableGridLineWidth)
        sz.Height = sz.Height + yMargin
        Return sz

    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, _
        ByVal Source As CurrencyManager, ByVal RowNum As Integer)

        ' Passes on with left-to-right alignment; the five-argument overload then paints with the
        ' table style's colours.
        Me.Paint(g, Bounds, Source, RowNum, False)

    End Sub 'Paint

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, _
            ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)

        Dim s As String = Me.GetText(GetColumnValueAtRow(Source, RowNum))

        Me.PaintText(g, Bounds, s, AlignToRight)
    End Sub 'Paint

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, _
        ByVal source As CurrencyManager, ByVal RowNum As Integer, ByVal backBrush As Brush, _
        ByVal foreBrush As Brush, ByVal alignToRight As Boolean)

        Dim sText As String = Me.GetText(GetColumnValueAtRow(source, RowNum))

        Me.PaintText(g, bounds, sText, backBrush, foreBrush, alignToRight)
    End Sub

    Protected Overrides Sub SetDataGridInColumn(ByVal value As DataGrid)
        MyBase.SetDataGridInColumn(value)

        ' The combo can belong to only one grid's Controls at a time, so it is removed from the
        ' previous grid before being added to the new one. Passing Nothing only detaches it.
        If m_Combo.Parent IsNot value AndAlso m_Combo.Parent IsNot Nothing Then

            ' Remove the ComboBox from the old DataGrid.Controls collection.
            m_Combo.Parent.Controls.Remove(m_Combo)

        End If

        If value IsNot Nothing Then

            ' hide the ComboBox
            m_Combo.Visible = False

            ' Add the ComboBox to the new DataGrid.Controls collection.
            value.Controls.Add(m_Combo)

        End If


    End Sub

    Protected Overloads Overrides Sub UpdateUI(ByVal Source As CurrencyManager, _
        ByVal RowNum As Integer, ByVal InstantText As String)

        Dim CurrentText As String = InstantText
        If Not InstantText Is Nothing Then
            CurrentText = InstantText

        Else
            CurrentText = GetText(Me.GetColumnValueAtRow(Source, RowNum))

        End If

        If m_Combo.DropDownStyle = ComboBoxStyle.DropDownList Then
            If m_Combo.Items.Contains(CurrentText) Then
                m_Combo.SelectedIndex = m_Combo.Items.IndexOf(CurrentText)

            Else
                ' Unlike Edit, an unmatched value here clears the selection instead of falling
                ' back to the default index.
                m_Combo.SelectedIndex = -1

            End If


        Else
            m_Combo.Text = CurrentText
        End If

    End Sub
#End Region

#Region " Private Methods "

    Private Sub EndEdit()
        m_InEdit = False
        ' Invalidate repaints the column so the committed or restored value is drawn as text
        ' again.
        Me.Invalidate()

    End Sub

    Private Function GetText(ByVal Value As Object) As String
        ' DBNull shows as NullText, Nothing as an empty string, and anything else through
        ' ToString; Commit maps NullText back to DBNull.
        If Value Is Convert.DBNull Then
            Return NullText

        ElseIf Value IsNot Nothing Then
            Return Value.ToString()

        Else
            Return String.Empty

        End If
    End Function

    Private Sub HideComboBox()
        ' Focus goes back to the grid first so it does not stay on a control that is about to be
        ' hidden.
        If m_Combo.Focused Then
            Me.DataGridTableStyle.DataGrid.Focus()

        End If

        m_Combo.Visible = False

    End Sub

    Private Sub RollBack()
        If m_Combo.DropDownStyle = ComboBoxStyle.DropDownList Then
            ' Follows the same rule as UpdateUI: an old value that is missing from the list clears
            ' the selection.
            If m_Combo.Items.Contains(m_OldVal) Then
                m_Combo.SelectedIndex = m_Combo.Items.IndexOf(m_OldVal)
            Else
                m_Combo.SelectedIndex = -1
            End If
        Else
            m_Combo.Text = m_OldVal
        End If
    End Sub

    Private Overloads Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, _
            ByVal Text As String, ByVal AlignToRight As Boolean)

        ' These brushes are made from the table style's colours for this one call and are disposed
        ' after drawing.
        Dim backBrush As Brush = New SolidBrush(Me.DataGridTableStyle.BackColor)
        Dim foreBrush As Brush = New SolidBrush(Me.DataGridTableStyle.ForeColor)

        Me.PaintText(g, Bounds, Text, backBrush, foreBrush, AlignToRight)
        backBrush.Dispose()
        foreBrush.Dispose()
    End Sub
    Private Overloads Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, _
            ByVal Text As String, ByVal BackBrush As Brush, _
            ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)

        Dim textRect As Rectangle = TextBounds
        Dim textLayout As RectangleF = CType(textRect, RectangleF)
        ' The text is laid out 2 pixels below the top of the cell, while the background fill uses
        ' the unshifted rectangle.
        textLayout.Y = textLayout.Y + 2


        Dim format As StringFormat = New StringFormat()

        If AlignToRight Then
            ' Right-to-left is set first and NoWrap is ORed in afterwards, so both flags are kept;
            ' NoWrap keeps long text on one line.
            format.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If
        Select Case Me.Alignment
            Case HorizontalAlignment.Left
                format.Alignment = StringAlignment.Near
                Exit Select
            Case HorizontalAlignment.Center
                format.Alignment = StringAlignment.Center
                Exit Select
            Case HorizontalAlignment.Right
                format.Alignment = StringAlignment.Far
                Exit Select
        End Select
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap

        g.FillRectangle(BackBrush, textRect)

        ' Shift the rectangle up to account for the grid lines
        textRect.Offset(0, yMargin)
        textRect.Height = textRect.Height - yMargin

        g.DrawString(Text, Me.DataGridTableStyle.DataGrid.Font, ForeBrush, _
            textLayout, format)

        format.Dispose()
    End Sub
#End Region

End Class
End Namespace 'LordeVia.DataGridEx
