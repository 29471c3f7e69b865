Imports System.Windows.Forms
Imports GTA
Imports Xunit

''' <summary>
''' Drives the police-lighting, helicopter and player-setup scripts with keys F11, F10 and F9 plus
''' ticks, and Cop builds the off-screen cop peds to be lit. Checks read light_1 and light_2
''' objects, their offsets from each ped, ScriptHost flags, player and weapon values set from INI
''' entries, and ScriptHost.Screen messages.
''' </summary>
Public Class SwatLightsTests
    ''' <summary>A cop off screen and on foot, as the Host's "ped MODEL WEAPON X Y Z cop offscreen".</summary>
    Private Shared Function Cop(model As String, weapon As Weapon, x As Single, y As Single) As Ped
        Dim ped = World.CreatePed(model, New Vector3(x, y, 0))
        Arm(ped, weapon, 100)
        ped.PedType = PedType.Cop
        ped.isOnScreen = False
        Return ped
    End Function

    <Fact>
    Public Sub SwatKeyLightsCopsOffScreenAndOnFootAndTheNextPressDeletesLightsAwayFromThePlayer()
        Start()
        Dim swat = Cop("M_Y_SWAT", Weapon.Handgun_Glock, 5, 0)
        Cop("M_Y_COP", Weapon.Handgun_Glock, 0, 5)
        Dim cop2 = Cop("M_Y_COP", Weapon.Shotgun_Baretta, -5, 0)
        ' This on-screen cop, the in-vehicle one, the Civilian-typed M_Y_SWAT and the M_Y_COP with
        ' a Glock at (0, 5) all end up unlit.
        Cop("M_Y_COP", Weapon.Rifle_M4, 0, -5).isOnScreen = True
        Cop("M_Y_COP", Weapon.Rifle_M4, 0, -8).isInVehicle = True
        Cop("M_Y_SWAT", Weapon.Rifle_M4, 8, 8).PedType = PedType.Civilian
        Press(Keys.F11)
        Ticks(2)
        Assert.Equal("Special Police Weapon Lighting Activated", ScriptHost.Screen.Single())
        Dim flashlights = Lights("light_1")
        Assert.Equal(2, flashlights.Length)
        ' The checks take GetAllObjects order as swat first, then cop2: the Glock gives (-0.22,
        ' -0.012, 0) and the Baretta gives (0.29, 0, -0.04), the same offsets as the player's
        ' flashlight.
        AssertAttached(swat, -0.22, -0.012, 0, flashlights(0))
        AssertAttached(cop2, 0.29, 0, -0.04, flashlights(1))
        Assert.Empty(Lights("light_2"))

        ' A light_2 at x 0.8 lies near the player and survives the off press, while both cop
        ' flashlights, 5 units away, are deleted.
        Dim nearLight = World.CreateObject("light_2", New Vector3(0.8, 0, 0))
        Press(Keys.F11)
        Assert.Equal("Special Police Weapon Lighting Deactivated", ScriptHost.Screen.Last())
        Assert.Empty(Lights("light_1"))
        Assert.Equal({nearLight}, Lights("light_2"))
    End Sub

    <Fact>
    Public Sub LightsAreReplacedInBatches150MillisecondsApart()
        Start()
        Dim ped = Cop("M_Y_COP", Weapon.SMG_MP5, 5, 0)
        Press(Keys.F11)
        ' Counting the press's own tick as tick 1, tick 2 shows no light, tick 3 creates the MP5
        ' laser, ticks 4 and 5 keep that object, and tick 6 replaces it.
        ScriptHost.Tick()
        Assert.Empty(Lights("light_2"))
        ScriptHost.Tick()
        Dim first = Assert.Single(Lights("light_2"))
        AssertAttached(ped, 0.028, 0, -0.005, first)
        Ticks(2)
        Assert.Same(first, Assert.Single(Lights("light_2")))
        ScriptHost.Tick()
        Assert.NotSame(first, Assert.Single(Lights("light_2")))
    End Sub

    <Fact>
    Public Sub HelicoptersKeyTurnsPoliceHelicoptersOffThenOn()
        Start()
        Press(Keys.F10)
        Assert.False(ScriptHost.PoliceHelis)
        Press(Keys.F10)
        Assert.True(ScriptHost.PoliceHelis)
        Assert.Equal({"Disabled Police Helicopters", "Enabled Police Helicopters"}, ScriptHost.Screen)
    End Sub

    <Fact>
    Public Sub EachTickDeletesLightsOfCopsInVehiclesAndLights60AwayFromThePlayer()
        Start()
        ' Within one tick, the light_1 half a unit from the in-vehicle cop is deleted, the light_2
        ' one unit from that cop stays, and the light_2 60 units from the origin is deleted.
        Cop("M_Y_COP", Weapon.Rifle_M4, 5, 0).isInVehicle = True
        World.CreateObject("light_1", New Vector3(5.5, 0, 0))
        Dim kept = World.CreateObject("light_2", New Vector3(6, 0, 0))
        World.CreateObject("light_2", New Vector3(0, 60, 0))
        ScriptHost.Tick()
        Assert.Empty(Lights("light_1"))
        Assert.Equal({kept}, Lights("light_2"))
    End Sub
End Class

Public Class PlayerSetupTests
    <Fact>
    Public Sub ModelKeySwitchesThePlayerToTheConfiguredSetupAndBack()
        Start(String.Join(vbLf, "Select Player Model=M_Y_SWAT", "Player Health=500", "Player Armor=250", "Player Helmet=1",
                          "Disable Ammo Limit=1", "Player Is Invincible=1", "Player Does Not Get Tired=1", "Weapon Slot Melee=13",
                          "Weapon Slot Pistol=2", "Weapon Slot Shotgun=6", "Weapon Slot Rocket Launcher=11"))
        Dim player = ScriptHost.Player
        ' Wanted level 3 is set first so the return press can be seen clearing it to 0.
        player.WantedLevel = 3
        Press(Keys.F9)
        Assert.True(player.Model = "M_Y_SWAT")
        ' Max health and armor become 10000, while the current values take the configured 500 and
        ' 250.
        Assert.Equal({10000, 10000, 500, 250}, {player.MaxHealth, player.MaxArmor, Character.Health, Character.Armor})
        Dim weapons = Character.Weapons
        ' Slot numbers pick weapons: Melee 13 gives a knife with 1 round, while Pistol 2, Shotgun
        ' 6 and Rocket Launcher 11 each get 9999999.
        Assert.Equal({1, 9999999, 9999999, 9999999}, {weapons.Knife.Ammo, weapons.DesertEagle.Ammo, weapons.BarettaShotgun.Ammo, weapons.RocketLauncher.Ammo})
        Assert.True(Character.Helmet And Game.DisableMaxAmmoLimit And Character.Invincible And player.NeverGetsTired)
        Assert.Equal({"Player Model Changed"}, ScriptHost.Screen)

        Press(Keys.F9)
        Assert.True(player.Model = "PLAYER")
        Assert.Equal({100, 100, 100, 100, 0}, {player.MaxHealth, player.MaxArmor, Character.Health, Character.Armor, player.WantedLevel})
        Assert.False(Game.DisableMaxAmmoLimit Or Character.Invincible Or player.NeverGetsTired)
    End Sub

    <Fact>
    Public Sub WeaponSlotsReplaceTheWeaponsHeldAndAValueOutsideTheSlotGivesNothing()
        Start("Weapon Slot Pistol=7" & vbLf & "Weapon Slot SMG=3")
        Arm(Character, Weapon.Handgun_Glock, 50)
        Press(Keys.F9)
        Dim weapons = Character.Weapons
        ' Pistol=7 falls outside its slot, so the Glock armed with 50 ends with 0, while SMG=3
        ' gives the Uzi 9999999 and makes it current.
        Assert.Equal({0, 0, 9999999}, {weapons.Glock.Ammo, weapons.AssaultRifle_AK47.Ammo, weapons.Uzi.Ammo})
        Assert.Equal(Weapon.SMG_Uzi, CType(weapons.Current, Weapon))
    End Sub
End Class
