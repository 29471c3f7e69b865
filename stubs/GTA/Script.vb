' Stand-in for the game's .NET script hook: the Script base class, its settings file and its timer.
' The game itself cannot be had here; ScriptHost (World.vb) does its part.
Imports System.IO
Imports System.Windows.Forms

Public Delegate Sub KeyPressDelegate()

''' <summary>
''' Base of every script. The host constructs each subclass it finds, calls the handlers bound to a
''' pressed key and raises Tick once a frame.
''' </summary>
Public MustInherit Class Script
    Friend ReadOnly Bindings As New List(Of KeyValuePair(Of Keys, KeyPressDelegate))

    Public ReadOnly Property Player As Player
    ''' <summary>The SETTINGS come from the ini file beside the scripts assembly, with its name.</summary>
    Public ReadOnly Property Settings As SettingsFile

    Public Event Tick As EventHandler

    Protected Sub New()
        Player = ScriptHost.Player
        Settings = New SettingsFile(Path.ChangeExtension(Me.GetType().Assembly.Location, ".ini"))
    End Sub

    Public Sub BindKey(key As Keys, handler As KeyPressDelegate)
        Bindings.Add(New KeyValuePair(Of Keys, KeyPressDelegate)(key, handler))
    End Sub

    Public Function Exists(ped As Ped) As Boolean
        Return ped IsNot Nothing
    End Function

    Public Function Exists(obj As [Object]) As Boolean
        Return obj IsNot Nothing AndAlso Not obj.Deleted
    End Function

    ''' <summary>The script pauses; the game clock goes on by that many milliseconds.</summary>
    Public Sub Wait(milliseconds As Integer)
        ScriptHost.Clock += milliseconds
    End Sub

    Friend Sub RaiseTick()
        RaiseEvent Tick(Me, EventArgs.Empty)
    End Sub
End Class

''' <summary>
''' An ini file: [SECTION] lines and name=value entries, names and sections matched without regard
''' to case. Each getter returns the default when the entry is missing or does not parse.
''' </summary>
Public Class SettingsFile
    Private ReadOnly values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(fileName As String)
        If Not File.Exists(fileName) Then Return
        Dim section = ""
        For Each rawLine In File.ReadAllLines(fileName)
            Dim line = rawLine.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                section = line.Substring(1, line.Length - 2).Trim()
            ElseIf line.Contains("=") AndAlso Not line.StartsWith(";") Then
                Dim at = line.IndexOf("="c)
                values(section & "|" & line.Substring(0, at).Trim()) = line.Substring(at + 1).Trim()
            End If
        Next
    End Sub

    Public Function GetValueString(name As String, section As String, defaultValue As String) As String
        Dim value As String = Nothing
        Return If(values.TryGetValue(section & "|" & name, value), value, defaultValue)
    End Function

    Public Function GetValueInteger(name As String, section As String, defaultValue As Integer) As Integer
        Dim value As Integer
        Return If(Integer.TryParse(GetValueString(name, section, Nothing), value), value, defaultValue)
    End Function

    Public Function GetValueKey(name As String, section As String, defaultValue As Keys) As Keys
        Dim value As Keys
        Return If([Enum].TryParse(GetValueString(name, section, Nothing), True, value), value, defaultValue)
    End Function
End Class

''' <summary>Counts milliseconds of game time from its last Start until Stop.</summary>
Public Class Timer
    Private startedAt As Integer
    Private stoppedAt As Integer
    Private running As Boolean

    Public Sub Start()
        startedAt = ScriptHost.Clock
        running = True
    End Sub

    Public Sub [Stop]()
        stoppedAt = ScriptHost.Clock
        running = False
    End Sub

    Public ReadOnly Property ElapsedTime As Integer
        Get
            Return If(running, ScriptHost.Clock, stoppedAt) - startedAt
        End Get
    End Property
End Class
