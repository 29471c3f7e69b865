' Gives the player character a hand-held light: an object of model "light_1" is created, attached
' to the right-hand bone with a position and rotation offset chosen by the current weapon, and
' then hidden or shown as the character's state changes. One bound key toggles the shared flag
' flash and either builds the light or removes it. A second key rebuilds it once through
' Flashlight2 without touching the flag. The tick handler keeps the light in step: while the
' player walks forward or back it deletes nearby lights and, if flash is set, rebuilds them; it
' also deletes them on death or empty ammo and hides them in vehicles or during phone animations.
' No reference to a created light is kept, and every step finds lights again by model name and
' distance from the player, so deletion has to come before creation or lights pile up on the hand.
Imports GTA
Imports System.Windows.Forms

Public Class FlashlightPlayer
    Inherits Script

    ''' <summary>
    ''' The only state shared between the handlers. Each toggle press flips it and the Once key
    ''' never does. The tick handler reads it to decide whether walking rebuilds the light (True) or
    ''' only removes it (False). It starts False, so the first toggle press turns the light on.
    ''' </summary>
    Dim flash As Boolean = False

    Sub New()
        ' The key comes from entry "Flashlight" in section "SETTINGS", falling back to U. This
        ' code reads it only here, when the host constructs the script, so a later change to the
        ' setting is not picked up by it.
        BindKey(Settings.GetValueKey("Flashlight", "SETTINGS", Keys.U), AddressOf Flashlight4Player)
        ' The second key, O by default, rebuilds the light once and leaves flash as it is. With
        ' flash False, the tick handler deletes that light as soon as the player walks forward or
        ' back.
        BindKey(Settings.GetValueKey("Flashlight Once", "SETTINGS", Keys.O), AddressOf Flashlight)
    End Sub

    ''' <summary>
    ''' Each press flips flash and acts on the new value. True builds a light for the weapon now
    ''' held, after clearing lights within 0.5. False only deletes lights within 0.5 of the player.
    ''' </summary>
    Private Sub Flashlight4Player()
        flash = Not flash
        If flash Then
            ' A light left by the refresh key is removed first, so no second one is stacked on the hand.
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) AndAlso light_object IsNot Nothing Then
                    ' A light counts as this script's only when it lies within 0.5 of the player's
                    ' position; light_1 objects farther away are left alone by this step.
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        light_object.Delete()
                    End If
                End If
            Next
            ' The weapon is read once, so the checks below act on the weapon held at the moment of
            ' the press. Each case compares this same value, so at most one matches. A weapon
            ' outside the eleven cases builds no light even though flash is now True; walking
            ' later rebuilds through Flashlight2 with whatever weapon is then held.
            Dim currentWeapon As Weapon = Player.Character.Weapons.Current
            Dim Ped = Player.Character
            If Exists(Ped) AndAlso Ped IsNot Nothing Then
                If currentWeapon = Weapon.Handgun_Glock Then
                    Dim Light1 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                        ' The light stays hidden from creation until after the 100 ms wait, so it
                        ' is never shown before it is attached to the hand.
                        Light1.Visible = False
                        ' Glock offsets: position (-0.22, -0.012, 0) and rotation (0, 0.07, 0)
                        ' relative to the right-hand bone. Flashlight2 repeats the same values for
                        ' this weapon. A change here must be made there too, or the toggle key and
                        ' the walking rebuild place the light differently.
                        Light1.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                        ' 100 ms here, where Flashlight2 shows its light first and then waits 1000 ms.
                        ' The handler does not return until the wait ends.
                        Wait(100)
                        ' Checked again because the game keeps running during the wait and the
                        ' object may no longer exist. If it is gone, this step is skipped and no
                        ' light appears.
                        If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                            Light1.Visible = True
                        End If
                    Else
                        ' Reached when the first create gave nothing that exists. One more attempt
                        ' runs the same steps. If that also fails, the press leaves flash True
                        ' with no light until a walking rebuild in the tick handler.
                        Light1 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                            Light1.Visible = False
                            Light1.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                            Wait(100)
                            If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                                Light1.Visible = True
                            End If
                        End If
                    End If
                End If

                ' The Desert Eagle differs from the Glock only in position: x is -0.2 instead of
                ' -0.22 and y is -0.021 instead of -0.012. The rotation is the same.
                If currentWeapon = Weapon.Handgun_DesertEagle Then
                    Dim Light2 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                        Light2.Visible = False
                        Light2.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                        Wait(100)
                        If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                            Light2.Visible = True
                        End If
                    Else
                        Light2 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                            Light2.Visible = False
                            Light2.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                            Wait(100)
                            If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                                Light2.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.SMG_MP5 Then
                    Dim Light3 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                        Light3.Visible = False
                        ' For the MP5 the only nonzero rotation component is the third, -0.03,
                        ' whereas both handguns turn only by the second component.
                        Light3.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                        Wait(100)
                        If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                            Light3.Visible = True
                        End If
                    Else
                        Light3 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                            Light3.Visible = False
                            Light3.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                            Wait(100)
                            If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                                Light3.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.SMG_Uzi Then
                    Dim Light4 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                        Light4.Visible = False
                        ' The Uzi has the only negative second rotation component, -0.09, and the
                        ' largest third one, 0.18.
                        Light4.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                        Wait(100)
                        If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                            Light4.Visible = True
                        End If
                    Else
                        Light4 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                            Light4.Visible = False
                            Light4.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                            Wait(100)
                            If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                                Light4.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.Shotgun_Baretta Then
                    Dim Light5 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                        Light5.Visible = False
                        ' The Baretta shotgun has the largest first position component of all
                        ' eleven cases, 0.29.
                        Light5.AttachToPed(Ped, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                        Wait(100)
                        If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                            Light5.Visible = True
                        End If
                    Else
                        Light5 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                            Light5.Visible = False
                            Light5.AttachToPed(Ped, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                            Wait(100)
                            If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                                Light5.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.Shotgun_Basic Then
                    Dim Light6 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                        Light6.Visible = False
                        Light6.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                        Wait(100)
                        If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                            Light6.Visible = True
                        End If
                    Else
                        Light6 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                            Light6.Visible = False
                            Light6.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                            Wait(100)
                            If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                                Light6.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.Rifle_M4 Then
                    Dim Light7 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                        Light7.Visible = False
                        Light7.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                        Wait(100)
                        If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                            Light7.Visible = True
                        End If
                    Else
                        Light7 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                            Light7.Visible = False
                            Light7.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                            Wait(100)
                            If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                                Light7.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.Rifle_AK47 Then
                    Dim Light8 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                        Light8.Visible = False
                        Light8.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                        Wait(100)
                        If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                            Light8.Visible = True
                        End If
                    Else
                        Light8 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                            Light8.Visible = False
                            Light8.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                            Wait(100)
                            If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                                Light8.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.SniperRifle_M40A1 Then
                    Dim Light9 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                        Light9.Visible = False
                        ' Both sniper rifles use the same position (0.028, -0.015, -0.005) and
                        ' zero rotation; this block and the next differ only in the weapon value
                        ' they compare.
                        Light9.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                        Wait(100)
                        If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                            Light9.Visible = True
                        End If
                    Else
                        Light9 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                            Light9.Visible = False
                            Light9.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                            Wait(100)
                            If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                                Light9.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.SniperRifle_Basic Then
                    Dim Light10 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                        Light10.Visible = False
                        Light10.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                        Wait(100)
                        If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                            Light10.Visible = True
                        End If
                    Else
                        Light10 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                            Light10.Visible = False
                            Light10.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                            Wait(100)
                            If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                                Light10.Visible = True
                            End If
                        End If
                    End If
                End If

                If currentWeapon = Weapon.Heavy_RocketLauncher Then
                    Dim Light11 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                        Light11.Visible = False
                        ' The rocket launcher has zero rotation and the only positive third
                        ' position component, 0.05.
                        Light11.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                        Wait(100)
                        If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                            Light11.Visible = True
                        End If
                    Else
                        Light11 = World.CreateObject("light_1", Ped.Position)
                        If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                            Light11.Visible = False
                            Light11.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                            Wait(100)
                            If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                                Light11.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Turning off deletes only lights within 0.5 of the player; a light_1 object farther
            ' away stays in the world.
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        light_object.Delete()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs on each tick of the script host. Its blocks run in a fixed order: walking rebuild or
    ''' removal, removal on death, vehicle hide and show, phone-animation visibility, then removal
    ''' on empty ammo. A later block can therefore undo what an earlier one set in the same tick.
    ''' </summary>
    Private Sub FlashlightOnProperly_Tick(sender As Object, e As EventArgs) Handles MyBase.Tick
        If flash Then
            Dim Ped = Player.Character
            ' Holding forward while not pressing the enter-vehicle key deletes nearby lights and
            ' builds a fresh one for the weapon now held, so a weapon switch takes effect as soon
            ' as the player walks. Flashlight2 blocks for 1000 ms inside this tick, so the checks
            ' further down run only after that wait.
            If Game.isGameKeyPressed(GameKey.MoveForward) AndAlso Not Game.isGameKeyPressed(GameKey.EnterCar) Then
                For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                    If Exists(light_object) AndAlso light_object IsNot Nothing Then
                        ' The radius is 0.7 here, wider than the 0.5 used by both keys. A light
                        ' between 0.5 and 0.7 from the player is removed by walking but not by
                        ' either key.
                        If light_object.Position.DistanceTo(Ped.Position) <= 0.7 Then
                            light_object.Delete()
                        End If
                    End If
                Next
                Flashlight2()
            End If
            ' Backward repeats the same step. With both keys held, one tick deletes and rebuilds
            ' twice and waits about 2000 ms in total before the later checks run.
            If Game.isGameKeyPressed(GameKey.MoveBackward) AndAlso Not Game.isGameKeyPressed(GameKey.EnterCar) Then
                For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                    If Exists(light_object) AndAlso light_object IsNot Nothing Then
                        If light_object.Position.DistanceTo(Ped.Position) <= 0.7 Then
                            light_object.Delete()
                        End If
                    End If
                Next
                Flashlight2()
            End If
        End If

        ' With flash False, walking only deletes. A light built by the Once key lasts until the
        ' player first walks forward or back.
        If flash = False Then
            Dim Ped = Player.Character
            If Game.isGameKeyPressed(GameKey.MoveForward) AndAlso Not Game.isGameKeyPressed(GameKey.EnterCar) Then
                For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                    If Exists(light_object) AndAlso light_object IsNot Nothing Then
                        If light_object.Position.DistanceTo(Ped.Position) <= 0.7 Then
                            light_object.Delete()
                        End If
                    End If
                Next
            End If
            If Game.isGameKeyPressed(GameKey.MoveBackward) AndAlso Not Game.isGameKeyPressed(GameKey.EnterCar) Then
                For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                    If Exists(light_object) AndAlso light_object IsNot Nothing Then
                        If light_object.Position.DistanceTo(Ped.Position) <= 0.7 Then
                            light_object.Delete()
                        End If
                    End If
                Next
            End If
        End If

        ' A dead character loses lights within 0.5 on every tick. flash is not reset here, so if
        ' it was True, walking later rebuilds the light.
        If Player.Character.isDead = True Then
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        light_object.Delete()
                    End If
                End If
            Next
        End If

        ' In a vehicle, lights within 0.5 are hidden rather than deleted, and the next block shows
        ' them again once the character is on foot. Both blocks run every tick, so visibility is
        ' set anew each time.
        If Player.Character.isInVehicle = True Then
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        light_object.Visible = False
                    End If
                End If
            Next
        End If

        If Player.Character.isInVehicle = False Then
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        light_object.Visible = True
                    End If
                End If
            Next
        End If

        ' For a living character, each light within 1.0 is shown when none of five phone
        ' animations plays and the character is on foot. Otherwise it falls through to the lower
        ' check, which hides it only if within 0.5. Example: a light 0.8 away during
        ' cellphone_talk passes the distance test and fails the animation test. At the lower check
        ' 0.8 exceeds 0.5, so it keeps whatever visibility earlier blocks gave it.
        If Player.Character.isAlive = True Then
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 1.0 AndAlso light_object IsNot Nothing Then
                        ' Each test asks the game through the native IS_CHAR_PLAYING_ANIM whether
                        ' the character plays the named animation from set "cellphone". All five
                        ' must be False for the light to be shown.
                        If GTA.Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cell_text_to_ear") = False Then
                            If GTA.Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_talk") = False Then
                                If GTA.Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_text") = False Then
                                    If GTA.Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_out") = False Then
                                        If GTA.Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", Player.Character, "cellphone", "cellphone_in") = False Then
                                            If Player.Character.isInVehicle = False Then
                                                light_object.Visible = True
                                                ' Continue For skips the hide step below, so a light
                                                ' shown here stays shown for the rest of this loop.
                                                Continue For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Reached for every light not shown above, including lights more than 1.0 away.
                ' Those are left unchanged because the 0.5 test fails.
                If Exists(light_object) Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                        light_object.Visible = False
                    End If
                End If
            Next
        End If

        ' Runs last. When the current weapon's ammo is zero or less, lights within 0.7 are deleted
        ' on every tick. With flash True, a light rebuilt by walking earlier in this same tick is
        ' deleted here, after Flashlight2's wait.
        If Player.Character.Weapons.Current.Ammo <= 0 Then
            For Each light_object As GTA.Object In World.GetAllObjects("light_1")
                If Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) <= 0.7 Then
                        light_object.Delete()
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The Once-key handler removes lights within 0.5 and builds one through Flashlight2, the same
    ''' builder the tick handler uses, but with the keys' 0.5 radius. flash is not touched.
    ''' </summary>
    Private Sub Flashlight()

        For Each light_object As GTA.Object In GTA.World.GetAllObjects("light_1")
            If Exists(light_object) AndAlso light_object IsNot Nothing Then
                If light_object.Position.DistanceTo(Player.Character.Position) <= 0.5 Then
                    light_object.Delete()
                End If
            End If
        Next

        ' Deletion comes first so the new light is not added beside an old one. A light between
        ' 0.5 and 0.7 from the player is outside this step's radius and remains next to the new
        ' one.
        Flashlight2()

    End Sub

    ''' <summary>
    ''' Builds one light for the current weapon with the same offset table as the toggle handler,
    ''' but shows it right after attaching and waits 1000 ms afterwards. It never deletes anything,
    ''' so both callers, Flashlight and the tick handler, clear nearby lights before calling it.
    ''' </summary>
    Private Sub Flashlight2()
        ' As in the toggle, at most one case below matches. A weapon outside the table returns at
        ' once with nothing built and no wait.
        Dim currentWeapon As Weapon = Player.Character.Weapons.Current
        Dim Ped = Player.Character
        If Exists(Ped) AndAlso Ped IsNot Nothing Then
            If currentWeapon = Weapon.Handgun_Glock Then
                Dim Light1 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                    Light1.Visible = False
                    Light1.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    ' No wait separates this check from the attach, unlike the toggle, so the
                    ' light becomes visible in the same step it is attached.
                    If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                        Light1.Visible = True
                    End If
                    ' 1000 ms, ten times the toggle's 100 ms, with the light already shown. This
                    ' wait also decides how often the tick handler can rebuild the light while moving.
                    Wait(1000)
                Else
                    ' Second attempt when the first create gave no existing object. If it also
                    ' fails, the method returns without waiting.
                    Light1 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                        Light1.Visible = False
                        Light1.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                        If Exists(Light1) AndAlso Light1 IsNot Nothing Then
                            Light1.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            ' This case and the ones below match the toggle handler's offsets value for value;
            ' keep both tables equal when changing any of them.
            If currentWeapon = Weapon.Handgun_DesertEagle Then
                Dim Light2 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                    Light2.Visible = False
                    Light2.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                    If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                        Light2.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light2 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                        Light2.Visible = False
                        Light2.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                        If Exists(Light2) AndAlso Light2 IsNot Nothing Then
                            Light2.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.SMG_MP5 Then
                Dim Light3 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                    Light3.Visible = False
                    Light3.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                        Light3.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light3 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                        Light3.Visible = False
                        Light3.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                        If Exists(Light3) AndAlso Light3 IsNot Nothing Then
                            Light3.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.SMG_Uzi Then
                Dim Light4 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                    Light4.Visible = False
                    Light4.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                    If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                        Light4.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light4 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                        Light4.Visible = False
                        Light4.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                        If Exists(Light4) AndAlso Light4 IsNot Nothing Then
                            Light4.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.Shotgun_Baretta Then
                Dim Light5 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                    Light5.Visible = False
                    Light5.AttachToPed(Ped, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                        Light5.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light5 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                        Light5.Visible = False
                        Light5.AttachToPed(Ped, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                        If Exists(Light5) AndAlso Light5 IsNot Nothing Then
                            Light5.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.Shotgun_Basic Then
                Dim Light6 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                    Light6.Visible = False
                    Light6.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                        Light6.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light6 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                        Light6.Visible = False
                        Light6.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                        If Exists(Light6) AndAlso Light6 IsNot Nothing Then
                            Light6.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.Rifle_M4 Then
                Dim Light7 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                    Light7.Visible = False
                    Light7.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                        Light7.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light7 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                        Light7.Visible = False
                        Light7.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                        If Exists(Light7) AndAlso Light7 IsNot Nothing Then
                            Light7.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.Rifle_AK47 Then
                Dim Light8 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                    Light8.Visible = False
                    Light8.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                    If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                        Light8.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light8 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                        Light8.Visible = False
                        Light8.AttachToPed(Ped, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                        If Exists(Light8) AndAlso Light8 IsNot Nothing Then
                            Light8.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.SniperRifle_M40A1 Then
                Dim Light9 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                    Light9.Visible = False
                    Light9.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                    If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                        Light9.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light9 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                        Light9.Visible = False
                        Light9.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                        If Exists(Light9) AndAlso Light9 IsNot Nothing Then
                            Light9.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            If currentWeapon = Weapon.SniperRifle_Basic Then
                Dim Light10 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                    Light10.Visible = False
                    Light10.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                    If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                        Light10.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light10 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                        Light10.Visible = False
                        Light10.AttachToPed(Ped, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                        If Exists(Light10) AndAlso Light10 IsNot Nothing Then
                            Light10.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If

            ' This is the last case. After a case has matched, the later comparisons all fail, so
            ' the method returns right after that case's wait.
            If currentWeapon = Weapon.Heavy_RocketLauncher Then
                Dim Light11 = World.CreateObject("light_1", Ped.Position)
                If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                    Light11.Visible = False
                    Light11.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                    If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                        Light11.Visible = True
                    End If
                    Wait(1000)
                Else
                    Light11 = World.CreateObject("light_1", Ped.Position)
                    If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                        Light11.Visible = False
                        Light11.AttachToPed(Ped, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                        If Exists(Light11) AndAlso Light11 IsNot Nothing Then
                            Light11.Visible = True
                        End If
                        Wait(1000)
                    End If
                End If
            End If
        End If
    End Sub

End Class
