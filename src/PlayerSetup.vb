Imports GTA
Imports System.Windows.Forms

Public Class PlayerSetup
    Inherits Script

    ''' <summary>
    ''' This is captured when the script is constructed, so switching back restores the skin from
    ''' load time, not from the key press.
    ''' </summary>
    Private SavedSkin As SkinTemplate = Player.Skin
    Dim playermod As Boolean = False
    Dim wpsm As Integer = Settings.GetValueString("Weapon Slot Melee", "SETTINGS", 0) 'Equipped Fist
    Dim wpst As Integer = Settings.GetValueString("Weapon Slot Thrown", "SETTINGS", 0) 'Equipped Unarmed
    Dim wpsp As Integer = Settings.GetValueString("Weapon Slot Pistol", "SETTINGS", 0)
    Dim wpss As Integer = Settings.GetValueString("Weapon Slot SMG", "SETTINGS", 0)
    Dim wpssg As Integer = Settings.GetValueString("Weapon Slot Shotgun", "SETTINGS", 0)
    Dim wpsar As Integer = Settings.GetValueString("Weapon Slot Assualt Rifle", "SETTINGS", 0)
    Dim wpssr As Integer = Settings.GetValueString("Weapon SLot Sniper Rifle", "SETTINGS", 0)
    Dim wpsrl As Integer = Settings.GetValueString("Weapon Slot Rocket Launcher", "SETTINGS", 0)
    Dim pedmodel As String = Settings.GetValueString("Select Player Model", "SETTINGS", "Player")
    Dim Helmp As Integer = Settings.GetValueInteger("Player Helmet", "SETTINGS", 0)
    Dim pHealth As Integer = Settings.GetValueInteger("Player Health", "SETTINGS", 100)
    Dim pArmor As Integer = Settings.GetValueInteger("Player Armor", "SETTINGS", 100)
    Dim ammolimit As Integer = Settings.GetValueInteger("Disable Ammo Limit", "SETTINGS", 0)
    Dim invincible As Integer = Settings.GetValueInteger("Player Is Invincible", "SETTINGS", 0)
    Dim tired As Integer = Settings.GetValueInteger("Player Does Not Get Tired", "SETTINGS", 0)

    Sub New()
        Me.BindKey(Settings.GetValueKey("Change Player To Custom Model", "SETTINGS", Keys.F9), AddressOf PlayerModel)
    End Sub
    Private Sub PlayerModel()
        playermod = Not playermod
        If playermod Then
            ' The maximums are raised before health and armour are set. The configured values may
            ' then exceed the 100 that is restored on switch-back.
            Player.MaxArmor = 10000
            Player.MaxHealth = 10000
            Player.Model = pedmodel
            Player.Character.Health = pHealth
            Player.Character.Armor = pArmor
            ' Character is read only after Player.Model is set.
            Dim Character As Ped = Player.Character
            ''''''''''class character ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Character.Weapons.RemoveAll()
            ' Each slot setting picks one weapon by number: melee 12 to 14, thrown 15 to 16,
            ' pistol 1 to 2, SMG 3 to 4, shotgun 5 to 6, rifle 7 to 8, sniper 9 to 10, rocket
            ' launcher 11. A value of 0 gives Unarmed, and any other value gives nothing for that
            ' slot.
            If wpsm = 12 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpsm = 13 Then
                Character.Weapons.Knife.Ammo = 1
            End If
            If wpsm = 14 Then
                ' This adds 1 to the bat's ammo, where the other melee choices set it to 1.
                Character.Weapons.BaseballBat.Ammo += 1
            End If
            If wpsm = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpst = 15 Then
                Character.Weapons.MolotovCocktails.Ammo = 9999999
            End If
            If wpst = 16 Then
                Character.Weapons.Grenades.Ammo = 9999999
            End If
            If wpst = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpsp = 1 Then
                Character.Weapons.Glock.Ammo = 9999999
            End If
            If wpsp = 2 Then
                Character.Weapons.DesertEagle.Ammo = 9999999
            End If
            If wpsp = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpss = 3 Then
                Character.Weapons.Uzi.Ammo = 9999999
            End If
            If wpss = 4 Then
                Character.Weapons.MP5.Ammo = 9999999
            End If
            If wpss = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpssg = 5 Then
                Character.Weapons.BasicShotgun.Ammo = 9999999
            End If
            If wpssg = 6 Then
                Character.Weapons.BarettaShotgun.Ammo = 9999999
            End If
            If wpssg = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpsar = 7 Then
                Character.Weapons.AssaultRifle_AK47.Ammo = 9999999
            End If
            If wpsar = 8 Then
                Character.Weapons.AssaultRifle_M4.Ammo = 9999999
            End If
            If wpsar = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpssr = 9 Then
                Character.Weapons.BasicSniperRifle.Ammo = 9999999
            End If
            If wpssr = 10 Then
                Character.Weapons.SniperRifle_M40A1.Ammo = 9999999
            End If
            If wpssr = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            If wpsrl = 11 Then
                Character.Weapons.RocketLauncher.Ammo = 9999999
            End If
            If wpsrl = 0 Then
                Character.Weapons.Unarmed.Ammo = 1
            End If
            'fist 0
            If Helmp = 1 Then
                ' Each extra is applied only when its setting is exactly 1.
                Player.Character.ForceHelmet(True)
            End If
            If ammolimit = 1 Then
                Game.DisableMaxAmmoLimit = True
            End If
            If invincible = 1 Then
                Player.Character.Invincible = True
            End If
            If tired = 1 Then
                Player.NeverGetsTired = True
            End If
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Player Model Changed", 4000, 1)
        Else
            ' The saved skin is restored only when the current model is not PLAYER.
            If Not Player.Model = "PLAYER" Then
                Player.Skin.Template = SavedSkin
            End If
            ' Switch-back resets every extra and clears the wanted level, whatever settings were
            ' applied on the way in.
            Game.DisableMaxAmmoLimit = False
            Player.MaxArmor = 100
            Player.MaxHealth = 100
            Player.Character.Health = 100
            Player.Character.Armor = 100
            Player.Character.Invincible = False
            Player.WantedLevel = 0
            Player.NeverGetsTired = False
        End If
    End Sub
End Class
