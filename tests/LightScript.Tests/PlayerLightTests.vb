Imports System.Windows.Forms
Imports GTA
Imports Xunit

''' <summary>
''' Exercises the flashlight (light_1, key U) and laser-sight (light_2, key Y) scripts on a fresh
''' world. Presses and ticks drive the scripts, while HeldKeys and ped fields model held controls
''' and ped state. Each check reads world objects, their offset from the ped and their visibility.
''' </summary>
Public Class FlashlightPlayerTests
    <Fact>
    Public Sub ToggleKeyAttachesAFlashlightForAListedWeaponAndTheNextPressDeletesIt()
        Start()
        Arm(Character, Weapon.Rifle_M4, 50)
        Press(Keys.U)
        Dim light = Assert.Single(Lights("light_1"))
        ' Offsets are measured from the ped's position, so the M4 flashlight sits at (0.028, 0.02,
        ' -0.005).
        AssertAttached(Character, 0.028, 0.02, -0.005, light)
        Assert.True(light.Visible)

        Press(Keys.U)
        Assert.Empty(Lights("light_1"))

        ' The third press turns the toggle back on, yet while unarmed it creates no light.
        Arm(Character, Weapon.Unarmed, 1)
        Press(Keys.U)
        Assert.Empty(Lights("light_1"))
    End Sub

    <Fact>
    Public Sub RefreshKeyReplacesTheLightAndLeavesTheToggleOff()
        Start()
        Arm(Character, Weapon.Handgun_Glock, 50)
        Press(Keys.O)
        Arm(Character, Weapon.SMG_Uzi, 50)
        ' Only one light remains, at the Uzi offset, so the second press replaced the Glock light
        ' rather than adding another.
        Press(Keys.O)
        AssertAttached(Character, -0.25, -0.1, 0, Assert.Single(Lights("light_1")))

        ' Holding a move control after the refresh key deletes the light on the next tick instead
        ' of rebuilding it.
        ScriptHost.HeldKeys.Add(GameKey.MoveForward)
        ScriptHost.Tick()
        Assert.Empty(Lights("light_1"))
    End Sub

    <Fact>
    Public Sub EachTickRebuildsWhileMovingHidesInAVehicleOrOnThePhoneAndDeletesOnDeath()
        Start()
        Arm(Character, Weapon.Handgun_Glock, 50)
        Press(Keys.U)
        Arm(Character, Weapon.Shotgun_Baretta, 50)
        ScriptHost.HeldKeys.UnionWith({GameKey.MoveBackward, GameKey.EnterCar})
        ' While EnterCar is held, the tick keeps the light at the Glock offset (-0.22, -0.012, 0)
        ' and ignores the switch to the shotgun.
        ScriptHost.Tick()
        AssertAttached(Character, -0.22, -0.012, 0, Assert.Single(Lights("light_1")))
        ScriptHost.HeldKeys.Remove(GameKey.EnterCar)
        ' Releasing EnterCar lets the rebuild reach the Baretta offset (0.29, 0, -0.04).
        ScriptHost.Tick()
        Dim light = Assert.Single(Lights("light_1"))
        AssertAttached(Character, 0.29, 0, -0.04, light)
        ScriptHost.HeldKeys.Clear()

        Character.isInVehicle = True
        ' Hiding keeps the same object, which is why the held reference is checked rather than a
        ' fresh lookup.
        ScriptHost.Tick()
        Assert.False(light.Visible)
        Character.isInVehicle = False
        Character.AnimSet = "cellphone"
        Character.AnimName = "cellphone_in"
        ScriptHost.Tick()
        Assert.False(light.Visible)
        Character.AnimName = Nothing
        ScriptHost.Tick()
        Assert.True(light.Visible)

        Character.Health = 0
        ScriptHost.Tick()
        Assert.Empty(Lights("light_1"))
    End Sub

    <Fact>
    Public Sub AnEmptyWeaponDeletesTheLightThatMovingRebuiltInTheSameTick()
        Start()
        Arm(Character, Weapon.Rifle_AK47, 50)
        Press(Keys.U)
        Character.Weapons.Current.Ammo = 0
        ScriptHost.HeldKeys.Add(GameKey.MoveForward)
        ' Moving alone would rebuild the light, yet zero ammo ends the same tick with none.
        ScriptHost.Tick()
        Assert.Empty(Lights("light_1"))
    End Sub

    <Fact>
    Public Sub OffPressesDeleteNearFlashlightsOnlyButEveryLaserSight()
        Start()
        Arm(Character, Weapon.Handgun_Glock, 50)
        Dim farFlashlight = World.CreateObject("light_1", New Vector3(0.6, 0, 0))
        World.CreateObject("light_2", New Vector3(40, 0, 0))
        Press(Keys.U)
        Press(Keys.Y)
        ' With both toggles off, the unattached light_1 at x 0.6 survives the U press, but the Y
        ' press also removes the light_2 at x 40.
        Press(Keys.U)
        Press(Keys.Y)
        Assert.Equal({farFlashlight}, Lights("light_1"))
        Assert.Empty(Lights("light_2"))
    End Sub

    <Fact>
    Public Sub KeysBoundInTheIniFileReplaceTheDefaults()
        Start("Flashlight=F" & vbLf & "lasersight = g")
        Arm(Character, Weapon.Handgun_DesertEagle, 50)
        Press(Keys.U)
        ' Neither U nor Y creates a light here, so the lowercase, spaced lasersight entry replaces
        ' its default just as Flashlight=F does.
        Press(Keys.Y)
        Assert.Empty(Lights("light_1"))
        Assert.Empty(Lights("light_2"))
        Press(Keys.F)
        AssertAttached(Character, -0.2, -0.021, 0, Assert.Single(Lights("light_1")))
    End Sub
End Class

Public Class LasersightPlayerTests
    <Fact>
    Public Sub ToggleKeyAttachesALaserSightAtTheSniperOffsetsAndTheNextPressDeletesIt()
        Start()
        Arm(Character, Weapon.SniperRifle_Basic, 5)
        Press(Keys.Y)
        Dim light = Assert.Single(Lights("light_2"))
        AssertAttached(Character, -0.16, -0.025, 0.07, light)
        Assert.True(light.Visible)

        Press(Keys.Y)
        Assert.Empty(Lights("light_2"))
    End Sub

    <Fact>
    Public Sub OnceKeyReplacesTheLaserSightAndLeavesTheToggleOff()
        Start()
        Arm(Character, Weapon.Handgun_Glock, 50)
        Press(Keys.I)
        Arm(Character, Weapon.SniperRifle_M40A1, 5)
        Press(Keys.I)
        AssertAttached(Character, -0.03, -0.025, 0.05, Assert.Single(Lights("light_2")))

        ScriptHost.HeldKeys.Add(GameKey.Aim)
        ScriptHost.Tick()
        Assert.Empty(Lights("light_2"))
    End Sub

    <Fact>
    Public Sub EachTickRebuildsWhileSprintingOrAimingOutOfCoverAndHidesInAVehicle()
        Start()
        Arm(Character, Weapon.Handgun_Glock, 50)
        Press(Keys.Y)
        Arm(Character, Weapon.SMG_MP5, 50)
        ScriptHost.HeldKeys.UnionWith({GameKey.Sprint, GameKey.Cover})
        ' Cover acts as EnterCar did for the flashlight: while it is held, the laser stays at the
        ' Glock offset, and once released the laser moves to the MP5 offset (0.028, 0, -0.005).
        ScriptHost.Tick()
        AssertAttached(Character, -0.22, -0.012, 0, Assert.Single(Lights("light_2")))
        ScriptHost.HeldKeys.Remove(GameKey.Cover)
        ScriptHost.Tick()
        Dim light = Assert.Single(Lights("light_2"))
        AssertAttached(Character, 0.028, 0, -0.005, light)
        ScriptHost.HeldKeys.Clear()

        Character.isInVehicle = True
        ScriptHost.Tick()
        Assert.False(light.Visible)
        ' The vehicle only hid the laser, but zero ammo deletes it.
        Character.Weapons.Current.Ammo = 0
        ScriptHost.Tick()
        Assert.Empty(Lights("light_2"))
    End Sub
End Class
