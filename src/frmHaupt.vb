' Batch re-saves PC-DMIS measurement routines (*.prg) through a running PC-DMIS instance. Each
' routine is copied from the source folder tree to the same relative path under the destination
' folder, opened offline, saved, closed, and recorded in Log.log in the destination folder. Load
' attaches to the process and reads two localized strings. The browse handlers keep both folder
' settings ending in a separator and distinct from each other. Convert starts
' ConvertMeasurementRoutines on a worker thread and Stop aborts it. Routines already named in
' Log.log are skipped on later runs, and matching PC-DMIS message boxes are dismissed through a
' short UI timer.
Imports System.IO
Imports System.Threading
Imports Engine

Public Class frmHaupt

#Region "Varaibels"

    ''' <summary>
    ''' Holds the latest conversion worker. Convert replaces it with a fresh thread on every run, so
    ''' the IsAlive checks in close, stop and browse always refer to that run; this initial instance
    ''' is never started, so IsAlive is False before the first run.
    ''' </summary>
    Private ConvertMeasurementRoutines_ As New System.Threading.Thread(AddressOf ConvertMeasurementRoutines)
    ''' <summary>
    ''' Declared WithEvents, so assigning an object subscribes PCD_Events_OnPCDMessageBoxOpen and
    ''' assigning Nothing unsubscribes it; the worker sets it just before each open and clears it
    ''' after saving.
    ''' </summary>
    Public WithEvents PCD_Events As PCDLRN.ApplicationObjectEvents
    Dim PCD_App As PCDLRN.Application
    Dim PCD_Part As PCDLRN.PartProgram
    Dim PCD_Parts As PCDLRN.PartPrograms
    ''' <summary>
    ''' PC-DMIS window visibility, captured at the start of a run and restored when the run ends, on
    ''' Stop and on close.
    ''' </summary>
    Dim PCDMISVisible As Boolean
    Dim ResourceStrings1 As String
    Dim ResourceStrings2 As String
    Dim DialogFolderBrowser As New OpenFolderDialog
    ''' <summary>
    ''' Shared between the worker and the Stop handler; Stop uses it to know which destination
    ''' routine was in progress when the run was aborted.
    ''' </summary>
    Dim DestinationFullFileName As String
    ''' <summary>
    ''' Lines of Log.log as read at the start of a run; PartProgramConverted searches them to skip
    ''' routines already handled.
    ''' </summary>
    Dim LogFileInformations As New List(Of String)
    ''' <summary>
    ''' Message box captured by the event handler and dismissed later by MyTimer_Tick, so it must
    ''' stay set until the tick fires.
    ''' </summary>
    Private MyPCDMessageBox As PCDLRN.PCDMessageBox
    Private WithEvents MyTimer As Windows.Forms.Timer

#End Region

#Region "Form actions"

    Private Sub frmHaupt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a running PCDLRN process the app shows a message and End terminates it, so every
        ' later handler can assume PCD_App is set.
        If ProzesGestartet("PCDLRN") Then
            Dim RootFolder As String = Application.StartupPath

            If Strings.Right(RootFolder, 1) <> "\" Then
                RootFolder = RootFolder & "\"
            End If

            PCD_App = GetObject("", "PCDLRN.Application")

            ' A temporary program is added so that the active program has a command on which
            ' SolveExpression can evaluate; it is closed again once both strings are read.
            PCD_Part = PCD_App.PartPrograms.Add(RootFolder & "Dummy.prg", PCDLRN.UNITTYPE.MM, "OFFLINE", "REFERENZ")

            Dim PCDCMDS As PCDLRN.Commands = PCD_App.ActivePartProgram.Commands
            ' Item(1) is the first command of the active program, which is taken to be the program
            ' added just above.
            Dim PCDCMD As PCDLRN.Command = PCDCMDS.Item(1)

            ResourceStrings1 = PCDCMD.SolveExpression("GETSETTING(""LANGSTR(3537)"")").StringValue 'folder %1 doesn't exist or access denied; %2 - errors log file path 
            ResourceStrings2 = PCDCMD.SolveExpression("GETSETTING(""LANGSTR(64459)"")").StringValue 'This feature requires a valid license key to operate.

            PCD_Part.Close()
            Thread.Sleep(200)

            Me.Text = Me.Text & " to PC-DMIS " & PCD_App.VersionString

            ' Initial visibility, restored if the form closes without a run having captured a
            ' newer value.
            PCDMISVisible = PCD_App.Visible

            tbxSourceFolder.Text = My.Settings.SourceFolder
            txtDestinationFolder.Text = My.Settings.DestinationFolder

            chkWithSubFolders.Checked = My.Settings.WithSubFolders
            chkConvertWithCADs.Checked = My.Settings.ConvertWithCADs

            ' The text boxes show "..." when no folder has been chosen. Convert is enabled only
            ' when both folders exist; no IsAlive check is needed yet because no run can have
            ' started.
            If txtDestinationFolder.Text <> "..." And tbxSourceFolder.Text <> "..." Then
                butConvert.Enabled = (IO.Directory.Exists(tbxSourceFolder.Text) And IO.Directory.Exists(txtDestinationFolder.Text))
            Else
                butConvert.Enabled = False
            End If
        Else
            MsgBox("PC-DMIS has to be start!!!", MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "PC-DMIS doesn't start")
            End
        End If
    End Sub

    ''' <summary>
    ''' Aborts a running worker, persists the folder and checkbox settings, and restores PC-DMIS
    ''' visibility only if the process still exists; End then terminates the whole application.
    ''' </summary>
    Private Sub frmHaupt_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If ConvertMeasurementRoutines_.IsAlive = True Then
            ConvertMeasurementRoutines_.Abort()
        End If
        My.Settings.Save()

        If ProzesGestartet("PCDLRN") Then
            PCD_App.Visible = PCDMISVisible
        End If
        End
    End Sub

#End Region

#Region "Convertation"

    ''' <summary>
    ''' Lets the user pick the source folder, rejecting the destination folder and C:\, then
    ''' re-evaluates whether Convert may be enabled.
    ''' </summary>
    Private Sub butSourceFolder_Click(sender As Object, e As EventArgs) Handles butSourceFolder.Click
        DialogFolderBrowser = New OpenFolderDialog

        If IO.Directory.Exists(My.Settings.SourceFolder) Then
            DialogFolderBrowser.InitialDirectory = My.Settings.SourceFolder
        End If

        Dim Result As DialogResult = DialogFolderBrowser.ShowDialog()

        If Result = Windows.Forms.DialogResult.OK Then

            ' The chosen folder may not equal the other folder, which is stored with a trailing
            ' separator, or the C:\ root.
            Select Case My.Settings.DestinationFolder = DialogFolderBrowser.SelectedPath Or My.Settings.DestinationFolder = DialogFolderBrowser.SelectedPath & IO.Path.DirectorySeparatorChar Or DialogFolderBrowser.SelectedPath = "C:\"
                Case True
                    MsgBox("Source folder can't be equals destination or C:\ folder!!!", MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
                Case False
                    ' The stored folder always ends in the directory separator ("\" on Windows). Both
                    ' the path mapping and the "Log.log" concatenation depend on that.
                    Select Case Strings.Right(DialogFolderBrowser.SelectedPath, 1) <> IO.Path.DirectorySeparatorChar
                        Case True
                            ' Example: picking D:\In stores "D:\In\", while a drive root such as
                            ' "D:\" already ends in the separator and is stored as it is.
                            My.Settings.SourceFolder = DialogFolderBrowser.SelectedPath & IO.Path.DirectorySeparatorChar
                        Case False
                            My.Settings.SourceFolder = DialogFolderBrowser.SelectedPath
                    End Select

                    tbxSourceFolder.Text = My.Settings.SourceFolder

                    If tbxSourceFolder.Text <> "..." And txtDestinationFolder.Text <> "..." Then
                        ' Not ConvertMeasurementRoutines_.IsAlive keeps Convert disabled while a
                        ' run is in progress, even if both folders exist.
                        butConvert.Enabled = (IO.Directory.Exists(tbxSourceFolder.Text) And IO.Directory.Exists(txtDestinationFolder.Text)) And Not ConvertMeasurementRoutines_.IsAlive
                    Else
                        butConvert.Enabled = False
                    End If
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Mirror of the source handler: the destination may not equal the source folder or C:\, and it
    ''' is stored with a trailing separator.
    ''' </summary>
    Private Sub butDestinationFolder_Click(sender As Object, e As EventArgs) Handles butDestinationFolder.Click
        DialogFolderBrowser = New OpenFolderDialog

        If IO.Directory.Exists(My.Settings.DestinationFolder) Then
            DialogFolderBrowser.InitialDirectory = My.Settings.DestinationFolder
        End If

        Dim Result As DialogResult = DialogFolderBrowser.ShowDialog()

        If Result = Windows.Forms.DialogResult.OK Then

            Select Case My.Settings.SourceFolder = DialogFolderBrowser.SelectedPath Or My.Settings.SourceFolder = DialogFolderBrowser.SelectedPath & IO.Path.DirectorySeparatorChar Or DialogFolderBrowser.SelectedPath = "C:\"
                Case True
                    MsgBox("Destination folder can't be equals source or C:\ folder!!!", MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
                Case False
                    Select Case Strings.Right(DialogFolderBrowser.SelectedPath, 1) <> IO.Path.DirectorySeparatorChar
                        Case True
                            My.Settings.DestinationFolder = DialogFolderBrowser.SelectedPath & IO.Path.DirectorySeparatorChar
                        Case False
                            My.Settings.DestinationFolder = DialogFolderBrowser.SelectedPath
                    End Select

                    txtDestinationFolder.Text = My.Settings.DestinationFolder

                    If txtDestinationFolder.Text <> "..." And tbxSourceFolder.Text <> "..." Then
                        butConvert.Enabled = (IO.Directory.Exists(tbxSourceFolder.Text) And IO.Directory.Exists(txtDestinationFolder.Text)) And Not ConvertMeasurementRoutines_.IsAlive
                    Else
                        butConvert.Enabled = False
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Maps the destination path back to its source path and returns True if any log line contains
    ''' it, compared case-insensitively. A "success" line and a "fail" line both count. An empty
    ''' list returns False. Example: destination D:\Out\A\x.prg with source C:\In\ and destination
    ''' D:\Out\ becomes C:\In\A\x.prg, which the line "C:\In\A\x.prg&lt;tab&gt;|&lt;tab&gt;success"
    ''' contains, so the result is True.
    ''' </summary>
    Private Function PartProgramConverted(LogFileInformations As List(Of String), DestinationFullFileName As String) As Boolean
        Dim CheckedString As String = String.Empty

        For index As Integer = 0 To LogFileInformations.Count - 1
            CheckedString = DestinationFullFileName.Replace(My.Settings.DestinationFolder, My.Settings.SourceFolder)

            If LogFileInformations(index).ToUpper.Contains(CheckedString.ToUpper) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub butConvert_Click(sender As Object, e As EventArgs) Handles butConvert.Click
        ' Convert stays disabled while a run is in progress; the run's end and Stop enable it again.
        butConvert.Enabled = False
        butStopConvertation.Enabled = True
        PCD_App.Visible = PCDMISVisible
        ' A fresh Thread is created each time because a Thread object that has finished cannot be
        ' started again.
        ConvertMeasurementRoutines_ = New System.Threading.Thread(AddressOf ConvertMeasurementRoutines)
        ConvertMeasurementRoutines_.Start()
    End Sub

    Sub ConvertMeasurementRoutines()
        ' Reset on every run so that log lines added by earlier runs are read again from the file.
        LogFileInformations = New List(Of String)
        Dim FileNr As Integer

        ' Reads the existing log with VB file-number I/O; each line has the form "source
        ' path<tab>|<tab>result".
        If IO.File.Exists(My.Settings.DestinationFolder & "Log.log") = True Then
            FileNr = FreeFile()

            FileOpen(FileNr, My.Settings.DestinationFolder & "Log.log", OpenMode.Input)

            While Not EOF(FileNr)
                LogFileInformations.Add(LineInput(FileNr))
            End While

            FileClose(FileNr)
        End If

        ' Returns full paths, with extension, of *.prg files under the source folder, including
        ' subfolders only when WithSubFolders is set; paths containing ^ or ~ are excluded.
        Dim SourceMeasurementRoutines = DirDurchsuchen("c:\windows\", "*.prg", My.Settings.SourceFolder, True, True, Not My.Settings.WithSubFolders)
        DestinationFullFileName = String.Empty
        PCD_Parts = PCD_App.PartPrograms

        ' Closes every open program, so that during the run the active program is the routine this
        ' loop opened; Stop relies on that when it closes ActivePartProgram.
        PCD_Parts.CloseAll()
        Thread.Sleep(500)

        PCDMISVisible = PCD_App.Visible
        ' Visibility is captured before hiding, so the end of the run and Stop can restore the
        ' user's original state.
        PCD_App.Visible = False


        For index As Integer = 0 To SourceMeasurementRoutines.Count - 1
            ' This relies on both folder settings ending in the directory separator, which the
            ' browse handlers ensure.
            DestinationFullFileName = SourceMeasurementRoutines(index).Replace(My.Settings.SourceFolder, My.Settings.DestinationFolder)

            If PartProgramConverted(LogFileInformations, DestinationFullFileName) = False Then
                ' This method runs on a worker thread, so label updates are marshalled to the UI thread.
                If Me.InvokeRequired Then
                    Me.Invoke(New Action(Sub() lblCurConvertionInfo.Text = Path.GetFileName(SourceMeasurementRoutines(index))))
                Else
                    lblCurConvertionInfo.Text = Path.GetFileName(SourceMeasurementRoutines(index))
                End If

                ' Creates the destination subfolder that mirrors the source routine's folder when
                ' it does not exist yet.
                If IO.Directory.Exists(Path.GetDirectoryName(DestinationFullFileName)) = False Then
                    MkDir(Path.GetDirectoryName(DestinationFullFileName))
                End If

                ' PC-DMIS opens and saves only the copy, so the source routine itself is never
                ' opened.
                FileCopy(SourceMeasurementRoutines(index), DestinationFullFileName)

                ' The CAD file is the sibling with the same base name and a .CAD extension; it is
                ' copied next to the destination routine under the matching name.
                If My.Settings.ConvertWithCADs = True Then
                    Dim CADSourcePath = Path.GetDirectoryName(SourceMeasurementRoutines(index))

                    If Strings.Right(CADSourcePath, 1) <> "\" Then
                        CADSourcePath = CADSourcePath & "\"
                    End If

                    CADSourcePath = CADSourcePath & Path.GetFileNameWithoutExtension(SourceMeasurementRoutines(index))

                    If IO.File.Exists(CADSourcePath & ".CAD") Then
                        Dim CADDestinationPath As String = Path.ChangeExtension(DestinationFullFileName, ".CAD")
                        FileCopy(CADSourcePath & ".CAD", CADDestinationPath)
                    End If
                End If

                Thread.Sleep(200)
                ' Events are attached before Open so that message boxes raised while the routine
                ' loads are seen by the handler.
                PCD_Events = PCD_App.ApplicationEvents
                Thread.Sleep(100)

                ' A Nothing result is treated as a failed open and logged as "fail" instead of
                ' being saved.
                PCD_Part = PCD_Parts.Open(DestinationFullFileName, "OFFLINE")
                Thread.Sleep(200)
                If IsNothing(PCD_Part) = False Then
                    PCD_Part.Save
                    PCD_Part.Close
                    PCD_Events = Nothing

                    Thread.Sleep(200)

                    FileNr = FreeFile()

                    FileOpen(FileNr, My.Settings.DestinationFolder & "Log.log", OpenMode.Append)

                    ' Same format that PartProgramConverted later searches, so this routine is
                    ' skipped on the next run.
                    PrintLine(FileNr, SourceMeasurementRoutines(index) & vbTab & "|" & vbTab & "success")

                    FileClose(FileNr)
                Else
                    FileNr = FreeFile()

                    FileOpen(FileNr, My.Settings.DestinationFolder & "Log.log", OpenMode.Append)

                    PrintLine(FileNr, SourceMeasurementRoutines(index) & vbTab & "|" & vbTab & "fail")

                    FileClose(FileNr)
                End If

                ' Runs after both success and failure, deleting the ^ and ~ side files and, when
                ' CADs are not converted, any .cad file beside the destination routine.
                KillAdditionalFiles(DestinationFullFileName)
            End If
        Next

        PCD_App.Visible = PCDMISVisible
        PCD_Events = Nothing
        Thread.Sleep(100)

        ' Shows the finished log with its associated program.
        OpenWithAssociatedProgram(My.Settings.DestinationFolder & "Log.log")

        DestinationFullFileName = String.Empty
        
        ' The UI reset runs on the UI thread while the worker waits in Invoke, so the worker is
        ' still alive there and the IsAlive check passes.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(
                Sub()
                    lblCurConvertionInfo.Text = String.Empty
                    butStopConvertation.Enabled = False
                    butConvert.Enabled = True

                    If ConvertMeasurementRoutines_.IsAlive = True Then
                        ConvertMeasurementRoutines_.Abort()
                    End If
                End Sub
            ))
        Else
            lblCurConvertionInfo.Text = String.Empty
            butStopConvertation.Enabled = False
            butConvert.Enabled = True

            If ConvertMeasurementRoutines_.IsAlive = True Then
                ConvertMeasurementRoutines_.Abort()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for an empty path. Example: D:\Out\A\x.prg removes D:\Out\A\x.prg^ and
    ''' D:\Out\A\x.prg~, and removes D:\Out\A\x.cad when ConvertWithCADs is off. Attributes are set
    ''' to normal before each Kill so that read-only files can also be deleted.
    ''' </summary>
    Private Sub KillAdditionalFiles(sDestinationFullFileName As String)
        If sDestinationFullFileName <> String.Empty Then
            If IO.File.Exists(sDestinationFullFileName & "^") = True Then
                SetAttr(sDestinationFullFileName & "^", vbNormal)
                Kill(sDestinationFullFileName & "^")
            End If

            If IO.File.Exists(sDestinationFullFileName & "~") = True Then
                SetAttr(sDestinationFullFileName & "~", vbNormal)
                Kill(sDestinationFullFileName & "~")
            End If

            Dim CADDestinationPath As String = Path.GetDirectoryName(sDestinationFullFileName)

            If Strings.Right(CADDestinationPath, 1) <> "\" Then
                CADDestinationPath = CADDestinationPath & "\"
            End If

            If My.Settings.ConvertWithCADs = False Then
                If IO.File.Exists(CADDestinationPath & Path.GetFileNameWithoutExtension(sDestinationFullFileName) & ".cad") Then
                    SetAttr(CADDestinationPath & Path.GetFileNameWithoutExtension(sDestinationFullFileName) & ".cad", vbNormal)
                    Kill(CADDestinationPath & Path.GetFileNameWithoutExtension(sDestinationFullFileName) & ".cad")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Aborts the worker, then closes any program still open. The routine in progress is logged as
    ''' "success", so the next run skips it, and its side files are removed. Finally the UI and
    ''' PC-DMIS visibility are restored.
    ''' </summary>
    Private Sub butStopConvertation_Click(sender As Object, e As EventArgs) Handles butStopConvertation.Click
        If ConvertMeasurementRoutines_.IsAlive = True Then
            ConvertMeasurementRoutines_.Abort()
        End If

        If IsNothing(PCD_App.ActivePartProgram) = False Then
            PCD_App.ActivePartProgram.Close
            Thread.Sleep(100)

            ' Rebuilds the source path from the destination path, the same mapping that
            ' PartProgramConverted uses.
            Dim SourceMeasurementRoutine As String = DestinationFullFileName.Replace(My.Settings.DestinationFolder, My.Settings.SourceFolder)

            Dim FileNr As Integer = FreeFile()

            FileOpen(FileNr, My.Settings.DestinationFolder & "Log.log", OpenMode.Append)

            PrintLine(FileNr, SourceMeasurementRoutine & vbTab & "|" & vbTab & "success")

            FileClose(FileNr)

            KillAdditionalFiles(DestinationFullFileName)

            DestinationFullFileName = String.Empty
        End If

        PCD_App.Visible = PCDMISVisible

        If Me.InvokeRequired Then
            Me.Invoke(New Action(
                Sub()
                    lblCurConvertionInfo.Text = String.Empty
                    butStopConvertation.Enabled = False
                    butConvert.Enabled = True
                End Sub
            ))
        Else
            lblCurConvertionInfo.Text = String.Empty
            butStopConvertation.Enabled = False
            butConvert.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one process with the given name exists; any exception while
    ''' listing processes gives False.
    ''' </summary>
    Function ProzesGestartet(ByVal ProzesID As String) As Boolean

        Try

            ' Alle verfügbaren Prozesse abrufen

            Dim TempProzesse As Process()

            TempProzesse = Process.GetProcessesByName(ProzesID)

            ' Anhand der Anzahl der Prozesse kann ermittelt werden, ob die Anwendung bereits

            If TempProzesse.Length > 0 Then

                Return True

            Else

                Return False

            End If

        Catch

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Lists files matching strKuerzel in strSuchOrdner, recursively unless SearchTopLevelOnly is
    ''' set. FullName returns full paths; otherwise it returns file names, with or without extension
    ''' according to WithExtension. A missing folder or any exception gives an empty list.
    ''' </summary>
    Public Function DirDurchsuchen(ByVal strPfad As String, ByVal strKuerzel As String, ByVal strSuchOrdner As String, Optional ByVal FullName As Boolean = False, Optional ByVal WithExtension As Boolean = False, Optional ByVal SearchTopLevelOnly As Boolean = True) As List(Of String)


        Try

            Dim lstRueckgabe As New List(Of String)


            If IO.Directory.Exists(strSuchOrdner) Then

                Select Case SearchTopLevelOnly

                    Case False

                        For Each strFile As String In My.Computer.FileSystem.GetFiles(strSuchOrdner, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, strKuerzel)

                            Select Case FullName

                                Case False

                                    Dim tmpStr As String = IO.Path.GetFileName(strFile)

                                    ' Split returns more than one part only when the separator
                                    ' occurs, so a name such as "a.prg^" (two parts) is skipped;
                                    ' only the file name is checked here.
                                    If Split(tmpStr, "^").Length <= 1 And Split(tmpStr, "~").Length <= 1 Then

                                        Select Case WithExtension

                                            Case False

                                                tmpStr = IO.Path.GetFileNameWithoutExtension(tmpStr)

                                            Case True

                                                tmpStr = tmpStr

                                        End Select

                                        lstRueckgabe.Add(tmpStr)

                                    End If


                                Case True


                                    Dim tmpStr As String = strFile

                                    ' With full paths the whole path is checked, so a ^ or ~ in
                                    ' any folder name also excludes the file.
                                    If Split(tmpStr, "^").Length <= 1 And Split(tmpStr, "~").Length <= 1 Then

                                        lstRueckgabe.Add(tmpStr)

                                    End If


                            End Select


                        Next

                    Case True


                        For Each strFile As String In My.Computer.FileSystem.GetFiles(strSuchOrdner, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, strKuerzel)


                            Select Case FullName

                                Case False

                                    Dim tmpStr As String = IO.Path.GetFileName(strFile)

                                    If Split(tmpStr, "^").Length <= 1 And Split(tmpStr, "~").Length <= 1 Then

                                        Select Case WithExtension

                                            Case False

                                                tmpStr = IO.Path.GetFileNameWithoutExtension(tmpStr)

                                            Case True

                                                tmpStr = tmpStr

                                        End Select


                                        lstRueckgabe.Add(tmpStr)

                                    End If


                                Case True


                                    Dim tmpStr As String = strFile

                                    If Split(tmpStr, "^").Length <= 1 And Split(tmpStr, "~").Length <= 1 Then

                                        lstRueckgabe.Add(tmpStr)

                                    End If


                            End Select


                        Next

                End Select

                Return lstRueckgabe

            End If

        Catch ex As Exception

        End Try


        Return New List(Of String)

    End Function

#End Region


#Region "Checkboxes events"

    ''' <summary>
    ''' Settings change immediately on click but are written to disk only by My.Settings.Save in
    ''' FormClosing.
    ''' </summary>
    Private Sub chkWithSubFolders_Click(sender As Object, e As EventArgs) Handles chkWithSubFolders.Click
        My.Settings.WithSubFolders = chkWithSubFolders.Checked
    End Sub

    Private Sub chkConvertWithCADs_Click(sender As Object, e As EventArgs) Handles chkConvertWithCADs.Click
        My.Settings.ConvertWithCADs = chkConvertWithCADs.Checked
    End Sub

#End Region

#Region "Open folder from textbox in right click charms"

    ''' <summary>
    ''' A new menu is built on every mouse press, but it is only shown for the right button. It is
    ''' disposed once it has closed, or at once when it isn't shown.
    ''' </summary>
    Private Sub tbxSourceFolder_MouseDown(sender As Object, e As MouseEventArgs) Handles tbxSourceFolder.MouseDown
        Dim Sub_Menu_Item As New ToolStripMenuItem("Open folder")
        Dim oMain_Menu = New ContextMenuStrip

        AddHandler Sub_Menu_Item.Click, AddressOf tbxSourceFolder_Click
        ' BeginInvoke defers Dispose until the Closed event has finished, instead of disposing the
        ' menu inside its own event.
        AddHandler oMain_Menu.Closed, Sub() BeginInvoke(New Action(AddressOf oMain_Menu.Dispose))

        oMain_Menu.Items.Add(Sub_Menu_Item)

        If e.Button = MouseButtons.Right Then
            oMain_Menu.Show(sender, e.Location)
        Else
            oMain_Menu.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Same menu as for the source box, but its item opens the destination folder.
    ''' </summary>
    Private Sub txtDestinationFolder_MouseDown(sender As Object, e As MouseEventArgs) Handles txtDestinationFolder.MouseDown
        Dim Sub_Menu_Item As New ToolStripMenuItem("Open folder")
        Dim oMain_Menu = New ContextMenuStrip

        AddHandler Sub_Menu_Item.Click, AddressOf txtDestinationFolder_Click
        AddHandler oMain_Menu.Closed, Sub() BeginInvoke(New Action(AddressOf oMain_Menu.Dispose))

        oMain_Menu.Items.Add(Sub_Menu_Item)

        If e.Button = MouseButtons.Right Then
            oMain_Menu.Show(sender, e.Location)
        Else
            oMain_Menu.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The sender is the menu item, whose ToString returns its text, so only the "Open folder" item
    ''' acts, and only when the folder exists.
    ''' </summary>
    Private Sub tbxSourceFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ClickedMenuItemString As String = sender.ToString

        Select Case ClickedMenuItemString
            Case "Open folder"
                If IO.Directory.Exists(tbxSourceFolder.Text) Then
                    OpenWithAssociatedProgram(tbxSourceFolder.Text)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Opens a document or folder with its associated program. Mono's shell execute never reaches
    ''' xdg-open on Unix, so the path is handed to xdg-open there.
    ''' </summary>
    Private Sub OpenWithAssociatedProgram(PathToOpen As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The path is wrapped in quotes so that a path containing spaces reaches xdg-open as a
            ' single argument.
            Process.Start("xdg-open", """" & PathToOpen & """")
        Else
            Process.Start(PathToOpen)
        End If
    End Sub

    Private Sub txtDestinationFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ClickedMenuItemString As String = sender.ToString

        Select Case ClickedMenuItemString
            Case "Open folder"
                If IO.Directory.Exists(txtDestinationFolder.Text) Then
                    OpenWithAssociatedProgram(txtDestinationFolder.Text)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

#End Region

#Region "PCDMIS events"

    ''' <summary>
    ''' Raised by PC-DMIS for each message box. It matches either a message containing the part of
    ''' the first string before its first "%" together with "(Schema:", or one containing the second
    ''' string. Only boxes that have an OK button are captured. Errors are swallowed so the handler
    ''' never throws back into PC-DMIS.
    ''' </summary>
    Private Sub PCD_Events_OnPCDMessageBoxOpen(ByVal PCDMessageBox As PCDLRN.PCDMessageBox) Handles PCD_Events.OnPCDMessageBoxOpen
        Try
            Dim resourceStringsOne = ResourceStrings1.Split("%"c)

            If (PCDMessageBox.Message.Contains(resourceStringsOne(0)) = True And PCDMessageBox.Message.Contains("(Schema:") = True) Or PCDMessageBox.Message.Contains(ResourceStrings2) = True Then
                If PCDMessageBox.HasButton(PCDLRN.ENUM_BUTTON_TYPE.BUTTON_TYPE_OK) = True Then
                    MyPCDMessageBox = PCDMessageBox

                    If Me.InvokeRequired Then
                        Me.Invoke(New Action(Sub()
                                                 ' The timer is created on the UI thread because a
                                                 ' Windows.Forms.Timer ticks through the message loop
                                                 ' of the thread that created it; a new timer
                                                 ' replaces the field on every matching box.
                                                 MyTimer = New Windows.Forms.Timer()
                                                 MyTimer.Interval = 100 '(1000 = 1 seconds)
                                                 MyTimer.Start()
                                             End Sub))
                    Else
                        MyTimer = New Windows.Forms.Timer()
                        MyTimer.Interval = 100 '(1000 = 1 seconds)
                        MyTimer.Start()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fires 100 ms after a match. It stops the timer first, so each match leads to a single
    ''' dismissal, then presses the shutdown button on the captured box; failures are ignored.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyTimer.Tick
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Sub()
                                         MyTimer.Stop()
                                     End Sub))
            Else
                MyTimer.Stop()
            End If

            MyPCDMessageBox.PressShutDownButton()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
