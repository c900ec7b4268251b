' Stand-in for the BetterFolderBrowser library (WK.Libraries.BetterFolderBrowserNS), which is not
' served here. It holds only the members ixvebex and belrilix6export call, and hands them on to the
' WinForms FolderBrowserDialog.
Namespace WK.Libraries.BetterFolderBrowserNS

    Public Class BetterFolderBrowser

        Public Property Title As String = ""
        Public Property RootFolder As String = ""
        Public Property SelectedFolder As String = ""
        Public ReadOnly Property SelectedPath As String
            Get
                Return SelectedFolder
            End Get
        End Property

        Public Function ShowDialog(owner As IWin32Window) As DialogResult
            Using fbd As New FolderBrowserDialog With {.Description = Title, .SelectedPath = RootFolder}
                Dim r As DialogResult = fbd.ShowDialog(owner)
                If r = DialogResult.OK Then SelectedFolder = fbd.SelectedPath
                Return r
            End Using
        End Function

    End Class

End Namespace
