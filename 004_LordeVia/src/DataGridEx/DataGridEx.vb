Namespace DataGridEx
''' <summary>
''' What the Enter key does in a DataGridEx.
''' </summary>
Public Enum EnterMode
    ''' <summary>Enter moves to the next cell, as Tab does.</summary>
    MoveEnter
End Enum

''' <summary>
''' What a click in a DataGridEx selects.
''' </summary>
Public Enum GridSelection
    ''' <summary>A click makes the cell current, as a DataGrid does, and selects no row.</summary>
    CellSelect
End Enum

''' <summary>
''' A DataGrid that numbers its rows in the row headers and moves to the next cell on Enter. The
''' custom header, mouse-over, page and red-font settings are kept for the caller.
''' </summary>
Public Class DataGridEx
    Inherits DataGrid

    Private m_ShowRowNumber As Boolean

    Public Property CustomColumnHeaderFont As Font
    Public Property CustomColumnHeaders As Boolean
    Public Property EnterKeyMode As EnterMode
    Public Property MouseOverNotificationEnabled As Boolean
    Public Property PageSettings As System.Drawing.Printing.PageSettings
    Public Property RedFontFieldNames As String
    Public Property RedFontRowCondition As String
    Public Property RowsInCaption As Integer
    Public Property SelectionMode As GridSelection

    ''' <summary>
    ''' Paints each row's number (1 for the first row) in its row header.
    ''' </summary>
    Public Property ShowRowNumber() As Boolean
        Get
            Return m_ShowRowNumber
        End Get
        Set(ByVal Value As Boolean)
            m_ShowRowNumber = Value
            Invalidate()
        End Set
    End Property

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Also reached from the cell's edit box, whose keys go up to its parent grid.
        If keyData = Keys.Enter AndAlso EnterKeyMode = EnterMode.MoveEnter Then
            Return ProcessGridKey(New KeyEventArgs(Keys.Tab))
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not m_ShowRowNumber OrElse Not RowHeadersVisible OrElse ListManager Is Nothing OrElse VisibleColumnCount = 0 Then Return
        Dim format As New StringFormat()
        format.Alignment = StringAlignment.Far
        format.LineAlignment = StringAlignment.Center
        Dim brush As New SolidBrush(HeaderForeColor)
        ' The first visible row is the vertical scroll position. A row header ends where column 0
        ' begins; scrolled sideways, column 0 may begin further left, the headers never do.
        Dim first As Integer = VertScrollBar.Value
        For row As Integer = first To Math.Min(first + VisibleRowCount + 1, ListManager.Count) - 1
            Dim cell As Rectangle
            ' Mono paints at once when the list changes under an open edit box, before the grid
            ' has rows for the new items: those are numbered on the paint that follows.
            Try
                cell = GetCellBounds(row, 0)
            Catch ex As IndexOutOfRangeException
                Exit For
            End Try
            Dim header As New Rectangle(Math.Max(0, cell.X - RowHeaderWidth), cell.Y, RowHeaderWidth - 1, cell.Height)
            e.Graphics.DrawString((row + 1).ToString(), Font, brush, header, format)
        Next
        brush.Dispose()
        format.Dispose()
    End Sub
End Class
End Namespace
