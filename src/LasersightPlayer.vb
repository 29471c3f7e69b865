' Attaches a light_2 object to the player's right hand as a weapon-mounted light, and keeps it in
' step with what the player is doing. The toggle key flips the laser flag and then places or
' removes the light. The once key places a single light and leaves the flag as it is. Both
' placement paths use the same fixed offsets for the same eleven weapons, and any other weapon
' gets no light. The Tick handler rebuilds the light on sprint or aim while the flag is on,
' deletes it on sprint or aim while the flag is off, on death or on empty ammo, and hides or shows
' it for vehicles and cellphone animations.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Public Class LasersightPlayer
    Inherits Script
    ''' <summary>
    ''' Toggle state that only LaserSight4Player changes and the Tick handler reads on every run.
    ''' True means sprint and aim rebuild the light; False means they only delete it. Because the
    ''' once key leaves this flag alone, a light placed that way is removed by the next sprint or
    ''' aim unless the toggle is on.
    ''' </summary>
    Private laser As Boolean = False
    Public Sub New()
        BindKey(Settings.GetValueKey("LaserSight", "SETTINGS", Keys.Y), AddressOf LaserSight4Player)
        BindKey(Settings.GetValueKey("LaserSight Once", "SETTINGS", Keys.I), AddressOf LaserSight)
    End Sub
    ''' <summary>
    ''' Flips the flag, then either builds a light for the weapon in hand or removes lights. Turning
    ''' the laser on does not look at whether the player is alive, in a vehicle or out of ammo. The
    ''' Tick handler applies those rules on its following runs.
    ''' </summary>
    Private Sub LaserSight4Player()
        laser = Not laser
        If laser = True Then
            ' A light placed with the once key is removed first, so no second one is stacked on the hand.
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                ' Only lights within 0.5 of the player's position are removed here, while the
                ' sprint and aim checks in the tick use 0.7. For example, a light 0.6 away
                ' survives this cleanup but not the next sprint.
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        obj.Delete()
                    End If
                End If
            Next
            ' The weapon is read once, so every following If block compares the same value and at
            ' most one of them places a light. With a weapon outside these eleven, laser is left
            ' True and nothing is attached. Later rebuilds from the tick place nothing for that
            ' weapon either.
            Dim wep As Weapon = Player.Character.Weapons.Current
            Dim p As Ped = Player.Character
            If wep = Weapon.Handgun_Glock Then
                ' The object is created at the ped's position and hidden before it is attached, so
                ' it is not seen at that spot before it reaches the hand.
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    ' The offset and rotation are relative to the right-hand bone and are tuned
                    ' for each weapon. The same numbers are repeated in LaserSight2, so a change
                    ' must be made in both places.
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    ' The light stays hidden for 100 ms after it is attached. Its existence is
                    ' checked again after the wait, and it is shown only if it still exists.
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    ' If the first create does not give an existing object, one more attempt is
                    ' made with the same offsets. If that also fails, the method ends with the
                    ' flag True and no light on the hand.
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' Same steps as the Glock block with different offsets: -0.2 and -0.021 on the first
            ' two axes instead of -0.22 and -0.012, and the same 0.07 rotation on the second axis.
            If wep = Weapon.Handgun_DesertEagle Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The MP5 uses a small positive first-axis offset of 0.028, and its only rotation is
            ' -0.03 on the third axis. This differs from the handguns, which rotate on the second
            ' axis.
            If wep = Weapon.SMG_MP5 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The Uzi is the only weapon here with a negative rotation on the second axis, -0.09,
            ' and it pairs that with 0.18 on the third.
            If wep = Weapon.SMG_Uzi Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The Baretta has the largest first-axis offset of the list, 0.29, which puts the
            ' light farthest along that axis of the hand bone.
            If wep = Weapon.Shotgun_Baretta Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The basic shotgun shares the 0.1 first-axis offset with the AK47 but sits lower at
            ' -0.05 on the third axis. Its -0.015 third-axis rotation matches the Baretta's.
            If wep = Weapon.Shotgun_Basic Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The M4 and the AK47 use the same rotation, (0, 0.1, -0.04). Their positions differ:
            ' the M4 has 0.028 on the first axis and 0.02 on the second, and the AK47 has 0.1 and
            ' 0.
            If wep = Weapon.Rifle_M4 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            If wep = Weapon.Rifle_AK47 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The last three weapons attach with zero rotation, so only the position offset
            ' decides where their light sits.
            If wep = Weapon.SniperRifle_M40A1 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The basic sniper rifle sits farther back on the first axis, -0.16, and higher on the
            ' third, 0.07, than the M40A1 at -0.03 and 0.05.
            If wep = Weapon.SniperRifle_Basic Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
            ' The rocket launcher is the last weapon in the list. Changing the weapon set means
            ' adding or removing a block here and in LaserSight2.
            If wep = Weapon.Heavy_RocketLauncher Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                    Wait(100)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                        Wait(100)
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                    End If
                End If
            End If
        Else
            ' Turning off deletes every light_2 object in the world, with no distance check.
            ' Lights from the once key, and any other object of that model, are removed as well.
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                If Exists(obj) Then
                    obj.Delete()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs its checks in a fixed order: the sprint and aim checks that depend on the flag, then
    ''' death, vehicle, on-foot, the alive and cellphone check, and ammo. A later check can undo an
    ''' earlier one in the same tick, so this order decides the final visibility. No light is held
    ''' by reference; each check finds lights again by model name and distance.
    ''' </summary>
    Private Sub LaserSightOnProperly_Tick(sender As Object, e As EventArgs) Handles MyBase.Tick
        If laser = True Then
            Dim p As Ped = Player.Character
            ' Holding cover cancels this check and the aim check, so sprinting or aiming from
            ' cover leaves the light as it is.
            If Game.isGameKeyPressed(GameKey.Sprint) AndAlso Not Game.isGameKeyPressed(GameKey.Cover) Then
                For Each obj As GTA.Object In World.GetAllObjects("light_2")
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        If obj.Position.DistanceTo(p.Position) <= 0.7 Then
                            obj.Delete()
                        End If
                    End If
                Next
                ' The old light is deleted first, so the rebuild does not stack a second light on
                ' the hand. While the key stays held, this runs on later ticks too, and the 1000
                ' ms wait inside LaserSight2 spaces out the rebuilds.
                LaserSight2()
            End If
            ' Aim is checked after sprint in the same tick. With both keys held, any light the
            ' sprint block placed within 0.7 is deleted here and placed again. That makes two
            ' calls into LaserSight2 and two 1000 ms waits in one tick.
            If Game.isGameKeyPressed(GameKey.Aim) AndAlso Not Game.isGameKeyPressed(GameKey.Cover) Then
                For Each obj As GTA.Object In World.GetAllObjects("light_2")
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        If obj.Position.DistanceTo(p.Position) <= 0.7 Then
                            obj.Delete()
                        End If
                    End If
                Next
                LaserSight2()
            End If
        End If
        ' With the flag off, sprint and aim only delete. A light from the once key lasts until one
        ' of these checks, or a later one in this handler, removes it.
        If laser = False Then
            Dim p As Ped = Player.Character
            If Game.isGameKeyPressed(GameKey.Sprint) AndAlso Not Game.isGameKeyPressed(GameKey.Cover) Then
                For Each obj As GTA.Object In World.GetAllObjects("light_2")
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        If obj.Position.DistanceTo(p.Position) <= 0.7 Then
                            obj.Delete()
                        End If
                    End If
                Next
            End If
            If Game.isGameKeyPressed(GameKey.Aim) AndAlso Not Game.isGameKeyPressed(GameKey.Cover) Then
                For Each obj As GTA.Object In World.GetAllObjects("light_2")
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        If obj.Position.DistanceTo(p.Position) <= 0.7 Then
                            obj.Delete()
                        End If
                    End If
                Next
            End If
        End If
        ' Death removes lights within 0.5 only. A light between 0.5 and 0.7 away is left by this
        ' check, though the ammo check at the end can still remove it.
        If Player.Character.isDead Then
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        obj.Delete()
                    End If
                End If
            Next
        End If
        ' In a vehicle, lights within 0.5 are hidden, not deleted, so they can be shown again once
        ' the player is on foot.
        If Player.Character.isInVehicle() Then
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        obj.Visible = False
                    End If
                End If
            Next
        End If
        ' On foot, lights within 0.5 are shown again on every tick, which undoes a hide from an
        ' earlier tick. The alive check below can hide them once more in the same tick.
        If Not Player.Character.isInVehicle() Then
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        obj.Visible = True
                    End If
                End If
            Next
        End If
        ' For a living player, a light within 1.0 is shown and skips the hide step only when the
        ' player is on foot and none of the five cellphone animations is playing. Every other
        ' light falls through to the hide step, which acts only within 0.5. Example: on foot,
        ' playing cellphone_talk, with a light 0.3 away: the on-foot block sets it visible, this
        ' block falls through and hides it. A light 0.8 away in the same case is neither shown nor
        ' hidden and keeps its earlier state.
        If Player.Character.isAlive Then
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                If Exists(obj) Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 1.0 AndAlso obj IsNot Nothing Then
                        ' Each native call asks whether the ped is playing one clip from the
                        ' cellphone animation set. Nesting them means all five must be false
                        ' before the light is shown.
                        If Not [Function].Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cell_text_to_ear") Then
                            If Not [Function].Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_talk") Then
                                If Not [Function].Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_text") Then
                                    If Not [Function].Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_out") Then
                                        If Not [Function].Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_in") Then
                                            If Not Player.Character.isInVehicle() Then
                                                obj.Visible = True
                                                ' Continue For skips the hide step below for this
                                                ' light only. The loop goes on with the next object.
                                                Continue For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Reached for lights beyond 1.0, for lights near a player using the phone, and for
                ' lights near a player in a vehicle. Only those within 0.5 are hidden.
                If Exists(obj) Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        obj.Visible = False
                    End If
                End If
            Next
        End If
        ' Reads the ammo of the current weapon on every tick, whatever the flag. At zero or below,
        ' lights within 0.7 are deleted, but the flag stays as it was. With the toggle on, a
        ' sprint or aim can still place a new light earlier in this tick. That light stays up
        ' through the 1000 ms wait and is then removed here.
        If Player.Character.Weapons.Current.Ammo <= 0 Then
            For Each obj As GTA.Object In World.GetAllObjects("light_2")
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    If obj.Position.DistanceTo(Player.Character.Position) <= 0.7 Then
                        obj.Delete()
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Places a light once without changing the flag. Like the toggle, it first clears lights
    ''' within 0.5, then lets LaserSight2 place one for the current weapon. Each press also pauses
    ''' this script for 1000 ms inside LaserSight2.
    ''' </summary>
    Private Sub LaserSight()
        For Each obj As GTA.Object In World.GetAllObjects("light_2")
            If Exists(obj) AndAlso obj IsNot Nothing Then
                If obj.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                    obj.Delete()
                End If
            End If
        Next
        ' The light placed here is not tracked, so only the distance-based checks in the tick, or
        ' turning the toggle off, remove it.
        LaserSight2()
    End Sub
    ''' <summary>
    ''' Places a light for the current weapon using the same per-weapon offsets as the toggle
    ''' handler. It shows the light at once and then waits 1000 ms, and it does not change the
    ''' toggle flag.
    ''' </summary>
    Private Sub LaserSight2()
        Dim wep As Weapon = Player.Character.Weapons.Current
        Dim p As Ped = Player.Character
        ' Nothing is placed unless the player's ped exists. Unlike the toggle path, there is no
        ' hidden 100 ms pause, because the light is shown right after it is attached.
        If Exists(p) AndAlso p IsNot Nothing Then
            If wep = Weapon.Handgun_Glock Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    ' This longer pause, with the light already shown, also delays the caller. When
                    ' called from the tick, it sets how often sprint or aim can rebuild the light.
                    Wait(1000)
                Else
                    ' The retry uses the same values as in the toggle path. The 1000 ms wait
                    ' happens only when an object was created, so when both attempts fail the
                    ' method returns at once. A held sprint or aim then tries again on the next
                    ' tick without any delay.
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' The Desert Eagle offsets here are the same as in the toggle's Desert Eagle block,
            ' -0.2 and -0.021 with a 0.07 rotation.
            If wep = Weapon.Handgun_DesertEagle Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' The MP5 block matches the toggle's values, (0.028, 0, -0.005) with a -0.03 rotation
            ' on the third axis.
            If wep = Weapon.SMG_MP5 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' The Uzi keeps the -0.09 and 0.18 rotation from the toggle path. A mismatch would
            ' move the light whenever sprint or aim rebuilds it.
            If wep = Weapon.SMG_Uzi Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' The Baretta's 0.29 first-axis offset and (0, 0.065, -0.015) rotation are the same as
            ' in the toggle block.
            If wep = Weapon.Shotgun_Baretta Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' For the basic shotgun, both the placement and the 1000 ms wait follow the same
            ' pattern as every other block.
            If wep = Weapon.Shotgun_Basic Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' The M4 and AK47 blocks differ only in position, with the same (0, 0.1, -0.04)
            ' rotation as in the toggle path.
            If wep = Weapon.Rifle_M4 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            If wep = Weapon.Rifle_AK47 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' From here on, the weapons attach with zero rotation, as in the toggle path.
            If wep = Weapon.SniperRifle_M40A1 Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' The basic sniper rifle uses (-0.16, -0.025, 0.07), the same as in the toggle block.
            If wep = Weapon.SniperRifle_Basic Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
            ' Last weapon block. For any weapon not listed, the method returns without placing a
            ' light or waiting, so a tick that calls it costs no pause.
            If wep = Weapon.Heavy_RocketLauncher Then
                Dim obj As GTA.Object = World.CreateObject("light_2", p.Position)
                If Exists(obj) AndAlso obj IsNot Nothing Then
                    obj.Visible = False
                    obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = True
                    End If
                    Wait(1000)
                Else
                    obj = World.CreateObject("light_2", p.Position)
                    If Exists(obj) AndAlso obj IsNot Nothing Then
                        obj.Visible = False
                        obj.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                        If Exists(obj) AndAlso obj IsNot Nothing Then
                            obj.Visible = True
                        End If
                        ' This final wait, like the others, runs only after a light was created
                        ' and shown.
                        Wait(1000)
                    End If
                End If
            End If
        End If
    End Sub
End Class
