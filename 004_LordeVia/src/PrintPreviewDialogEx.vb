''' <summary>
''' A print preview dialog with buttons of the caller's on its toolbar: their images come from
''' AddedButtonsImageList, and a click on any of them raises AddedButtonsClick.
''' </summary>
Public Class PrintPreviewDialogEx
    Inherits PrintPreviewDialog

    Private m_AddedButtonsImageList As ImageList
    Private m_AddedButtons As New ArrayList
    Private WithEvents m_ToolBar As ToolBar

    ''' <summary>
    ''' Raised with the ToolBarButtonClickEventArgs of the added button that was clicked.
    ''' </summary>
    Public Event AddedButtonsClick As ToolBarButtonClickEventHandler

    ''' <summary>
    ''' The images that the ImageIndex of each added button points into. Set it before
    ''' AddToolBarButtons.
    ''' </summary>
    Public Property AddedButtonsImageList() As ImageList
        Get
            Return m_AddedButtonsImageList
        End Get
        Set(ByVal Value As ImageList)
            m_AddedButtonsImageList = Value
        End Set
    End Property

    Public Sub AddToolBarButtons(ByVal buttons As ToolBarButton())
        If m_ToolBar Is Nothing Then
            For Each c As Control In Controls
                If TypeOf c Is ToolBar Then m_ToolBar = CType(c, ToolBar)
            Next
        End If
        ' The toolbar has one image list, the dialog's own: the added images go after its images,
        ' and each added button's ImageIndex moves on by as many.
        Dim offset As Integer = m_ToolBar.ImageList.Images.Count
        If m_AddedButtonsImageList IsNot Nothing Then
            For Each img As Image In m_AddedButtonsImageList.Images
                m_ToolBar.ImageList.Images.Add(img)
            Next
        End If
        For Each button As ToolBarButton In buttons
            If button.ImageIndex >= 0 Then button.ImageIndex += offset
            m_AddedButtons.Add(button)
        Next
        m_ToolBar.Buttons.AddRange(buttons)
        ' Mono's dialog keeps its Close button on the toolbar, where the added buttons now lie: it
        ' moves past the last of them, so that a click on each added button reaches the toolbar,
        ' and the dialog stays wide enough for it beside the Page label and box docked on the right.
        Dim least As Integer = Width - ClientSize.Width + buttons(buttons.Length - 1).Rectangle.Right
        For Each c As Control In m_ToolBar.Controls
            If TypeOf c Is Button Then c.Left = buttons(buttons.Length - 1).Rectangle.Right
            least += c.Width
        Next
        MinimumSize = New Size(least, 0)
    End Sub

    ''' <summary>
    ''' While the dialog is open, draws the preview anew from Document; otherwise shows the dialog.
    ''' </summary>
    Public Shadows Sub Show()
        If Visible Then
            PrintPreviewControl.InvalidatePreview()
        Else
            MyBase.Show()
        End If
    End Sub

    Private Sub m_ToolBar_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles m_ToolBar.ButtonClick
        If m_AddedButtons.Contains(e.Button) Then RaiseEvent AddedButtonsClick(Me, e)
        ' Mono's own print button, the first, only writes "do print here": it prints Document, as on
        ' Windows. Mono's preview leaves its own print controller on Document, so the print goes
        ' through Mono's default one, and the preview's goes back after it.
        If e.Button Is m_ToolBar.Buttons(0) Then
            Dim preview As Printing.PrintController = Document.PrintController
            Document.PrintController = New Printing.StandardPrintController()
            Document.Print()
            Document.PrintController = preview
        End If
    End Sub

    ''' <summary>
    ''' Gives Document Mono's default print controller back, in place of the preview's, so that a
    ''' later Print reaches the printer.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        If Document IsNot Nothing Then Document.PrintController = New Printing.StandardPrintController()
        MyBase.OnClosed(e)
    End Sub
End Class
