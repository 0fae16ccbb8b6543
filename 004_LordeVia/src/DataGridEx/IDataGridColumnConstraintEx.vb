Namespace DataGridEx
''' <summary>
''' A column style whose cell painting can be called from outside, with the caller's brushes.
''' Implemented by DataGridBoolColumnEx, DataGridTextBoxColumnEx and DataGridPushPinColumn.
''' </summary>
Public Interface IDataGridColumnConstraintEx
    Sub CellPaint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
End Interface
End Namespace
