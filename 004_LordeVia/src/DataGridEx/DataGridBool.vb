' Two grid column styles share one painting entry point. Each one implements
' IDataGridColumnConstraintEx.CellPaint by passing the call to its own protected Paint, so outside
' code can paint a cell of either column type through the interface. The Boolean column can also
' fill the background of cells whose value is True with a brush of its own colour. It uses the
' grid's brush for False or null cells, and for every cell when no colour was given.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace DataGridEx

Public Class DataGridBoolColumnEx
    Inherits DataGridBoolColumn
    Implements IDataGridColumnConstraintEx

#Region " Methods "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Giving a colour also turns AllowNull off, so the check box moves only between True and
    ''' False. The brush made here belongs to the column and is released in Dispose.
    ''' </summary>
    Public Sub New(ByVal TrueBackColor As Color)
        MyBase.New()
        AllowNull = False
        m_TrueBrush = New SolidBrush(TrueBackColor)
    End Sub

#End Region

    Private m_TrueBrush As SolidBrush

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing AndAlso m_TrueBrush IsNot Nothing Then
            m_TrueBrush.Dispose()
        End If
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        ' Equals(True) is false for both False and DBNull, so only a real True gets the custom
        ' background. With the parameterless constructor the brush is Nothing and every cell uses
        ' backBrush.
        If GetColumnValueAtRow(source, rowNum).Equals(True) AndAlso Not m_TrueBrush Is Nothing Then
            MyBase.Paint(g, bounds, source, rowNum, m_TrueBrush, foreBrush, alignToRight)
        Else
            MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
        End If
    End Sub

    Public Sub CellPaint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean) Implements IDataGridColumnConstraintEx.CellPaint
        Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
    End Sub

End Class


Public Class DataGridTextBoxColumnEx
    Inherits DataGridTextBoxColumn
    Implements IDataGridColumnConstraintEx

    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub CellPaint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean) Implements IDataGridColumnConstraintEx.CellPaint
        Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
    End Sub
End Class
End Namespace 'LordeVia.DataGridEx
