Imports System.IO
Imports System.Windows.Forms
Imports GTA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the scripts as the game does: a new stand-in world, LightScript.ini beside LightScript.dll,
''' and every script loaded through the host's loader.
''' </summary>
Friend Module Scripts
    Friend Function Start(Optional settings As String = "") As List(Of Script)
        ScriptHost.NewWorld()
        Dim dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LightScript.dll")
        File.WriteAllText(Path.ChangeExtension(dll, ".ini"), "[SETTINGS]" & vbLf & settings)
        Return ScriptHost.Load(dll)
    End Function

    ''' <summary>A key press as the Host makes it: the bound handlers, then one tick.</summary>
    Friend Sub Press(key As Keys)
        ScriptHost.Press(key)
        ScriptHost.Tick()
    End Sub

    Friend Sub Ticks(count As Integer)
        For i = 1 To count
            ScriptHost.Tick()
        Next
    End Sub

    Friend ReadOnly Property Character As Ped
        Get
            Return ScriptHost.Player.Character
        End Get
    End Property

    ''' <summary>Gives the ped that weapon with that ammo and makes it current, as the Host's weapon command.</summary>
    Friend Sub Arm(ped As Ped, weapon As Weapon, ammo As Integer)
        ped.Weapons(weapon).Ammo = ammo
        ped.Weapons.Current = ped.Weapons(weapon)
    End Sub

    Friend Function Lights(model As String) As [Object]()
        Return World.GetAllObjects(model)
    End Function

    ''' <summary>The light is attached to the ped at that offset from its position.</summary>
    Friend Sub AssertAttached(ped As Ped, x As Single, y As Single, z As Single, light As [Object])
        Assert.Same(ped, light.AttachedTo)
        Assert.True(light.Position.DistanceTo(ped.Position + New Vector3(x, y, z)) < 0.0001)
    End Sub
End Module
