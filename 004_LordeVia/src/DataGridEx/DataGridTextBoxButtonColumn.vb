' While a cell is being edited, a text-box column shows a small "…" button at the cell's right
' edge. Clicking it raises Button_Click with the edited row index and the column's MappingName.
' The button is created on the first Edit, added to the grid's controls and reused by later edits.
' Commit and ConcedeFocus hide it.
Imports System.Windows.Forms, System.Drawing, System.ComponentModel

Namespace DataGridEx
    Public Class DataGridTextBoxButtonColumn
        Inherits System.Windows.Forms.DataGridTextBoxColumn

        ''' <summary>
        ''' RowIndex is the row passed to the most recent Edit, not necessarily the grid's current
        ''' row.
        ''' </summary>
        Public Event Button_Click(ByVal sender As Object, ByVal e As System.EventArgs, ByVal RowIndex As Integer, ByVal MappingName As String)
        Private m_Button As Button
        Private intRowIndex As Integer

        Private Sub m_Button_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs)
            RaiseEvent Button_Click(sender, e, intRowIndex, Me.MappingName)
        End Sub

        Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, _
                ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, _
                ByVal [readOnly] As Boolean, ByVal instantText As String, _
                ByVal cellIsVisible As Boolean)

            MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)

            If m_Button Is Nothing Then
                m_Button = New Button
                m_Button.Text = "…"
                m_Button.Visible = False
                m_Button.FlatStyle = FlatStyle.System
                m_Button.BackColor = Control.DefaultBackColor
                m_Button.TextAlign = ContentAlignment.MiddleCenter
                Me.DataGridTableStyle.DataGrid.Controls.Add(m_Button)
                AddHandler m_Button.Click, AddressOf m_Button_Click
            End If

            ' The width is capped at 28 pixels and right-aligned: a cell 100 wide gets a 28-wide
            ' button at bounds.Left + 72, while a cell 20 wide is covered entirely.
            If bounds.Width > 28 Then
                m_Button.Width = 28
            Else
                m_Button.Width = bounds.Width
            End If
            intRowIndex = rowNum
            m_Button.Height = bounds.Height
            m_Button.Top = bounds.Top
            m_Button.Left = bounds.Left + (bounds.Width - m_Button.Width)
            ' Only the grid's ReadOnly is checked here; the column's own readOnly argument does
            ' not hide the button.
            If cellIsVisible AndAlso Not Me.DataGridTableStyle.DataGrid.ReadOnly Then
                m_Button.Visible = True
                m_Button.BringToFront()
                m_Button.Refresh()
            Else
                m_Button.Visible = False
            End If
            Me.DataGridTableStyle.DataGrid.Invalidate(bounds)
        End Sub


        Protected Overrides Function Commit(ByVal dataSource As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Boolean
            Commit = MyBase.Commit(dataSource, rowNum)
            ' Commit assumes Edit has already created m_Button. Focus is moved back to the grid
            ' before the button is hidden.
            If m_Button.Focused Then
                Me.DataGridTableStyle.DataGrid.Focus()
            End If
            m_Button.Visible = False
            Me.Invalidate()
            ' Reports what the base Commit returned: False when the text could not be stored.
            Return Commit
        End Function

        ''' <summary>
        ''' The button and text box are hidden without calling the base ConcedeFocus.
        ''' </summary>
        Protected Overrides Sub ConcedeFocus()
            Me.m_Button.Visible = False
            Me.TextBox.Visible = False

        End Sub

    End Class
End Namespace
