' Keeps one shared PageSettings object for the whole program and lets the user edit it through the
' standard page setup dialog.
Imports System.Drawing.Printing

Namespace DataGridEx
Public Class PageSetup

    Private Shared storedPageSettings As PageSettings = New PageSettings

    Public Shared Property PageSettings() As PageSettings
        Get
            Return storedPageSettings
        End Get
        Set(ByVal Value As PageSettings)
            storedPageSettings = Value

        End Set
    End Property

    Public Shared Sub ShowPageSetup()
        Try
            Dim myPageSetupDialog As New PageSetupDialog

            ' A caller may have set the property to Nothing, so a fresh object is put back and the
            ' dialog always has settings to edit.
            If PageSettings Is Nothing Then
                PageSettings = New PageSettings
            End If

            myPageSetupDialog.PageSettings = PageSettings

            myPageSetupDialog.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("An error occurred - " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
