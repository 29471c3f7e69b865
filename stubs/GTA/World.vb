' Stand-in for the game's .NET script hook: the shared world, the game, the natives the scripts call,
' and the host's part (ScriptHost), which loads the scripts and drives them as the game would.
Imports System.Reflection
Imports System.Windows.Forms

Public NotInheritable Class World
    Public Shared Function GetAllPeds() As Ped()
        Return ScriptHost.Peds.ToArray()
    End Function

    Public Shared Function GetAllObjects(model As Model) As [Object]()
        Return ScriptHost.Objects.Where(Function(obj) obj.Model = model).ToArray()
    End Function

    Public Shared Function CreatePed(model As Model, position As Vector3) As Ped
        Dim ped As New Ped(model, position)
        ScriptHost.Peds.Add(ped)
        Return ped
    End Function

    Public Shared Function CreateObject(model As Model, position As Vector3) As [Object]
        Dim obj As New [Object](model, position)
        ScriptHost.Objects.Add(obj)
        Return obj
    End Function

    Public Shared Sub UnlockDayTime()
        ScriptHost.DayTimeLocked = False
    End Sub
End Class

Public NotInheritable Class Game
    Public Shared Property DisableMaxAmmoLimit As Boolean

    Public Shared Function isGameKeyPressed(key As GameKey) As Boolean
        Return ScriptHost.HeldKeys.Contains(key)
    End Function
End Class

Namespace Native
    Public NotInheritable Class [Function]
        Public Shared Sub [Call](name As String, ParamArray args() As Object)
            Run(name, args)
        End Sub

        Public Shared Function [Call](Of T)(name As String, ParamArray args() As Object) As T
            Return CType(Run(name, args), T)
        End Function

        Private Shared Function Run(name As String, args() As Object) As Object
            Select Case name
                Case "PRINT_STRING_WITH_LITERAL_STRING_NOW"
                    ScriptHost.Screen.Add(CStr(args(1)))
                Case "SET_TIME_OF_DAY"
                    ScriptHost.Hour = CInt(args(0))
                    ScriptHost.Minute = CInt(args(1))
                Case "SWITCH_POLICE_HELIS"
                    ScriptHost.PoliceHelis = CBool(args(0))
                Case "IS_CHAR_PLAYING_ANIM"
                    Dim ped = CType(args(0), Ped)
                    Return ped.AnimSet = CStr(args(1)) AndAlso ped.AnimName = CStr(args(2))
            End Select
            Return Nothing
        End Function
    End Class
End Namespace

''' <summary>
''' The game's part: one shared world, the scripts it loaded, key presses and ticks.
''' </summary>
Public NotInheritable Class ScriptHost
    ''' <summary>Game time that one tick takes, in milliseconds.</summary>
    Public Const FrameLength As Integer = 50

    Public Shared Clock As Integer
    Public Shared Hour As Integer
    Public Shared Minute As Integer
    Public Shared DayTimeLocked As Boolean
    Public Shared PoliceHelis As Boolean
    Public Shared Player As Player
    ''' <summary>Texts the scripts put on screen, oldest first.</summary>
    Public Shared ReadOnly Screen As New List(Of String)
    Public Shared ReadOnly HeldKeys As New HashSet(Of GameKey)
    Public Shared ReadOnly Peds As New List(Of Ped)
    Public Shared ReadOnly Objects As New List(Of [Object])
    Public Shared ReadOnly Scripts As New List(Of Script)

    Shared Sub New()
        NewWorld()
    End Sub

    ''' <summary>Noon, helicopters on, the player alone and unarmed at the origin, no scripts.</summary>
    Public Shared Sub NewWorld()
        Clock = 0
        Hour = 12
        Minute = 0
        DayTimeLocked = True
        PoliceHelis = True
        Game.DisableMaxAmmoLimit = False
        Screen.Clear()
        HeldKeys.Clear()
        Peds.Clear()
        Objects.Clear()
        Scripts.Clear()
        Player = New Player(World.CreatePed("PLAYER", New Vector3(0, 0, 0)))
    End Sub

    ''' <summary>Constructs every Script subclass of the assembly at that path, as the game does.</summary>
    Public Shared Function Load(path As String) As List(Of Script)
        Dim loaded As New List(Of Script)
        For Each type In Assembly.LoadFrom(path).GetTypes()
            If type.IsSubclassOf(GetType(Script)) AndAlso Not type.IsAbstract Then
                loaded.Add(CType(Activator.CreateInstance(type), Script))
            End If
        Next
        Scripts.AddRange(loaded)
        Return loaded
    End Function

    ''' <summary>Runs every handler bound to that key.</summary>
    Public Shared Sub Press(key As Keys)
        For Each script In Scripts.ToArray()
            For Each binding In script.Bindings.ToArray()
                If binding.Key = key Then binding.Value.Invoke()
            Next
        Next
    End Sub

    ''' <summary>One frame: the clock goes on and every script's Tick is raised.</summary>
    Public Shared Sub Tick()
        Clock += FrameLength
        For Each script In Scripts.ToArray()
            script.RaiseTick()
        Next
    End Sub
End Class
