Namespace DataGridEx
''' <summary>
''' The control DataGridPushPinColumn lays over the cell it edits. It shows the column's unpinned
''' image (0) or pinned image (1), and a click toggles the pin and commits it to the row.
''' </summary>
Public Class PushPinControl
    Inherits Control

    Private m_Column As DataGridPushPinColumn
    Private m_Source As CurrencyManager
    Private m_RowNum As Integer
    Private m_Value As Boolean

    Public Sub New(ByVal isChecked As Boolean, ByVal column As DataGridPushPinColumn, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        MyBase.New()
        m_Value = isChecked
        m_Column = column
        m_Source = source
        m_RowNum = rowNum
        ' The column paints its cells white; the control matches it.
        BackColor = Color.White
    End Sub

    Public Property Value() As Boolean
        Get
            Return m_Value
        End Get
        Set(ByVal Value As Boolean)
            m_Value = Value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Value = Not m_Value
        ' Writes the row and ends the edit; the column then removes this control.
        m_Column.CommitEdit(m_Source, m_RowNum, m_Value)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim img As Image = m_Column.objImageList.Images(If(m_Value, 1, 0))
        ' Placed as the column places it: centred across, from the top.
        e.Graphics.DrawImage(img, (Width - img.Width) \ 2, 0, img.Width, img.Height)
    End Sub
End Class
End Namespace
