''' <summary>
''' A copy of "sleep" named PCDLRN that runs while the tests run, as a running PC-DMIS would.
''' </summary>
Public Class RunningPCDMIS
    Implements IDisposable

    Public Shared ReadOnly Scratch As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly PCDLRN As Process = Process.Start(CopyOfSleep(), "infinity")

    Private Shared Function CopyOfSleep() As String
        File.Copy("/bin/sleep", Path.Combine(Scratch, "PCDLRN"))
        Return Path.Combine(Scratch, "PCDLRN")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        PCDLRN.Kill()
        Directory.Delete(Scratch, True)
    End Sub

End Class

''' <summary>
''' Drives frmHaupt as the program does.
''' </summary>
Public Class frmHauptTests
    Implements IClassFixture(Of RunningPCDMIS)

    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(RunningPCDMIS.Scratch, Path.GetRandomFileName())).FullName & Path.DirectorySeparatorChar
    End Function

    Private Shared Function ShowForm(SourceFolder As String, DestinationFolder As String, WithSubFolders As Boolean, ConvertWithCADs As Boolean) As frmHaupt
        My.Settings.SourceFolder = SourceFolder
        My.Settings.DestinationFolder = DestinationFolder
        My.Settings.WithSubFolders = WithSubFolders
        My.Settings.ConvertWithCADs = ConvertWithCADs
        Dim Form As New frmHaupt
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    <Fact>
    Public Sub Start_ShowsVersionAndSavedChoices()
        Dim Source = NewFolder(), Destination = NewFolder()

        Using Form = ShowForm(Source, Destination, True, False)
            Assert.EndsWith(" to PC-DMIS " & New PCDLRN.Application().VersionString, Form.Text)
            Assert.Equal(Source, Form.tbxSourceFolder.Text)
            Assert.Equal(Destination, Form.txtDestinationFolder.Text)
            Assert.True(Form.chkWithSubFolders.Checked)
            Assert.False(Form.chkConvertWithCADs.Checked)
            Assert.True(Form.butConvert.Enabled)
        End Using
    End Sub

End Class
