' Opens the report in a maximized print preview dialog at full zoom after resetting preview flags,
' current page number and print range.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports LordeVia
Imports KHPublicLibrary

Partial Public Class ReportDocument
    Inherits PrintDocument
#Region " Printing members variable "

#End Region

#Region " Preview Dialog Propertis "
#End Region

#Region " Printing methods "
    Public Sub PrintPreview()
        IsPreview = True
        _IsPdChanged = False
        PageNumberCurrent = -1
        ' Overrides any range chosen earlier so the preview includes every page.
        PrinterSettings.PrintRange = PrintRange.AllPages
        pdlg.Document = Me
        pdlg.PrintPreviewControl.Zoom = 1
        pdlg.WindowState = FormWindowState.Maximized
        pdlg.ShowDialog()
    End Sub
#End Region

End Class
