Namespace Global.Engine

    ''' <summary>
    ''' Lets the user choose a folder: opens at InitialDirectory and hands the chosen folder back as
    ''' SelectedPath.
    ''' </summary>
    Public Class OpenFolderDialog

        Public Property InitialDirectory As String
        Public Property SelectedPath As String

        Public Function ShowDialog() As DialogResult
            Using FolderBrowser As New FolderBrowserDialog
                FolderBrowser.SelectedPath = InitialDirectory
                ShowDialog = FolderBrowser.ShowDialog()
                SelectedPath = FolderBrowser.SelectedPath
            End Using
        End Function

    End Class

End Namespace
