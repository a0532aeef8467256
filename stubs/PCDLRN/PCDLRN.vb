' Stand-in for PCDLRN, the automation library of a running PC-DMIS. PC-DMIS is a host program and
' is not rebuilt here: this plain stand-in holds only the members the converter calls, so that its
' code runs without PC-DMIS. A routine is a text file; each line "MESSAGE <text>" in it shows a
' message box while the routine is opened.

Public Enum UNITTYPE
    MM
End Enum

Public Enum ENUM_BUTTON_TYPE
    BUTTON_TYPE_OK
End Enum

''' <summary>
''' The running PC-DMIS, as GetObject("", "PCDLRN.Application") finds it by its full name.
''' </summary>
Public Class Application

    Friend Active As PartProgram

    Public ReadOnly Property PartPrograms As PartPrograms
    Public ReadOnly Property ApplicationEvents As New ApplicationObjectEvents
    Public ReadOnly Property VersionString As String = "2026.1"
    Public Property Visible As Boolean = True

    Public Sub New()
        PartPrograms = New PartPrograms(Me)
    End Sub

    Public ReadOnly Property ActivePartProgram As PartProgram
        Get
            Return Active
        End Get
    End Property

End Class

Public Class PartPrograms

    Private ReadOnly App As Application

    Friend Sub New(App As Application)
        Me.App = App
    End Sub

    Public Function Add(FileName As String, Units As UNITTYPE, Machine As String, Probe As String) As PartProgram
        App.Active = New PartProgram(App, FileName)
        Return App.Active
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing or empty routine. Else the routine becomes the active one, and
    ''' Open waits at each message box, as a modal dialog does, until its button is pressed.
    ''' </summary>
    Public Function Open(FileName As String, Machine As String) As PartProgram
        If Not IO.File.Exists(FileName) OrElse New IO.FileInfo(FileName).Length = 0 Then
            Return Nothing
        End If

        Dim Opened = Add(FileName, UNITTYPE.MM, Machine, String.Empty)

        For Each Line In IO.File.ReadAllLines(FileName)
            If Line.StartsWith("MESSAGE ") Then
                Dim Box As New PCDMessageBox(Line.Substring("MESSAGE ".Length))
                App.ApplicationEvents.Show(Box)
                Box.Pressed.WaitOne()
            End If
        Next

        Return Opened
    End Function

    Public Sub CloseAll()
        App.Active = Nothing
    End Sub

End Class

Public Class PartProgram

    Private ReadOnly App As Application
    Private ReadOnly FileName As String

    Public ReadOnly Property Commands As New Commands

    Friend Sub New(App As Application, FileName As String)
        Me.App = App
        Me.FileName = FileName
    End Sub

    ''' <summary>
    ''' Writes the routine back as the current version and leaves the file as it was beside it as
    ''' "<file>~".
    ''' </summary>
    Public Sub Save()
        Dim Lines As New List(Of String)(IO.File.ReadAllLines(FileName))

        If Lines.Count > 0 AndAlso Lines(0).StartsWith("VERSION ") Then
            Lines.RemoveAt(0)
        End If

        Lines.Insert(0, "VERSION " & App.VersionString)
        IO.File.Copy(FileName, FileName & "~", True)
        IO.File.WriteAllLines(FileName, Lines)
    End Sub

    Public Sub Close()
        If App.Active Is Me Then
            App.Active = Nothing
        End If
    End Sub

End Class

Public Class Commands

    Public Function Item(Index As Integer) As Command
        Return New Command
    End Function

End Class

Public Class Command

    ''' <summary>
    ''' The stand-in's own language table, read by GETSETTING("LANGSTR(n)").
    ''' </summary>
    Private Shared ReadOnly LanguageStrings As New Dictionary(Of Integer, String) From {
        {3537, "folder %1 doesn't exist or access denied; %2 - errors log file path"},
        {64459, "This feature requires a valid license key to operate."}
    }

    Public Function SolveExpression(Expression As String) As ExpressionValue
        Dim Found = Text.RegularExpressions.Regex.Match(Expression, "^GETSETTING\(""LANGSTR\((\d+)\)""\)$")
        Dim Value As String = String.Empty

        If Found.Success Then
            LanguageStrings.TryGetValue(CInt(Found.Groups(1).Value), Value)
        End If

        Return New ExpressionValue With {.StringValue = Value}
    End Function

End Class

Public Class ExpressionValue

    Public Property StringValue As String

End Class

Public Class ApplicationObjectEvents

    Public Event OnPCDMessageBoxOpen(PCDMessageBox As PCDMessageBox)

    Friend Sub Show(Box As PCDMessageBox)
        RaiseEvent OnPCDMessageBoxOpen(Box)
    End Sub

End Class

Public Class PCDMessageBox

    Friend ReadOnly Pressed As New Threading.ManualResetEvent(False)

    Public ReadOnly Property Message As String

    Friend Sub New(Message As String)
        Me.Message = Message
    End Sub

    Public Function HasButton(Button As ENUM_BUTTON_TYPE) As Boolean
        Return Button = ENUM_BUTTON_TYPE.BUTTON_TYPE_OK
    End Function

    Public Sub PressShutDownButton()
        Pressed.Set()
    End Sub

End Class
