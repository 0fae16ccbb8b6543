' Draws a boolean grid column as one of two 16x16 images from objImageList: index 0 when the value
' is False, DBNull or not convertible, and index 1 when it is True. While a row is being edited, a
' PushPinControl is laid over that row's cell. Edit records the row and invalidates the grid. The
' next Paint of that row creates the control, adds it to the grid and hooks CurrentCellChanged and
' Scroll to HidePushPinControl. HidePushPinControl, Abort and CommitEdit each remove the control
' and reset intEditingRow, SavedX and SavedY to -1. objCtlMutex guards every creation and removal
' of privCtl.
Imports System
Imports System.Drawing, System.Windows.Forms
Imports System.ComponentModel, System.Threading

Namespace DataGridEx
Public Class DataGridPushPinColumn
    Inherits DataGridBoolColumn
    Implements IDataGridColumnConstraintEx
#Region " Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Filled from the embedded resource stream. Every Paint overload reads Images(0) and
    ''' Images(1), so the stream must hold at least two images.
    ''' </summary>
    Friend WithEvents objImageList As System.Windows.Forms.ImageList

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DataGridPushPinColumn))
        Me.objImageList = New System.Windows.Forms.ImageList(Me.components)
        '
        'objImageList
        '
        Me.objImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.objImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.objImageList.ImageStream = CType(resources.GetObject("objImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.objImageList.TransparentColor = System.Drawing.Color.Transparent

    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Shadows Sub Dispose()
        MyBase.Dispose()
    End Sub
#Region "DataGridColumnStyle Events"

    ''' <summary>
    ''' The minimum height, preferred height and preferred size are all fixed at 16 pixels, matching
    ''' the 16x16 ImageSize set in InitializeComponent.
    ''' </summary>
    Protected Overrides Function GetMinimumHeight() As Integer
        Return 16
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As System.Drawing.Graphics, _
        ByVal value As Object) As Integer
        Return 16
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, _
        ByVal Value As Object) As System.Drawing.Size
        Dim sz As Size = New Size(16, 16)
        Return sz
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
        ByVal Bounds As System.Drawing.Rectangle, ByVal Source As System.Windows.Forms.CurrencyManager, _
        ByVal RowNum As Integer)
        Dim bkBrush As SolidBrush = New SolidBrush(Color.White)
        Dim img As Bitmap
        ' This value-to-image logic is repeated in all three Paint overloads, so a change must be
        ' made in each.
        Dim cellValue As Object = GetColumnValueAtRow(Source, RowNum)
        Dim isChecked As Boolean
        If TypeOf cellValue Is DBNull Then
            isChecked = False
        Else
            ' If CBool throws, isChecked keeps its default of False, so a value that cannot be
            ' converted draws the unchecked image.
            Try
                isChecked = CBool(cellValue)
            Catch
            End Try
        End If
        If Not isChecked Then
            img = CType(objImageList.Images(0), Bitmap)
        Else
            img = CType(objImageList.Images(1), Bitmap)
        End If
        g.FillRectangle(bkBrush, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
        ' Centred horizontally with integer division: for a cell 50 wide and a 16-pixel image, the
        ' x offset is (50 - 16) \ 2 = 17. The image sits at the top of the cell and is not centred
        ' vertically.
        g.DrawImage(img, Bounds.X + (Bounds.Width - img.Width) \ 2, Bounds.Y, img.Width, img.Height)

        ' intEditingRow holds the row in edit, or -1. The control is created once per edit, on the
        ' first paint of that row.
        If Me.intEditingRow = RowNum Then
            ' objCtlMutex guards creating and removing privCtl. A Mutex is owned per thread and can be taken
            ' again by the thread that already holds it.
            objCtlMutex.WaitOne()
            If privCtl Is Nothing Then
                ' The control is only created when the cell starts right of the row header.
                ' Otherwise the image is drawn again and privCtl stays Nothing, so a later paint
                ' of the same row can still create it.
                If Bounds.X > DataGridTableStyle.DataGrid.RowHeaderWidth Then
                    privCtl = New PushPinControl(isChecked, Me, Source, RowNum)
                    privCtl.Location = New Point(Bounds.X, Bounds.Y)
                    ' The cell position where the control was placed is recorded here. Every
                    ' teardown path resets it to -1.
                    Me.SavedY = Bounds.Y
                    Me.SavedX = Bounds.X
                    privCtl.Size = New Size(Bounds.Width, Bounds.Height)
                    Me.DataGridTableStyle.DataGrid.Controls.Add(privCtl)
                    ' The handlers are attached each time a control is created. HidePushPinControl
                    ' detaches them, so both events stay hooked only while an edit is shown.
                    AddHandler Me.DataGridTableStyle.DataGrid.CurrentCellChanged, New EventHandler(AddressOf HidePushPinControl)
                    AddHandler Me.DataGridTableStyle.DataGrid.Scroll, New EventHandler(AddressOf HidePushPinControl)
                Else
                    g.FillRectangle(bkBrush, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
                    g.DrawImage(img, Bounds.X + (Bounds.Width - img.Width) \ 2, Bounds.Y, img.Width, img.Height)
                End If
            End If
            objCtlMutex.ReleaseMutex()
        End If
        bkBrush.Dispose()
    End Sub


    ''' <summary>
    ''' Same steps as the four-argument overload, with a white background. AlignToRight is not used.
    ''' </summary>
    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
        ByVal Bounds As System.Drawing.Rectangle, ByVal Source As System.Windows.Forms.CurrencyManager, _
        ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
        Dim bkBrush As SolidBrush = New SolidBrush(Color.White)
        Dim img As Bitmap
        Dim cellValue As Object = GetColumnValueAtRow(Source, RowNum)
        Dim isChecked As Boolean
        If TypeOf cellValue Is DBNull Then
            isChecked = False
        Else
            Try
                isChecked = CBool(cellValue)
            Catch
            End Try
        End If
        If Not isChecked Then
            img = CType(objImageList.Images(0), Bitmap)
        Else
            img = CType(objImageList.Images(1), Bitmap)
        End If
        g.FillRectangle(bkBrush, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
        g.DrawImage(img, Bounds.X + (Bounds.Width - img.Width) \ 2, Bounds.Y, img.Width, img.Height)

        If Me.intEditingRow = RowNum Then
            objCtlMutex.WaitOne()
            If privCtl Is Nothing Then
                If Bounds.X > DataGridTableStyle.DataGrid.RowHeaderWidth Then
                    privCtl = New PushPinControl(isChecked, Me, Source, RowNum)
                    privCtl.Location = New Point(Bounds.X, Bounds.Y)
                    Me.SavedY = Bounds.Y
                    Me.SavedX = Bounds.X
                    privCtl.Size = New Size(Bounds.Width, Bounds.Height)
                    Me.DataGridTableStyle.DataGrid.Controls.Add(privCtl)
                    AddHandler Me.DataGridTableStyle.DataGrid.CurrentCellChanged, New EventHandler(AddressOf HidePushPinControl)
                    AddHandler Me.DataGridTableStyle.DataGrid.Scroll, New EventHandler(AddressOf HidePushPinControl)
                Else
                    g.FillRectangle(bkBrush, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
                    g.DrawImage(img, Bounds.X + (Bounds.Width - img.Width) \ 2, Bounds.Y, img.Width, img.Height)
                End If
            End If
            objCtlMutex.ReleaseMutex()
        End If
        bkBrush.Dispose()
    End Sub


    ''' <summary>
    ''' Fills with the caller's BackBrush rather than a local white brush, so nothing is disposed
    ''' here. ForeBrush and AlignToRight are not used. CellPaint routes through this overload.
    ''' </summary>
    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
        ByVal Bounds As System.Drawing.Rectangle, ByVal Source As System.Windows.Forms.CurrencyManager, _
        ByVal RowNum As Integer, ByVal BackBrush As System.Drawing.Brush, _
        ByVal ForeBrush As System.Drawing.Brush, ByVal AlignToRight As Boolean)
        Dim img As Bitmap
        Dim cellValue As Object = GetColumnValueAtRow(Source, RowNum)
        Dim isChecked As Boolean
        If TypeOf cellValue Is DBNull Then
            isChecked = False
        Else
            Try
                isChecked = CBool(cellValue)
            Catch
            End Try
        End If
        If Not isChecked Then
            img = CType(objImageList.Images(0), Bitmap)
        Else
            img = CType(objImageList.Images(1), Bitmap)
        End If
        g.FillRectangle(BackBrush, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
        g.DrawImage(img, Bounds.X + (Bounds.Width - img.Width) \ 2, Bounds.Y, img.Width, img.Height)

        If Me.intEditingRow = RowNum Then
            objCtlMutex.WaitOne()
            If privCtl Is Nothing Then
                If Bounds.X > DataGridTableStyle.DataGrid.RowHeaderWidth Then
                    privCtl = New PushPinControl(isChecked, Me, Source, RowNum)
                    privCtl.Location = New Point(Bounds.X, Bounds.Y)
                    Me.SavedY = Bounds.Y
                    Me.SavedX = Bounds.X
                    privCtl.Size = New Size(Bounds.Width, Bounds.Height)
                    Me.DataGridTableStyle.DataGrid.Controls.Add(privCtl)
                    AddHandler Me.DataGridTableStyle.DataGrid.CurrentCellChanged, New EventHandler(AddressOf HidePushPinControl)
                    AddHandler Me.DataGridTableStyle.DataGrid.Scroll, New EventHandler(AddressOf HidePushPinControl)
                Else
                    g.FillRectangle(BackBrush, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
                    g.DrawImage(img, Bounds.X + (Bounds.Width - img.Width) \ 2, Bounds.Y, img.Width, img.Height)
                End If
            End If
            objCtlMutex.ReleaseMutex()
        End If
    End Sub


    ''' <summary>
    ''' Detaches both events first, so the first cell change or scroll ends the edit. intEditingRow
    ''' is reset before the control is removed, so the Invalidate at the end repaints the cell as a
    ''' plain image and does not recreate the control. Exceptions during removal are swallowed.
    ''' </summary>
    Private Sub HidePushPinControl(ByVal sender As Object, ByVal e As System.EventArgs)
        RemoveHandler Me.DataGridTableStyle.DataGrid.CurrentCellChanged, New EventHandler(AddressOf HidePushPinControl)
        RemoveHandler Me.DataGridTableStyle.DataGrid.Scroll, New EventHandler(AddressOf HidePushPinControl)
        Me.intEditingRow = -1
        Me.SavedY = -1
        Me.SavedX = -1
        objCtlMutex.WaitOne()
        If privCtl IsNot Nothing Then
            Try
                Me.DataGridTableStyle.DataGrid.Controls.Remove(privCtl)
                privCtl.Dispose()
                privCtl = Nothing
            Catch ex As Exception
            End Try
        End If
        objCtlMutex.ReleaseMutex()
        Me.DataGridTableStyle.DataGrid.Invalidate()
    End Sub
    ''' <summary>
    ''' Forwards to the seven-argument Paint overload with the caller's brushes.
    ''' </summary>
    Public Sub CellPaint(ByVal g As System.Drawing.Graphics, _
    ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, _
    ByVal rowNum As Integer, _
    ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, _
    ByVal alignToRight As Boolean) Implements IDataGridColumnConstraintEx.CellPaint
        Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
    End Sub

    ''' <summary>
    ''' Discards the control without writing its value back to the data source.
    ''' </summary>
    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        objCtlMutex.WaitOne()
        If privCtl IsNot Nothing Then
            Me.DataGridTableStyle.DataGrid.Controls.Remove(privCtl)
            privCtl.Dispose()
            privCtl = Nothing
        End If
        objCtlMutex.ReleaseMutex()
        Me.intEditingRow = -1
        Me.SavedY = -1
        Me.SavedX = -1
    End Sub

    ''' <summary>
    ''' Stores nothing and always reports success. Values reach the data source only through
    ''' CommitEdit or SetValue.
    ''' </summary>
    Protected Overrides Function Commit(ByVal DataSource As System.Windows.Forms.CurrencyManager, _
       ByVal RowNum As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns SetValue's result but tears down the control whether or not the write succeeded. The
    ''' CurrentCellChanged and Scroll handlers stay attached until HidePushPinControl next runs.
    ''' </summary>
    Public Function CommitEdit(ByVal DataSource As CurrencyManager, _
    ByVal RowNum As Integer, ByVal Value As Boolean) As Boolean
        CommitEdit = Me.SetValue(DataSource, RowNum, Value)
        Me.SavedY = -1
        Me.SavedX = -1
        Me.intEditingRow = -1
        objCtlMutex.WaitOne()
        If privCtl IsNot Nothing Then
            Me.DataGridTableStyle.DataGrid.Controls.Remove(privCtl)
            privCtl.Dispose()
            privCtl = Nothing
        End If
        objCtlMutex.ReleaseMutex()
    End Function

    ''' <summary>
    ''' A write that throws is turned into a False result instead of an exception.
    ''' </summary>
    Public Function SetValue(ByVal DataSource As CurrencyManager, _
    ByVal RowNum As Integer, ByVal Value As Boolean) As Boolean
        Try
            SetColumnValueAtRow(DataSource, RowNum, Value)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

Protected Overrides Sub Edit(ByVal Source As System.Windows.Forms.CurrencyManager, _
ByVal Rownum As Integer, ByVal Bounds As System.Drawing.Rectangle, _
ByVal IsReadOnly As Boolean, ByVal InstantText As String, _
ByVal CellIsVisible As Boolean)
    ' When editing moves to another row while one is still open, the open row's control value is
    ' written first. If privCtl was never created, reading privCtl.Value throws; the empty Catch
    ' swallows it and the old row is not written.
    If Me.intEditingRow <> Rownum And Me.intEditingRow >= 0 Then
        Try
            CommitEdit(Source, Me.intEditingRow, privCtl.Value)
            Me.Commit(Source, Me.intEditingRow)
        Catch

        End Try
    End If
    ' Paint creates the control for the new row once the invalidated grid repaints.
    Me.intEditingRow = Rownum
    Me.DataGridTableStyle.DataGrid.Invalidate()
End Sub
#End Region
#Region "Private members"
    Private privCtl As PushPinControl
    Private SavedY As Integer
    Private SavedX As Integer

    ''' <summary>
    ''' Unnamed and not initially owned. Every WaitOne in this class is paired with a ReleaseMutex
    ''' on the same path.
    ''' </summary>
    Private objCtlMutex As New System.Threading.Mutex
    ''' <summary>
    ''' -1 means no row is in edit. Row numbers are 0 or greater, so -1 never matches the RowNum
    ''' given to Paint.
    ''' </summary>
    Private intEditingRow As Integer = -1



#End Region

End Class
End Namespace
