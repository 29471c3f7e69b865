Imports System.Windows.Forms
Imports GTA
Imports Xunit

Public Class BodyguardTests
    ''' <summary>
    ''' World.GetAllPeds returns ScriptHost.Peds in creation order, so index 0 of the result is the
    ''' first guard spawned, and the tests below rely on that order.
    ''' </summary>
    Private Shared Function Guards() As Ped()
        Return World.GetAllPeds().Where(Function(p) p IsNot Character).ToArray()
    End Function

    <Fact>
    Public Sub SpawnKeyMakesAnArmedLitGroupMemberThreeUnitsAway()
        Start()
        Press(Keys.B)
        Dim guard = Assert.Single(Guards())
        Assert.True(guard.Model = "M_Y_Nhelipilot")
        ' The range allows for Single rounding in the cosine and sine of the spawn point, so a
        ' guard exactly 3 units away on the flat passes.
        Assert.InRange(guard.Position.DistanceTo(Character.Position), 2.999, 3.001)
        Assert.Equal(0, guard.Position.Z)
        Assert.True(guard.isInGroup)
        ' The cast uses PedWeapon's widening conversion, so Assert.Equal compares two Weapon
        ' values rather than a PedWeapon with a Weapon.
        Assert.Equal(Weapon.Handgun_Glock, CType(guard.Weapons.Current, Weapon))
        Assert.Equal(999999, guard.Weapons.Current.Ammo)
        AssertAttached(guard, -0.22, -0.012, 0, Assert.Single(Lights("light_1")))
        Assert.Equal({100, 100, 1000}, {guard.Health, guard.Armor, guard.MaxHealth})
        Assert.False(guard.Helmet Or guard.Invincible)
        ' The whole Screen list is compared, so this press must put exactly one text on screen.
        Assert.Equal({"Custom Bodyguard 1 Spawned"}, ScriptHost.Screen)
    End Sub

    <Fact>
    Public Sub EachKindsSpawnKeyFollowsItsOwnSettings()
        Start(String.Join(vbLf, "Body Guard 2 Model=M_Y_SWAT", "Body Guard 2 Helmet=1", "Body Guard 2 Weapon=4",
                          "Body Guard 2 Weapon Lamp=2", "Body Guard 3 Model=M_Y_COP", "Body Guard 3 Weapon=10",
                          "Body Guard 3 Weapon Lamp=0", "Body Guards Invincible=1", "Body Guard Health=300", "Body Guard Armor=50"))
        Press(Keys.N)
        Press(Keys.M)
        ' N is pressed before M, so the first guard is kind 2 and the second is kind 3.
        Dim swat = Guards()(0), cop = Guards()(1)
        Assert.True(swat.Model = "M_Y_SWAT" AndAlso cop.Model = "M_Y_COP")
        Assert.True(swat.Helmet And swat.Invincible And cop.Invincible)
        Assert.False(cop.Helmet)
        Assert.Equal({300, 50, 300, 50}, {swat.Health, swat.Armor, cop.Health, cop.Armor})
        Assert.Equal(Weapon.SMG_MP5, CType(swat.Weapons.Current, Weapon))
        Assert.Equal(Weapon.SniperRifle_Basic, CType(cop.Weapons.Current, Weapon))
        AssertAttached(swat, 0.028, 0, -0.005, Assert.Single(Lights("light_2")))
        Assert.Empty(Lights("light_1"))
        Assert.Equal({"Custom Bodyguard 2 Spawned", "Custom Bodyguard 3 Spawned"}, ScriptHost.Screen)
    End Sub

    <Fact>
    Public Sub SpawningStopsAtSevenMembersAndMeleeCodesGetNoLight()
        Start("Body Guard 1 Weapon=13")
        ' Eight presses make one more than the seven allowed, so the last press must add neither a
        ' ped nor a group member.
        For i = 1 To 8
            Press(Keys.B)
        Next
        Assert.Equal(7, ScriptHost.Player.Group.MemberCount)
        Assert.Equal(7, Guards().Length)
        Assert.All(Guards(), Sub(guard) Assert.Equal(Weapon.Melee_Knife, CType(guard.Weapons.Current, Weapon)))
        Assert.Empty(Lights("light_1"))
    End Sub

    <Fact>
    Public Sub FlashlightsKeySwapsEveryMembersLightForAFlashlight()
        Start("Body Guard 1 Weapon Lamp=2" & vbLf & "Body Guard 2 Weapon=7")
        Press(Keys.B)
        Press(Keys.N)
        Press(Keys.J)
        Assert.Empty(Lights("light_2"))
        Dim flashlights = Lights("light_1")
        Assert.Equal(2, flashlights.Length)
        ' Each flashlight is matched to its guard by AttachedTo identity, so each guard must carry
        ' exactly one. Their offsets differ because the two guards hold different weapons.
        AssertAttached(Guards()(0), -0.22, -0.012, 0, flashlights.Single(Function(l) l.AttachedTo Is Guards()(0)))
        AssertAttached(Guards()(1), 0.1, 0, -0.005, flashlights.Single(Function(l) l.AttachedTo Is Guards()(1)))
        Assert.Equal("Bodyguards Flashlights On", ScriptHost.Screen.Last())
    End Sub

    <Fact>
    Public Sub LaserKeySwapsEveryMembersLightForALaserSight()
        Start("Body Guard 1 Weapon=9")
        Press(Keys.B)
        Press(Keys.K)
        Assert.Empty(Lights("light_1"))
        AssertAttached(Guards()(0), -0.03, -0.025, 0.05, Assert.Single(Lights("light_2")))
        Assert.Equal("Bodyguards Laser Sights On", ScriptHost.Screen.Last())
    End Sub

    <Fact>
    Public Sub DissolveKeyDisarmsAndReleasesMembersAndKeepsOnlyLightsNearThePlayer()
        Start("Body Guard 2 Weapon Lamp=2")
        ' The player is armed before any guard exists, and at the end exactly one light_1 must
        ' remain, attached to him rather than to a released guard.
        Arm(Character, Weapon.Handgun_Glock, 50)
        Press(Keys.U)
        Press(Keys.B)
        Press(Keys.N)
        Press(Keys.L)
        Assert.Equal(0, ScriptHost.Player.Group.MemberCount)
        Assert.All(Guards(), Sub(guard)
                                 Assert.Equal(Weapon.Unarmed, CType(guard.Weapons.Current, Weapon))
                                 Assert.Equal(0, guard.Weapons.Glock.Ammo)
                                 Assert.False(guard.Needed)
                             End Sub)
        Assert.Same(Character, Assert.Single(Lights("light_1")).AttachedTo)
        Assert.Empty(Lights("light_2"))
        ' Group Split must appear exactly twice among the texts printed by all five presses.
        Assert.Equal(2, ScriptHost.Screen.Where(Function(text) text = "Group Split").Count())
    End Sub

    <Fact>
    Public Sub EachTickHidesMembersLightsInAVehicleOrWhileThePlayerIsUnarmedAndDeletesThemWhenEmptyOrDead()
        Start()
        Press(Keys.B)
        Dim guard = Guards()(0)
        Dim light = Assert.Single(Lights("light_1"))
        ' The player is still unarmed at this point, so the new light must start hidden.
        Assert.False(light.Visible)
        Arm(Character, Weapon.Handgun_Glock, 50)
        ' Visibility changes only inside a tick, so each change of state below is followed by
        ' ScriptHost.Tick before it is checked.
        ScriptHost.Tick()
        Assert.True(light.Visible)
        guard.isInVehicle = True
        ScriptHost.Tick()
        Assert.False(light.Visible)
        ' Zero ammo leaves the current weapon empty, and the next tick must delete the light
        ' rather than merely hide it.
        guard.Weapons.Current.Ammo = 0
        ScriptHost.Tick()
        Assert.Empty(Lights("light_1"))

        ' This ped belongs to no group, and its light is created directly. The test shows that a
        ' light on a dead ped stays while the ped is on screen (isOnScreen starts True) and is
        ' deleted only once it is off screen.
        Dim body = World.CreatePed("M_Y_COP", New Vector3(10, 0, 0))
        World.CreateObject("light_2", body.Position)
        body.Health = 0
        ScriptHost.Tick()
        Assert.Single(Lights("light_2"))
        body.isOnScreen = False
        ScriptHost.Tick()
        Assert.Empty(Lights("light_2"))
    End Sub
End Class
