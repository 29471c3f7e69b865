' Stand-in for the game: a console program that loads the scripts assembly, takes typed key presses
' and game actions one a line, runs ticks and prints what the scripts did (see README).
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports GTA

Module Program
    Sub Main(args As String())
        Dim scriptsPath = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LightScript.dll"))
        For Each script In ScriptHost.Load(scriptsPath)
            Console.WriteLine("started " & script.GetType().Name)
        Next
        Dim line = Console.ReadLine()
        While line IsNot Nothing AndAlso line.Trim() <> "quit"
            Try
                Run(line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
            Catch ex As Exception
                Console.WriteLine("cannot do """ & line & """: " & ex.Message)
            End Try
            For Each message In ScriptHost.Screen
                Console.WriteLine("screen: " & message)
            Next
            ScriptHost.Screen.Clear()
            line = Console.ReadLine()
        End While
    End Sub

    Private Sub Run(words As String())
        If words.Length = 0 Then Return
        Dim character = ScriptHost.Player.Character
        Select Case words(0).ToLowerInvariant()
            ' Game time moves only here and in the one tick after each key press below, one
            ' FrameLength per tick. Between input lines the clock stands still, while the game
            ' keeps running frames on its own.
            Case "tick"
                For i = 1 To If(words.Length > 1, Integer.Parse(words(1)), 1)
                    ScriptHost.Tick()
                Next
            Case "weapon"
                Dim weapon = character.Weapons(Parse(Of Weapon)(words(1)))
                weapon.Ammo = If(words.Length > 2, Integer.Parse(words(2)), 100)
                character.Weapons.Current = weapon
            Case "hold"
                ScriptHost.HeldKeys.Add(Parse(Of GameKey)(words(1)))
            Case "release"
                ScriptHost.HeldKeys.Remove(Parse(Of GameKey)(words(1)))
            Case "ped"
                Dim weapon = Parse(Of Weapon)(words(2))
                Dim ped = World.CreatePed(words(1), ReadPosition(words, 3))
                ped.Weapons(weapon).Ammo = 100
                ped.PedType = If(words.Contains("cop"), PedType.Cop, PedType.Civilian)
                ped.isOnScreen = Not words.Contains("offscreen")
                ped.isInVehicle = words.Contains("incar")
            Case "move"
                character.Position = ReadPosition(words, 1)
            Case "vehicle"
                If words(1) <> "on" AndAlso words(1) <> "off" Then Throw New FormatException("say on or off")
                character.isInVehicle = words(1) = "on"
            Case "anim"
                character.AnimSet = If(words(1) = "none", Nothing, words(1))
                character.AnimName = If(words(1) = "none", Nothing, words(2))
            Case "die"
                ' Only Health drops to zero here. There is no death sequence or respawn as in the
                ' game, so the player stays dead until Health is set again.
                character.Health = 0
            Case "show"
                Show()
            Case Else
                ScriptHost.Press(Parse(Of Keys)(words(0)))
                ScriptHost.Tick()
        End Select
    End Sub

    Private Function Parse(Of T)(word As String) As T
        Return CType([Enum].Parse(GetType(T), word, True), T)
    End Function

    Private Function ReadPosition(words As String(), first As Integer) As Vector3
        Return New Vector3(Single.Parse(words(first), CultureInfo.InvariantCulture),
                           Single.Parse(words(first + 1), CultureInfo.InvariantCulture),
                           Single.Parse(words(first + 2), CultureInfo.InvariantCulture))
    End Function

    Private Sub Show()
        Dim player = ScriptHost.Player
        Dim character = player.Character
        Console.WriteLine("time {0:00}:{1:00}, police helicopters {2}", ScriptHost.Hour, ScriptHost.Minute, If(ScriptHost.PoliceHelis, "on", "off"))
        Console.WriteLine("player {0} health {1}/{2} armour {3}/{4} weapon {5} ammo {6} wanted {7} helmet {8} invincible {9} never tired {10} ammo limit off {11}",
                          character.Model, character.Health, player.MaxHealth, character.Armor, player.MaxArmor, character.Weapons.Current.Type, character.Weapons.Current.Ammo,
                          player.WantedLevel, YesNo(character.Helmet), YesNo(character.Invincible), YesNo(player.NeverGetsTired), YesNo(Game.DisableMaxAmmoLimit))
        For Each ped In ScriptHost.Peds
            If ped Is character Then Continue For
            Console.WriteLine("ped {0} {1}{2} at {3} weapon {4} ammo {5} health {6} armour {7} helmet {8} invincible {9} in group {10}",
                              Name(ped), ped.Model, If(ped.PedType = PedType.Cop, " cop", ""), Place(ped.Position), ped.Weapons.Current.Type,
                              ped.Weapons.Current.Ammo, ped.Health, ped.Armor, YesNo(ped.Helmet), YesNo(ped.Invincible), YesNo(ped.isInGroup))
        Next
        For Each obj In ScriptHost.Objects
            Console.WriteLine("object {0} at {1} visible {2} attached to {3}", obj.Model, Place(obj.Position), YesNo(obj.Visible),
                              If(obj.AttachedTo Is Nothing, "nothing", Name(obj.AttachedTo)))
        Next
    End Sub

    Private Function Name(ped As Ped) As String
        Return If(ped Is ScriptHost.Player.Character, "player", "#" & ScriptHost.Peds.IndexOf(ped))
    End Function

    Private Function Place(position As Vector3) As String
        Return String.Format(CultureInfo.InvariantCulture, "({0:0.00}, {1:0.00}, {2:0.00})", position.X, position.Y, position.Z)
    End Function

    Private Function YesNo(value As Boolean) As String
        Return If(value, "yes", "no")
    End Function
End Module
