Imports System.Reflection

''' <summary>
''' What the tests run beside the program: a copy of "sleep" named PCDLRN, as a running PC-DMIS
''' would be, and an xdg-open first on PATH that records what it is handed.
''' </summary>
Public Class TestMachine
    Implements IDisposable

    ''' <summary>
    ''' Created the first time TestMachine is touched, so all test runs share one random temp
    ''' folder. Every folder from NewFolder, the PCDLRN copy, the fake xdg-open and its record live
    ''' under it, and Dispose deletes them all together.
    ''' </summary>
    Public Shared ReadOnly Scratch As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' The fake xdg-open appends each argument it receives to this file as one line.
    ''' OpenFolder_HandsEachFolderToXdgOpen reads it back.
    ''' </summary>
    Public Shared ReadOnly Opened As String = Path.Combine(Scratch, "opened")
    Private ReadOnly PCDLRN As Process

    Public Sub New()
        ' Copying /bin/sleep under the name PCDLRN gives a real process with that name, so a
        ' lookup of running processes by that name finds one. The "infinity" argument keeps it
        ' alive until Dispose kills it.
        File.Copy("/bin/sleep", Path.Combine(Scratch, "PCDLRN"))
        PCDLRN = Process.Start(Path.Combine(Scratch, "PCDLRN"), "infinity")
        ' Lines are joined with vbLf because a carriage return after "#!/bin/sh" would become part
        ' of the interpreter path and the script would not start. "$1" is quoted so a path with
        ' spaces is recorded as one line.
        File.WriteAllText(Path.Combine(Scratch, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & Opened & vbLf)
        ' Waiting for chmod makes the script executable before any test can start it.
        Process.Start("chmod", "+x " & Path.Combine(Scratch, "xdg-open")).WaitForExit()
        ' Putting Scratch first on PATH makes this xdg-open win over the system one, both for this
        ' process and for every process it starts afterwards.
        Environment.SetEnvironmentVariable("PATH", Scratch & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill comes before the delete so the running copy is gone before its folder is removed.
        PCDLRN.Kill()
        Directory.Delete(Scratch, True)
    End Sub

End Class

''' <summary>
''' Drives frmHaupt as the program does.
''' </summary>
Public Class frmHauptTests
    Implements IClassFixture(Of TestMachine)

    ''' <summary>
    ''' Read from a fresh Application so the expected "VERSION " line matches what PartProgram.Save
    ''' writes, without repeating a literal.
    ''' </summary>
    Private Shared ReadOnly Version As String = New PCDLRN.Application().VersionString
    Private Shared ReadOnly Separator As String = Path.DirectorySeparatorChar

    ''' <summary>
    ''' The returned path ends with a separator, so tests add file names by plain concatenation,
    ''' just as the settings folders are used.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(TestMachine.Scratch, Path.GetRandomFileName())).FullName & Separator
    End Function

    ''' <summary>
    ''' Parent folders are created first. With no Lines this writes a zero-length file, which
    ''' PartPrograms.Open rejects by returning Nothing.
    ''' </summary>
    Private Shared Sub WriteFile(FileName As String, ParamArray Lines As String())
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllLines(FileName, Lines)
    End Sub

    Private Shared Function ShowForm(SourceFolder As String, DestinationFolder As String, WithSubFolders As Boolean, ConvertWithCADs As Boolean) As frmHaupt
        ' Settings are set before the form is built so its load picks them up. DoEvents then lets
        ' the load and show events run before the test inspects the form.
        My.Settings.SourceFolder = SourceFolder
        My.Settings.DestinationFolder = DestinationFolder
        My.Settings.WithSubFolders = WithSubFolders
        My.Settings.ConvertWithCADs = ConvertWithCADs
        Dim Form As New frmHaupt
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>
    ''' Polls every 20 ms and keeps pumping messages so the form's UI-thread work goes on. After the
    ''' 30-second deadline the final Assert turns a timeout into a failure instead of letting the
    ''' test carry on.
    ''' </summary>
    Private Shared Sub WaitUntil(Condition As Func(Of Boolean))
        Dim Deadline = Date.Now.AddSeconds(30)

        While Not Condition() AndAlso Date.Now < Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While

        Assert.True(Condition())
    End Sub

    ''' <summary>
    ''' Clicks Convert and waits until the run has ended, disabled Stop and enabled Convert again.
    ''' </summary>
    Private Shared Function Convert(Form As frmHaupt) As String()
        Form.butConvert.PerformClick()
        ' Stop turning disabled marks the end of the run.
        WaitUntil(Function() Not Form.butStopConvertation.Enabled)
        Assert.True(Form.butConvert.Enabled)
        ' Relies on DestinationFolder ending with a separator. Reading the settings, not the form,
        ' follows a folder changed between runs.
        Return File.ReadAllLines(My.Settings.DestinationFolder & "Log.log")
    End Function

    Private Shared Sub ClickOn(Control As Control)
        ' CheckBox has no PerformClick, so its protected OnClick is called through reflection,
        ' raising Click the way a mouse click does.
        Control.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' For example Logged("/tmp/a/top.prg", "success") gives "/tmp/a/top.prg", tab, "|", tab,
    ''' "success", the form of one log line.
    ''' </summary>
    Private Shared Function Logged(Routine As String, Result As String) As String
        Return Routine & vbTab & "|" & vbTab & Result
    End Function

    <Fact>
    Public Sub Start_ShowsVersionAndSavedChoices()
        Dim Source = NewFolder(), Destination = NewFolder()

        Using Form = ShowForm(Source, Destination, True, False)
            ' The title must end in the version that the PCDLRN Application reports.
            Assert.EndsWith(" to PC-DMIS " & Version, Form.Text)
            Assert.Equal(Source, Form.tbxSourceFolder.Text)
            Assert.Equal(Destination, Form.txtDestinationFolder.Text)
            Assert.True(Form.chkWithSubFolders.Checked)
            Assert.False(Form.chkConvertWithCADs.Checked)
            Assert.True(Form.butConvert.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Browse_StoresTheChosenFolderAndRefusesTheOtherOne()
        ' Destination is not created yet, so the form starts with a missing destination and
        ' Convert must be disabled.
        Dim Source = NewFolder(), Destination = Path.Combine(TestMachine.Scratch, Path.GetRandomFileName())
        ' Presses OK in each dialog that opens; the folder dialog opens at the folder stored before,
        ' unless Chosen is picked in its tree first, as a user does with the mouse.
        Dim Chosen As String = Nothing
        ' The timer ticks on the UI thread while the modal dialog pumps messages, which lets it
        ' press OK inside a blocking ShowDialog.
        Dim Accepting As New Timer With {.Interval = 200}
        AddHandler Accepting.Tick, Sub()
                                       For Each Dialog In Application.OpenForms.Cast(Of Form).Where(Function(Open) Open.Modal).ToArray()
                                           Dim Tree = Dialog.Controls.OfType(Of TreeView).FirstOrDefault()

                                           If Tree IsNot Nothing AndAlso Chosen IsNot Nothing Then
                                               ' From this fixed starting node, each part of Chosen
                                               ' is expanded and matched by its exact text. Single
                                               ' fails the test if a part is missing or appears
                                               ' twice.
                                               Dim Node = Tree.Nodes(0).Nodes(1)
                                               Node.Expand()
                                               Node = Node.Nodes(0)

                                               For Each Part In Chosen.Split({Separator}, StringSplitOptions.RemoveEmptyEntries)
                                                   Node.Expand()
                                                   Node = Node.Nodes.Cast(Of TreeNode).Single(Function(Child) Child.Text = Part)
                                               Next

                                               Tree.SelectedNode = Node
                                           End If

                                           Dialog.AcceptButton.PerformClick()
                                       Next
                                   End Sub

        ' Source is passed without its trailing separator, yet after browsing it must come back
        ' with one.
        Using Form = ShowForm(Source.TrimEnd(Separator), Destination & Separator, False, False)
            Assert.False(Form.butConvert.Enabled)
            Directory.CreateDirectory(Destination)
            Accepting.Start()

            ' Chosen is still Nothing, so the dialog accepts the folder it opened at. Because both
            ' folders now exist, Convert becomes enabled.
            Form.butSourceFolder.PerformClick()
            Assert.Equal(Source, My.Settings.SourceFolder)
            Assert.Equal(Source, Form.tbxSourceFolder.Text)
            Assert.True(Form.butConvert.Enabled)

            Chosen = Source
            ' The source folder is picked as destination. The asserts below show the destination
            ' keeps its earlier value and the source is untouched.
            Form.butDestinationFolder.PerformClick()
            ' Stopping the timer keeps any later modal dialog from being accepted by it.
            Accepting.Stop()
            Assert.Equal(Destination & Separator, My.Settings.DestinationFolder)
            Assert.Equal(Destination & Separator, Form.txtDestinationFolder.Text)
            Assert.Equal(Source, My.Settings.SourceFolder)
        End Using
    End Sub

    <Fact>
    Public Sub Options_ClicksSetTheSettings()
        Using Form = ShowForm(NewFolder(), NewFolder(), False, True)
            ' The form starts with False and True, so one click each flips them to True and False.
            ClickOn(Form.chkWithSubFolders)
            ClickOn(Form.chkConvertWithCADs)
            Assert.True(My.Settings.WithSubFolders)
            Assert.False(My.Settings.ConvertWithCADs)
        End Using
    End Sub

    <Fact>
    Public Sub Convert_ConvertsEachRoutineIntoTheSameTreeOnce()
        Dim Source = NewFolder(), Destination = NewFolder()
        ' The old "VERSION 2019" line must be replaced, not kept next to the new one. inner.prg
        ' has no version line and must gain one.
        WriteFile(Source & "top.prg", "VERSION 2019", "LINE")
        WriteFile(Source & "top.CAD", "CAD")
        WriteFile(Path.Combine(Source, "sub", "inner.prg"), "LINE")
        WriteFile(Source & "empty.prg")
        ' Routines whose names contain "~" are neither converted nor logged. Together with the
        ' empty routine, this gives the three log lines.
        WriteFile(Source & "backup~.prg", "LINE")

        Using Form = ShowForm(Source, Destination, True, True)
            Dim Log = Convert(Form)

            Assert.Equal({"VERSION " & Version, "LINE"}, File.ReadAllLines(Destination & "top.prg"))
            Assert.Equal({"VERSION " & Version, "LINE"}, File.ReadAllLines(Path.Combine(Destination, "sub", "inner.prg")))
            Assert.True(File.Exists(Destination & "top.CAD"))
            Assert.Empty(Directory.GetFiles(Destination, "*~*", SearchOption.AllDirectories))
            Assert.Equal(3, Log.Length)
            Assert.Contains(Logged(Source & "top.prg", "success"), Log)
            Assert.Contains(Logged(Path.Combine(Source, "sub", "inner.prg"), "success"), Log)
            Assert.Contains(Logged(Source & "empty.prg", "fail"), Log)

            ' A second run over the same folders must leave the log unchanged, so routines already
            ' in the log are not converted or logged again.
            Assert.Equal(Log, Convert(Form))
        End Using
    End Sub

    <Fact>
    Public Sub Convert_PressesTheKnownMessageBoxes()
        Dim Source = NewFolder(), Destination = NewFolder()
        ' The text fits the %1/%2 pattern of language string 3537 in Command's table. The next
        ' line is string 64459 word for word.
        WriteFile(Source & "folder.prg", "MESSAGE folder C:\Data doesn't exist or access denied (Schema: 4)")
        WriteFile(Source & "licence.prg", "MESSAGE This feature requires a valid license key to operate.")

        Using Form = ShowForm(Source, Destination, False, False)
            Dim Log = Convert(Form)

            ' A first line with the current version proves Open returned and the routine was
            ' saved, so both boxes were pressed.
            Assert.Equal("VERSION " & Version, File.ReadLines(Destination & "folder.prg").First())
            Assert.Equal("VERSION " & Version, File.ReadLines(Destination & "licence.prg").First())
            Assert.Contains(Logged(Source & "folder.prg", "success"), Log)
            Assert.Contains(Logged(Source & "licence.prg", "success"), Log)
        End Using
    End Sub

    <Fact>
    Public Sub Stop_EndsARunThatWaitsAtAMessageBox()
        Dim Source = NewFolder(), Destination = NewFolder()
        ' "Check the probe" matches no language string, so Open blocks at this box until something
        ' presses it.
        WriteFile(Source & "waits.prg", "MESSAGE Check the probe")
        WriteFile(Destination & "waits.prg^", "SIDE")

        Using Form = ShowForm(Source, Destination, False, False)
            Form.butConvert.PerformClick()
            WaitUntil(Function() Form.lblCurConvertionInfo.Text = "waits.prg")
            ' One more second after the label shows the routine gives Open time to reach the box
            ' before Stop is clicked.
            Dim Opening = Date.Now.AddSeconds(1)
            WaitUntil(Function() Date.Now > Opening)
            Assert.False(Form.butConvert.Enabled)

            Form.butStopConvertation.PerformClick()

            ' This is checked right after the click with no waiting, so Stop must end the run
            ' before it returns. Even stopped, the routine is logged as a success and its "^" side
            ' file is removed.
            Assert.Equal({Logged(Source & "waits.prg", "success")}, File.ReadAllLines(Destination & "Log.log"))
            Assert.False(File.Exists(Destination & "waits.prg^"))
            Assert.Equal(String.Empty, Form.lblCurConvertionInfo.Text)
            Assert.False(Form.butStopConvertation.Enabled)
            Assert.True(Form.butConvert.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub OpenFolder_HandsEachFolderToXdgOpen()
        Dim Source = NewFolder(), Destination = NewFolder()
        ' The record is cleared so the line count below counts only this test's calls.
        File.Delete(TestMachine.Opened)

        Using Form = ShowForm(Source, Destination, False, False)
            For Each Handler In {"tbxSourceFolder_Click", "txtDestinationFolder_Click"}
                ' Both handlers are called directly with a menu item as sender, as a context-menu
                ' click would.
                GetType(frmHaupt).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {New ToolStripMenuItem("Open folder"), EventArgs.Empty})
            Next

            ' The handlers may return before xdg-open has written anything, so the test waits for
            ' both lines.
            WaitUntil(Function() File.Exists(TestMachine.Opened) AndAlso File.ReadAllLines(TestMachine.Opened).Length = 2)
            Assert.Contains(Source, File.ReadAllLines(TestMachine.Opened))
            Assert.Contains(Destination, File.ReadAllLines(TestMachine.Opened))
        End Using
    End Sub

    <Fact>
    Public Sub Close_SavesTheOptionsForTheNextStart()
        Dim Settings = NewFolder()
        ' xdotool and wmctrl need a window manager to find and close windows.
        Dim WindowManager = Process.Start("openbox")

        Try
            ' Each start clicks "With sub folders" once, the first also "Convert with CAD's": the second
            ' click turns the option off only where the next start showed it on.
            For Each Clicked In {New String() {"With sub folders", "Convert with CAD's"}, New String() {"With sub folders"}}
                ' UseShellExecute must be False for EnvironmentVariables to apply. Pointing
                ' XDG_DATA_HOME at a fresh folder keeps user.config inside Settings.
                Dim Program As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConvertMeasurementRoutinesToCurr.exe") & """") With {.UseShellExecute = False}
                Program.EnvironmentVariables("XDG_DATA_HOME") = Settings
                Dim Running = Process.Start(Program)
                ' The options take clicks once the loaded form has been shown.
                Assert.True(Process.Start("xdotool", "search --sync --name ""to PC-DMIS"" sleep 1").WaitForExit(20000))

                For Each Name In Clicked
                    ' "^" and "$" make the window title match the option's caption exactly. The
                    ' click lands at 5,5 inside that window.
                    Assert.True(Process.Start("xdotool", "search --sync --name ""^" & Name & "$"" mousemove --window %1 5 5 click 1").WaitForExit(20000))
                Next

                ' The pause gives the clicks time to be handled before the window is closed.
                Threading.Thread.Sleep(500)
                ' Closing by title goes through the form's normal close path, which is where the
                ' options must be saved.
                Process.Start("wmctrl", "-c ""Measurement routines converter""").WaitForExit()
                Assert.True(Running.WaitForExit(20000))
            Next

            ' Single requires both starts to have written the same, one user.config.
            Dim Saved = XDocument.Load(Directory.GetFiles(Settings, "user.config", SearchOption.AllDirectories).Single()).Descendants("setting")
            Assert.Equal("False", Saved.Single(Function(Setting) Setting.@name = "WithSubFolders").<value>.Value)
            Assert.Equal("True", Saved.Single(Function(Setting) Setting.@name = "ConvertWithCADs").<value>.Value)
        Finally
            WindowManager.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Convert_SkipsWhatTheLogNamesInAnyCase()
        Dim Source = NewFolder(), Destination = NewFolder()
        WriteFile(Source & "done.prg", "LINE")
        WriteFile(Source & "new.prg", "LINE")
        ' The earlier log names done.prg in upper case and with "fail". It is still skipped, so
        ' the match ignores case and result.
        WriteFile(Destination & "Log.log", "earlier run", Logged((Source & "DONE.PRG").ToUpper, "fail"))

        Using Form = ShowForm(Source, Destination, False, False)
            Convert(Form)
            Assert.False(File.Exists(Destination & "done.prg"))
            Assert.True(File.Exists(Destination & "new.prg"))

            Dim EmptyLogDestination = NewFolder()
            ' An empty log names nothing, so both routines are converted and two lines are logged.
            WriteFile(EmptyLogDestination & "Log.log")
            My.Settings.DestinationFolder = EmptyLogDestination
            Assert.Equal(2, Convert(Form).Length)
        End Using
    End Sub

    <Fact>
    Public Sub Convert_RemovesSideFilesAndTheCadWhenCadsAreNotWanted()
        Dim Source = NewFolder(), Destination = NewFolder()
        WriteFile(Source & "part.prg", "LINE")
        WriteFile(Source & "part.CAD", "CAD")
        ' The "^" side file and the earlier lower-case CAD both sit in the destination before the
        ' run. The source CAD must not be copied over either.
        WriteFile(Destination & "part.prg^", "SIDE")
        WriteFile(Destination & "part.cad", "CAD of an earlier run")

        Using Form = ShowForm(Source, Destination, False, False)
            Convert(Form)
            ' With ordinal order "Log.log" sorts before "part.prg" because "L" comes before "p".
            Assert.Equal({"Log.log", "part.prg"}, Directory.GetFiles(Destination).Select(Function(Name) Path.GetFileName(Name)).OrderBy(Function(Name) Name, StringComparer.Ordinal))
        End Using
    End Sub

    <Fact>
    Public Sub DirDurchsuchen_FindsRoutinesAsAsked()
        Dim Folder = NewFolder()
        WriteFile(Folder & "top.prg")
        WriteFile(Folder & "top^.prg")
        WriteFile(Folder & "old~.prg")
        WriteFile(Path.Combine(Folder, "sub", "inner.prg"))

        Using Form As New frmHaupt
            ' A missing folder yields an empty result, not an exception.
            Assert.Empty(Form.DirDurchsuchen("c:\windows\", "*.prg", Folder & "missing", True, True, False))
            ' With the last flag True only the top folder is searched. Names containing "^" or "~"
            ' are left out.
            Assert.Equal({Folder & "top.prg"}, Form.DirDurchsuchen("c:\windows\", "*.prg", Folder, True, True, True))
            ' Both sides are sorted because the search order is not fixed.
            Assert.Equal({Folder & "top.prg", Path.Combine(Folder, "sub", "inner.prg")}.OrderBy(Function(Name) Name), Form.DirDurchsuchen("c:\windows\", "*.prg", Folder, True, True, False).OrderBy(Function(Name) Name))
        End Using
    End Sub

    <Fact>
    Public Sub ProzesGestartet_IsFalseForAProcessThatDoesNotRun()
        Using Form As New frmHaupt
            ' The random suffix makes sure no process with this name runs.
            Assert.False(Form.ProzesGestartet("NoSuchProcess" & Path.GetRandomFileName()))
        End Using
    End Sub

End Class
