Imports System.Windows.Forms
Imports GTA
Imports GTA.Native

''' <summary>
''' Script that spawns three kinds of configured bodyguards into the player's group and keeps
''' light_1 (flashlight) and light_2 (laser sight) objects fixed to their guns. A light is tied to a
''' ped only by distance, never by a stored reference, so every step finds a ped's light by
''' searching all objects of that model near the ped.
''' </summary>
Public Class FlashlightBodyGuards
    Inherits Script
    'flashlight and laser
    Dim flashBG As Boolean = False

    ''' <summary>
    ''' Read once when the script is constructed. Every key handler works on this same group object.
    ''' </summary>
    Dim Group As Group = Player.Group
    ''' <summary>
    ''' All settings below are read once at construction from the SETTINGS section. Edits to the
    ''' file take effect only when the script is loaded again.
    ''' </summary>
    Dim Guard As String = Settings.GetValueString("Body Guard 1 Model", "SETTINGS", "M_Y_Nhelipilot")
    ''' <summary>
    ''' Health and armour are shared by all three bodyguard kinds.
    ''' </summary>
    Dim Health As Integer = Settings.GetValueInteger("Body Guard Health", "SETTINGS", 100)
    ''' <summary>
    ''' Armour is written after AddToGroup1, 2 or 3 returns, so this value replaces whatever armour
    ''' the spawned model started with. The default of 100 applies when the SETTINGS section has no
    ''' such key.
    ''' </summary>
    Dim Armor As Integer = Settings.GetValueInteger("Body Guard Armor", "SETTINGS", 100)
    ''' <summary>
    ''' Only the value 1 makes guards invincible. Any other value leaves them mortal. It applies to
    ''' all three kinds.
    ''' </summary>
    Dim Invin As Integer = Settings.GetValueInteger("Body Guards Invincible", "SETTINGS", 0)
    ''' <summary>
    ''' Weapon codes 1 to 16 are handled in BuildWeapons1. Any other value gives the guard no weapon
    ''' from this script.
    ''' </summary>
    Dim GUNZ As Integer = Settings.GetValueInteger("Body Guard 1 Weapon", "SETTINGS", 1)
    ''' <summary>
    ''' 0 means no light, 1 a light_1 flashlight and 2 a light_2 laser sight.
    ''' </summary>
    Dim Lamp As Integer = Settings.GetValueString("Body Guard 1 Weapon Lamp", "SETTINGS", 1)

    ''' <summary>
    ''' Passed as the model name straight to World.CreatePed in BuildABodyguard2. It has the same
    ''' default as Guard and Guard3, so with an empty settings file all three spawn keys create the
    ''' same model and differ only in their weapon, lamp and helmet values.
    ''' </summary>
    Dim Guard2 As String = Settings.GetValueString("Body Guard 2 Model", "SETTINGS", "M_Y_Nhelipilot")
    ''' <summary>
    ''' Uses the same 1 to 16 weapon code table as GUNZ and is read only by BuildWeapons2. The
    ''' default of 1 selects the Glock branch there.
    ''' </summary>
    Dim GUNZ2 As Integer = Settings.GetValueInteger("Body Guard 2 Weapon", "SETTINGS", 1)
    ''' <summary>
    ''' Same 0, 1 and 2 meaning as Lamp, read only by BuildWeapons2 when a kind 2 guard spawns. The
    ''' text from GetValueString is converted to Integer on assignment, so a value that is not a
    ''' number fails while the script is being constructed. The light keys ignore this setting and
    ''' choose their own model.
    ''' </summary>
    Dim Lamp2 As Integer = Settings.GetValueString("Body Guard 2 Weapon Lamp", "SETTINGS", 1)

    ''' <summary>
    ''' Model name for kind 3, used only by BuildABodyguard3 when it calls World.CreatePed.
    ''' </summary>
    Dim Guard3 As String = Settings.GetValueString("Body Guard 3 Model", "SETTINGS", "M_Y_Nhelipilot")
    ''' <summary>
    ''' Weapon code for kind 3, read by BuildWeapons3 with the same 1 to 16 table as GUNZ and GUNZ2.
    ''' </summary>
    Dim GUNZ3 As Integer = Settings.GetValueInteger("Body Guard 3 Weapon", "SETTINGS", 1)
    ''' <summary>
    ''' Light choice for kind 3, read by BuildWeapons3 when the guard spawns. It has the same 0, 1
    ''' and 2 meaning and the same conversion to Integer as Lamp and Lamp2.
    ''' </summary>
    Dim Lamp3 As Integer = Settings.GetValueString("Body Guard 3 Weapon Lamp", "SETTINGS", 1)

    ''' <summary>
    ''' Returns a value from min up to but not including max, as Random.Next does, so min 1 and max
    ''' 4 yields 1, 2 or 3. A max smaller than min makes Random.Next throw.
    ''' </summary>
    Private Function RandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
        ' A new Random is made on every call. On .NET Framework it is seeded from the clock, so
        ' two calls made very close together can return the same number.
        Dim random As New Random()
        Return random.Next(min, max)
    End Function

    ''' <summary>
    ''' Only 1 puts a helmet on. Any other value leaves the guard without one.
    ''' </summary>
    Dim Helm1 As Integer = Settings.GetValueInteger("Body Guard 1 Helmet", "SETTINGS", 0)
    ''' <summary>
    ''' Same rule as Helm1, for kind 2: only 1 adds a helmet. It is checked in BuildABodyguard2
    ''' before the guard joins the group.
    ''' </summary>
    Dim Helm2 As Integer = Settings.GetValueInteger("Body Guard 2 Helmet", "SETTINGS", 0)
    ''' <summary>
    ''' Same rule for kind 3, checked in BuildABodyguard3 before AddToGroup3 runs.
    ''' </summary>
    Dim Helm3 As Integer = Settings.GetValueInteger("Body Guard 3 Helmet", "SETTINGS", 0)

    ''' <summary>
    ''' Binds each action to a key read from SETTINGS. The key given here is the default.
    ''' </summary>
    Public Sub New()
        ' Each key is read from settings only here, while the script is constructed. A changed key
        ' binding therefore takes effect only when the script is loaded again, the same as the
        ' fields above.
        BindKey(Settings.GetValueKey("Enable Bodyguard Flashlights", "SETTINGS", Keys.J), AddressOf FlashlightBG)
        ' FlashlightBG and LaserSightBG both clear light_1 and light_2 near each member before
        ' building. Whichever of these two keys was pressed last therefore decides the light type
        ' every member holding a listed weapon carries.
        BindKey(Settings.GetValueKey("Enable Bodyguard Laser Sights", "SETTINGS", Keys.K), AddressOf LaserSightBG)
        ' Kinds 2 and 3 follow the same spawn path as kind 1, through their own AddToGroup and
        ' BuildWeapons methods. Each of these reads that kind's own model, weapon, lamp and helmet
        ' fields, while health, armour and invincibility are shared.
        BindKey(Settings.GetValueKey("Spawn Custom Bodyguard 2", "SETTINGS", Keys.N), AddressOf BuildABodyguard2)
        BindKey(Settings.GetValueKey("Spawn Custom Bodyguard 3", "SETTINGS", Keys.M), AddressOf BuildABodyguard3)
        BindKey(Settings.GetValueKey("Spawn Custom Bodyguard 1", "SETTINGS", Keys.B), AddressOf BuildABodyguard1)
        ' BodyguardWithLightRemoval empties the group that these spawn keys fill. That makes room
        ' again under the 7-member check in the three spawn methods.
        BindKey(Settings.GetValueKey("Disolve Group", "SETTINGS", Keys.L), AddressOf BodyguardWithLightRemoval)
        ' FirstDark always sets the same hour and minute. No setting changes the time it jumps to.
        BindKey(Settings.GetValueKey("Jump To Evening", "SETTINGS", Keys.T), AddressOf FirstDark)
    End Sub

    ''' <summary>
    ''' Unlocks the clock first, then sets it. The short Wait lets the game run between the two
    ''' calls.
    ''' </summary>
    Public Sub FirstDark()
        World.UnlockDayTime()
        Wait(10)
        ' Keep the on-screen text below in step with the hour and minute passed here.
        Native.Function.Call("SET_TIME_OF_DAY", 22, 30)
        ' The message is shown only after the time has been set. The same 4000 and 1 arguments are
        ' passed with every message in this script, so all messages behave alike.
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Time Changed To 22:30", 4000, 1)
    End Sub
#Region "Flashlight"
    ''' <summary>
    ''' Runs every tick for every ped and every light_1 object, so the work grows with the number of
    ''' peds times the number of lights. A light counts as a ped's when it is within 0.7 of that
    ''' ped's position. A light near another ped can therefore be hidden, shown or deleted on that
    ''' ped's account.
    ''' </summary>
    Private Sub LightSeeker1_Tick(sender As System.Object, e As System.EventArgs) Handles Me.Tick

        ' World.GetAllPeds is called again on every tick. Newly spawned guards and newly created
        ' lights are therefore handled without being recorded anywhere. The dead-ped step and the
        ' group steps below are separate tests on the same ped, and both may act on it in one
        ' tick.
        For Each target As Ped In World.GetAllPeds
            ' Each ped and each object in this handler must pass Exists and then the Nothing test
            ' before any of its properties are read.
            If Exists(target) Then
                If Not target Is Nothing Then
                    ' A dead ped's light is kept until the body is off screen, then deleted for
                    ' good.
                    If target.isDead AndAlso Not target.isOnScreen Then
                        'Remove the light while dead
                        For Each obj In World.GetAllObjects(New Model("light_1"))
                            ' The light_1 list is fetched again for every dead ped that is off
                            ' screen. Each such ped costs one full pass over all light_1 objects
                            ' in the world.
                            If Exists(obj) Then
                                If Not obj Is Nothing Then
                                    ' Matching uses the ped's position, not the hand bone the
                                    ' light hangs from. With the 0.7 limit, a light_1 0.6 from a
                                    ' dead, off-screen ped is deleted, and one 0.8 away is left
                                    ' for that tick.
                                    If obj.Position.DistanceTo(target.Position) <= 0.7 Then
                                        ' Neither tick handler ever creates a light. Once deleted,
                                        ' a light comes back only through a light key press or a
                                        ' new spawn.
                                        obj.Delete()
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' Existence is tested again because this is a second, separate pass over the same ped.
            ' The step above deletes objects only, never the ped itself.
            If Exists(target) Then
                If Not target Is Nothing Then
                    ' The remaining steps apply only to group members. They run in this order each
                    ' tick, so a later step overrides an earlier step's Visible in the same tick.
                    If target.isInGroup Then
                        'if driving
                        If target.isInVehicle Then
                            ' Lights stay hidden while the guard is in a vehicle.
                            For Each obj In World.GetAllObjects(New Model("light_1"))
                                ' One full pass over all light_1 objects for this ped. Each step
                                ' below repeats the same search, so a group member on foot can
                                ' cost up to four passes per tick.
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        If obj.Position.DistanceTo(target.Position) <= 0.7 Then
                                            ' Only Visible changes here and the object is not
                                            ' deleted, so a later show step can bring back the
                                            ' same light.
                                            obj.Visible = False
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'if in group on foot without weapon out
                        If Not target.isInVehicle AndAlso Player.Character.Weapons.Unarmed = Weapon.Unarmed Then
                            ' Makes the light visible again when the guard is on foot and the
                            ' condition above holds. The tuck step below may hide it again in the
                            ' same tick.
                            For Each obj In World.GetAllObjects(New Model("light_1"))
                                ' For a guard in a vehicle this show step is skipped, so the hide
                                ' done above is not undone in the same tick.
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        ' Uses the same 0.7 limit as the hide step, so a light
                                        ' hidden while in a vehicle is the same one shown again on
                                        ' foot.
                                        If obj.Position.DistanceTo(target.Position) <= 0.7 Then
                                            ' The test above compares
                                            ' Player.Character.Weapons.Unarmed with
                                            ' Weapon.Unarmed. It reads the player's weapon set,
                                            ' not the guard's, so the guard's own weapon plays no
                                            ' part in this step.
                                            obj.Visible = True
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'dispose of light when no ammo
                        If target.Weapons.Current.Ammo <= 0 Then
                            ' Deletes rather than hides, so the light is gone until a light key is
                            ' pressed again. Guards built by this script start with 999999 rounds.
                            For Each obj In World.GetAllObjects(New Model("light_1"))
                                ' Only the guard's current weapon is read. A guard whose current
                                ' weapon shows 0 rounds loses the light, even if its other weapons
                                ' still have ammo.
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        ' Deletion uses the same 0.7 limit as the hide and show
                                        ' steps, so the light removed is the same one those steps
                                        ' act on.
                                        If obj.Position.DistanceTo(target.Position) <= 0.7 Then
                                            ' After this delete, the later hide step finds no
                                            ' light for this guard in the same tick, and the show
                                            ' step finds none on the next tick.
                                            obj.Delete()
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'Tuck This To The Side While Not In A Gun Fight
                        If Player.Character.Weapons.Current Is Player.Character.Weapons.Unarmed Then
                            ' This runs after the show step, so while the player holds no weapon
                            ' the light ends each tick hidden. Keep it last.
                            For Each obj In World.GetAllObjects(New Model("light_1"))
                                ' This test differs from the show step's. It checks that the
                                ' player's current weapon is the unarmed slot, so it depends on
                                ' what the player holds at this moment.
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        If obj.Position.DistanceTo(target.Position) <= 0.7 Then
                                            obj.Visible = False
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Same steps as LightSeeker1_Tick, but for light_2 laser objects. Most steps match them to a
    ''' ped within 0.5 of its position instead of 0.7.
    ''' </summary>
    Private Sub LightSeeker2_Tick(sender As System.Object, e As System.EventArgs) Handles Me.Tick

        ' A second Tick handler beside LightSeeker1_Tick. The two walk all peds separately on each
        ' tick, one for light_1 and one for light_2, so every tick makes two passes over all peds.
        For Each target As Ped In World.GetAllPeds
            If Exists(target) Then
                If Not target Is Nothing Then
                    ' Same dead and off-screen rule as in LightSeeker1_Tick, here applied to
                    ' light_2 objects.
                    If target.isDead AndAlso Not target.isOnScreen Then
                        'Remove the light while dead
                        For Each obj In World.GetAllObjects(New Model("light_2"))
                            If Exists(obj) Then
                                If Not obj Is Nothing Then
                                    ' With 0.5 instead of 0.7, a laser 0.6 from a dead ped is not
                                    ' deleted here, while a flashlight at that distance would be
                                    ' deleted by the other handler.
                                    If obj.Position.DistanceTo(target.Position) <= 0.5 Then
                                        obj.Delete()
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            If Exists(target) Then
                If Not target Is Nothing Then
                    ' Group members only, with the same step order as LightSeeker1_Tick: hide in a
                    ' vehicle, show on foot, delete on zero ammo, then hide when the player is
                    ' unarmed.
                    If target.isInGroup Then
                        'if driving
                        If target.isInVehicle Then
                            ' The laser is hidden while the member is in any vehicle, whether or
                            ' not it is driving.
                            For Each obj In World.GetAllObjects(New Model("light_2"))
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        If obj.Position.DistanceTo(target.Position) <= 0.5 Then
                                            ' Only Visible changes, so the laser returns when the
                                            ' show step later runs for the same guard on foot.
                                            obj.Visible = False
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'if in group on foot without weapon out
                        If Not target.isInVehicle AndAlso Player.Character.Weapons.Unarmed = Weapon.Unarmed Then
                            ' Uses the same player-side weapon test as the flashlight show step,
                            ' not the guard's own weapon.
                            For Each obj In World.GetAllObjects(New Model("light_2"))
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        If obj.Position.DistanceTo(target.Position) <= 0.5 Then
                                            ' Shown within 0.5 only, the limit every light_2 step
                                            ' in this handler uses except the final hide.
                                            obj.Visible = True
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'dispose of light when no ammo
                        If target.Weapons.Current.Ammo <= 0 Then
                            ' Same ammo rule as for light_1. A deleted laser returns only through
                            ' a light key press or a new spawn.
                            For Each obj In World.GetAllObjects(New Model("light_2"))
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        If obj.Position.DistanceTo(target.Position) <= 0.5 Then
                                            obj.Delete()
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'Tuck This To The Side While Not In A Gun Fight
                        If Player.Character.Weapons.Current Is Player.Character.Weapons.Unarmed Then
                            ' As in LightSeeker1_Tick, this step must stay after the show step so
                            ' it has the last word each tick.
                            For Each obj In World.GetAllObjects(New Model("light_2"))
                                If Exists(obj) Then
                                    If Not obj Is Nothing Then
                                        ' This search uses 0.7, wider than the 0.5 of the other
                                        ' light_2 steps. A laser between 0.5 and 0.7 from a member
                                        ' can therefore be hidden here but is never shown by the
                                        ' show step above.
                                        If obj.Position.DistanceTo(target.Position) <= 0.7 Then
                                            obj.Visible = False
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Bound to the flashlight key. For every group member except the player, it deletes any
    ''' light_1 or light_2 within 0.5 of the member. It then attaches one new light_1 placed for the
    ''' weapon the member holds now. Clearing first means pressing this key again, or pressing it
    ''' after the laser key, swaps the light instead of stacking a second one. A member holding a
    ''' weapon not listed below loses its light and gets none.
    ''' </summary>
    Private Sub FlashlightBG()
        ' Printed before any light is built. It appears even when no member holds a listed weapon
        ' or the group has no members besides the player.
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Bodyguards Flashlights On", 4000, 1)
        ' The ped list is taken once. Peds that appear during the 100 ms waits below are not
        ' handled until the next key press.
        Dim targets As Ped() = World.GetAllPeds
        ' Every ped in the world is visited, but only group members other than the player get past
        ' the three checks below.
        For Each target As Ped In targets
            If Exists(target) Then
                If target.isInGroup Then
                    ' The player's own character is skipped, so no light is cleared from or built
                    ' on it.
                    If Not target = Player.Character Then

                        ' The same ped passed Exists a moment ago. The clearing runs only while it
                        ' still exists.
                        If Exists(target) Then
                            If Not target Is Nothing Then

                                'remove
                                For Each obj In World.GetAllObjects(New Model("light_1"))
                                    If Exists(obj) Then
                                        If Not obj Is Nothing Then
                                            ' Clearing uses 0.5, tighter than the 0.7 of
                                            ' LightSeeker1_Tick. A light_1 0.6 from the member
                                            ' survives this clear, yet the tick handler still
                                            ' treats it as the member's.
                                            If obj.Position.DistanceTo(target.position) <= 0.5 Then
                                                obj.delete()
                                            End If
                                        End If
                                    End If
                                Next

                                'remove
                                For Each obj2 In World.GetAllObjects(New Model("light_2"))
                                    If Exists(obj2) Then
                                        If Not obj2 Is Nothing Then
                                            ' Removing light_2 as well means a member who carried
                                            ' a laser, from spawning or from the laser key, ends
                                            ' with only the new flashlight.
                                            If obj2.Position.DistanceTo(target.position) <= 0.5 Then
                                                obj2.delete()
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        End If

                        'rebuild
                        Dim wp As GTA.Weapon = target.weapons.current
                        ' The light is placed for the weapon held at the moment the key is
                        ' pressed. A member who later switches weapons keeps the old placement
                        ' until the key is pressed again. Guards spawned here have
                        ' CanSwitchWeapons turned off.
                        If wp = Weapon.Handgun_Glock Then
                            ' Created at the member's position. AttachToPed then moves it onto the
                            ' bone, so the creation point matters only before attaching.
                            Dim glock_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            ' If Exists fails, the Else branch below makes one more attempt. If
                            ' only the Nothing test fails, nothing more is tried for this member.
                            If Exists(glock_1) Then
                                If Not glock_1 Is Nothing Then
                                    ' Hidden before attaching and shown only after the wait, so it
                                    ' is never visible at the spot where it was created.
                                    glock_1.Visible = False
                                    ' The right hand bone, with per-weapon position and rotation offsets.
                                    ' Keep these in step with the same weapon in LaserSightBG and
                                    ' BuildWeapons1 to 3, so a rebuilt light sits where the
                                    ' spawned one did.
                                    glock_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                                    ' Wait hands control back to the game for 100 ms per light. A
                                    ' key press therefore takes about 100 ms for each member
                                    ' holding a listed weapon. The object can also be removed in
                                    ' the meantime, which is why its existence is checked again
                                    ' before it is shown.
                                    Wait(100)
                                    If Exists(glock_1) Then
                                        If Not glock_1 Is Nothing Then
                                            ' Shown only after the attachment has had the 100 ms
                                            ' wait, so the light first appears already on the gun.
                                            glock_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ' If the first object did not come into existence, one more is
                                ' created with the same steps. If that also fails, the member is
                                ' left without a light.
                                glock_1 = World.CreateObject("light_1", target.Position)
                                ' The second attempt repeats the first one's hide, attach, wait
                                ' and show steps with the same vectors.
                                If Exists(glock_1) Then
                                    If Not glock_1 Is Nothing Then
                                        glock_1.Visible = False
                                        glock_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                                        Wait(100)
                                        If Exists(glock_1) Then
                                            If Not glock_1 Is Nothing Then
                                                glock_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If

                        ' Each weapon check is a separate If, but wp holds one value, so at most
                        ' one light is created per member.
                        If wp = Weapon.Handgun_DesertEagle Then
                            ' The Desert Eagle's offsets are close to the Glock's: -0.2 and -0.021
                            ' instead of -0.22 and -0.012 on the first two position axes, with the
                            ' same rotation.
                            Dim eagleEye_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(eagleEye_1) Then
                                If Not eagleEye_1 Is Nothing Then
                                    eagleEye_1.Visible = False
                                    ' Keep in step with the Desert Eagle branch in LaserSightBG
                                    ' and code 2 in BuildWeapons1 to 3, which use the same two
                                    ' vectors.
                                    eagleEye_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                                    Wait(100)
                                    If Exists(eagleEye_1) Then
                                        If Not eagleEye_1 Is Nothing Then
                                            eagleEye_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                eagleEye_1 = World.CreateObject("light_1", target.Position)
                                If Exists(eagleEye_1) Then
                                    If Not eagleEye_1 Is Nothing Then
                                        eagleEye_1.Visible = False
                                        eagleEye_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                                        Wait(100)
                                        If Exists(eagleEye_1) Then
                                            If Not eagleEye_1 Is Nothing Then
                                                eagleEye_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The MP5's position offsets equal the M4's except on the second axis, 0
                        ' here against 0.02. Its rotation is nonzero only on the third axis.
                        If wp = Weapon.SMG_MP5 Then
                            Dim mp5_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(mp5_1) Then
                                If Not mp5_1 Is Nothing Then
                                    mp5_1.Visible = False
                                    ' Same vectors as the MP5 branch in LaserSightBG and code 4 in
                                    ' BuildWeapons1 to 3.
                                    mp5_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                                    Wait(100)
                                    If Exists(mp5_1) Then
                                        If Not mp5_1 Is Nothing Then
                                            mp5_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                mp5_1 = World.CreateObject("light_1", target.Position)
                                If Exists(mp5_1) Then
                                    If Not mp5_1 Is Nothing Then
                                        mp5_1.Visible = False
                                        mp5_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                                        Wait(100)
                                        If Exists(mp5_1) Then
                                            If Not mp5_1 Is Nothing Then
                                                mp5_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The Uzi uses the same offsets as weapon code 3 in BuildWeapons1.
                        If wp = Weapon.SMG_Uzi Then
                            Dim uzi_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(uzi_1) Then
                                If Not uzi_1 Is Nothing Then
                                    uzi_1.Visible = False
                                    ' The Uzi's rotation is the only one here with a negative
                                    ' second value, -0.09, and it has the largest third value,
                                    ' 0.18.
                                    uzi_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                                    Wait(100)
                                    If Exists(uzi_1) Then
                                        If Not uzi_1 Is Nothing Then
                                            uzi_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                uzi_1 = World.CreateObject("light_1", target.Position)
                                If Exists(uzi_1) Then
                                    If Not uzi_1 Is Nothing Then
                                        uzi_1.Visible = False
                                        uzi_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                                        Wait(100)
                                        If Exists(uzi_1) Then
                                            If Not uzi_1 Is Nothing Then
                                                uzi_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If


                        ' The Baretta light sits furthest along the first position axis of any
                        ' weapon here, at 0.29, against 0.1 for the basic shotgun below.
                        If wp = Weapon.Shotgun_Baretta Then
                            Dim baretta_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(baretta_1) Then
                                If Not baretta_1 Is Nothing Then
                                    baretta_1.Visible = False
                                    ' Same vectors as the Baretta branch in LaserSightBG and code
                                    ' 6 in BuildWeapons1 to 3.
                                    baretta_1.AttachToPed(target, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                                    Wait(100)
                                    If Exists(baretta_1) Then
                                        If Not baretta_1 Is Nothing Then
                                            baretta_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                baretta_1 = World.CreateObject("light_1", target.Position)
                                If Exists(baretta_1) Then
                                    If Not baretta_1 Is Nothing Then
                                        baretta_1.Visible = False
                                        baretta_1.AttachToPed(target, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                                        Wait(100)
                                        If Exists(baretta_1) Then
                                            If Not baretta_1 Is Nothing Then
                                                baretta_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The basic shotgun shares the Baretta's third rotation value, -0.015, but
                        ' uses 0.09 instead of 0.065 for the second.
                        If wp = Weapon.Shotgun_Basic Then
                            Dim shotgun_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(shotgun_1) Then
                                If Not shotgun_1 Is Nothing Then
                                    shotgun_1.Visible = False
                                    shotgun_1.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                                    Wait(100)
                                    If Exists(shotgun_1) Then
                                        If Not shotgun_1 Is Nothing Then
                                            shotgun_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                shotgun_1 = World.CreateObject("light_1", target.Position)
                                If Exists(shotgun_1) Then
                                    If Not shotgun_1 Is Nothing Then
                                        shotgun_1.Visible = False
                                        shotgun_1.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                                        Wait(100)
                                        If Exists(shotgun_1) Then
                                            If Not shotgun_1 Is Nothing Then
                                                shotgun_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The M4 and AK47 share a rotation of 0.1 and -0.04. They differ in
                        ' position: 0.028 and 0.02 for the M4 against 0.1 and 0 for the AK47 on
                        ' the first two axes.
                        If wp = Weapon.Rifle_M4 Then
                            Dim ar3_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(ar3_1) Then
                                If Not ar3_1 Is Nothing Then
                                    ar3_1.Visible = False
                                    ar3_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                                    Wait(100)
                                    If Exists(ar3_1) Then
                                        If Not ar3_1 Is Nothing Then
                                            ar3_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ar3_1 = World.CreateObject("light_1", target.Position)
                                If Exists(ar3_1) Then
                                    If Not ar3_1 Is Nothing Then
                                        ar3_1.Visible = False
                                        ar3_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                                        Wait(100)
                                        If Exists(ar3_1) Then
                                            If Not ar3_1 Is Nothing Then
                                                ar3_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' These are the offsets of code 7 in BuildWeapons1 to 3, and the M4 above
                        ' matches code 8. The order of weapons here therefore differs from the
                        ' order of the code table.
                        If wp = Weapon.Rifle_AK47 Then
                            Dim ar4_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(ar4_1) Then
                                If Not ar4_1 Is Nothing Then
                                    ar4_1.Visible = False
                                    ar4_1.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                                    Wait(100)
                                    If Exists(ar4_1) Then
                                        If Not ar4_1 Is Nothing Then
                                            ar4_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ar4_1 = World.CreateObject("light_1", target.Position)
                                If Exists(ar4_1) Then
                                    If Not ar4_1 Is Nothing Then
                                        ar4_1.Visible = False
                                        ar4_1.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                                        Wait(100)
                                        If Exists(ar4_1) Then
                                            If Not ar4_1 Is Nothing Then
                                                ar4_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Both sniper rifles share these flashlight offsets. LaserSightBG and
                        ' BuildWeapons1 to 3 use different ones for them.
                        If wp = Weapon.SniperRifle_M40A1 Then
                            Dim sniper_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(sniper_1) Then
                                If Not sniper_1 Is Nothing Then
                                    sniper_1.Visible = False
                                    ' No rotation at all, the same as the basic sniper and the
                                    ' rocket launcher.
                                    sniper_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                                    Wait(100)
                                    If Exists(sniper_1) Then
                                        If Not sniper_1 Is Nothing Then
                                            sniper_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                sniper_1 = World.CreateObject("light_1", target.Position)
                                If Exists(sniper_1) Then
                                    If Not sniper_1 Is Nothing Then
                                        sniper_1.Visible = False
                                        sniper_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                                        Wait(100)
                                        If Exists(sniper_1) Then
                                            If Not sniper_1 Is Nothing Then
                                                sniper_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Same vectors as the M40A1 branch above, so both sniper rifles get the
                        ' same flashlight placement.
                        If wp = Weapon.SniperRifle_Basic Then
                            Dim sniper2_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(sniper2_1) Then
                                If Not sniper2_1 Is Nothing Then
                                    sniper2_1.Visible = False
                                    sniper2_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                                    Wait(100)
                                    If Exists(sniper2_1) Then
                                        If Not sniper2_1 Is Nothing Then
                                            sniper2_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                sniper2_1 = World.CreateObject("light_1", target.Position)
                                If Exists(sniper2_1) Then
                                    If Not sniper2_1 Is Nothing Then
                                        sniper2_1.Visible = False
                                        sniper2_1.AttachToPed(target, Bone.RightHand, New Vector3(0.028, -0.015, -0.005), New Vector3(0, 0, 0))
                                        Wait(100)
                                        If Exists(sniper2_1) Then
                                            If Not sniper2_1 Is Nothing Then
                                                sniper2_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The rocket launcher uses the same two vectors in all four places: here,
                        ' LaserSightBG and code 11 in BuildWeapons1 to 3.
                        If wp = Weapon.Heavy_RocketLauncher Then
                            Dim rpg_1 As GTA.Object = World.CreateObject("light_1", target.Position)
                            If Exists(rpg_1) Then
                                If Not rpg_1 Is Nothing Then
                                    rpg_1.Visible = False
                                    rpg_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                                    Wait(100)
                                    If Exists(rpg_1) Then
                                        If Not rpg_1 Is Nothing Then
                                            rpg_1.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ' Second attempt for the rocket launcher, made only when the first
                                ' object failed Exists.
                                rpg_1 = World.CreateObject("light_1", target.Position)
                                If Exists(rpg_1) Then
                                    If Not rpg_1 Is Nothing Then
                                        rpg_1.Visible = False
                                        rpg_1.AttachToPed(target, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                                        Wait(100)
                                        If Exists(rpg_1) Then
                                            If Not rpg_1 Is Nothing Then
                                                rpg_1.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next
    End Sub


    'laser sight
    Private Sub LaserSightBG()
        ' Bound to the laser key. It clears and rebuilds lights the same way as FlashlightBG, but
        ' with light_2 objects. Its offsets match FlashlightBG's except for the two sniper rifles.
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Bodyguards Laser Sights On", 4000, 1)
        ' Taken once, as in FlashlightBG. Peds that appear during the 100 ms waits are handled
        ' only at the next press.
        Dim targets As Ped() = World.GetAllPeds
        For Each target As Ped In targets
            If Exists(target) Then
                If target.isInGroup Then
                    ' The player's own character is skipped here too, so the player never gets a
                    ' laser from this key.
                    If Not target = Player.Character Then

                        ' Same 0.5 search as FlashlightBG, so a member's flashlight is also
                        ' removed when the laser key is pressed.
                        If Exists(target) Then
                            If Not target Is Nothing Then

                                'remove
                                For Each obj In World.GetAllObjects(New Model("light_1"))
                                    If Exists(obj) Then
                                        If Not obj Is Nothing Then
                                            ' Any light_1 at 0.5 or closer is removed. A
                                            ' flashlight from spawning or from the flashlight key
                                            ' is therefore replaced by the new laser.
                                            If obj.Position.DistanceTo(target.position) <= 0.5 Then
                                                obj.delete()
                                            End If
                                        End If
                                    End If
                                Next

                                'remove
                                For Each obj2 In World.GetAllObjects(New Model("light_2"))
                                    If Exists(obj2) Then
                                        If Not obj2 Is Nothing Then
                                            ' Any laser within 0.5 is removed first, so pressing
                                            ' this key twice leaves one light_2 on the member, not
                                            ' two.
                                            If obj2.Position.DistanceTo(target.position) <= 0.5 Then
                                                obj2.delete()
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        End If

                        'rebuild
                        Dim wp As GTA.Weapon = target.weapons.current
                        ' wp holds one weapon, so at most one of the branches below creates a
                        ' laser for this member.
                        If wp = Weapon.Handgun_Glock Then
                            ' Same placement as the Glock flashlight in FlashlightBG; only the
                            ' model differs.
                            Dim glock_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(glock_2) Then
                                If Not glock_2 Is Nothing Then
                                    glock_2.Visible = False
                                    glock_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                                    ' Same 100 ms per light and the same recheck of existence as
                                    ' in FlashlightBG.
                                    Wait(100)
                                    If Exists(glock_2) Then
                                        If Not glock_2 Is Nothing Then
                                            glock_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ' One more attempt, made when the first laser failed Exists. If
                                ' this also fails, the member is left without a laser.
                                glock_2 = World.CreateObject("light_2", target.Position)
                                If Exists(glock_2) Then
                                    If Not glock_2 Is Nothing Then
                                        glock_2.Visible = False
                                        glock_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                                        Wait(100)
                                        If Exists(glock_2) Then
                                            If Not glock_2 Is Nothing Then
                                                glock_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If

                        ' Same Desert Eagle vectors as in FlashlightBG and code 2 of BuildWeapons1
                        ' to 3.
                        If wp = Weapon.Handgun_DesertEagle Then
                            Dim eagleEye_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(eagleEye_2) Then
                                If Not eagleEye_2 Is Nothing Then
                                    eagleEye_2.Visible = False
                                    eagleEye_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                                    Wait(100)
                                    If Exists(eagleEye_2) Then
                                        If Not eagleEye_2 Is Nothing Then
                                            eagleEye_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                eagleEye_2 = World.CreateObject("light_2", target.Position)
                                If Exists(eagleEye_2) Then
                                    If Not eagleEye_2 Is Nothing Then
                                        eagleEye_2.Visible = False
                                        eagleEye_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                                        Wait(100)
                                        If Exists(eagleEye_2) Then
                                            If Not eagleEye_2 Is Nothing Then
                                                eagleEye_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If wp = Weapon.SMG_MP5 Then
                            Dim mp5_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(mp5_2) Then
                                If Not mp5_2 Is Nothing Then
                                    mp5_2.Visible = False
                                    mp5_2.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                                    Wait(100)
                                    If Exists(mp5_2) Then
                                        If Not mp5_2 Is Nothing Then
                                            mp5_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                mp5_2 = World.CreateObject("light_2", target.Position)
                                If Exists(mp5_2) Then
                                    If Not mp5_2 Is Nothing Then
                                        mp5_2.Visible = False
                                        mp5_2.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                                        Wait(100)
                                        If Exists(mp5_2) Then
                                            If Not mp5_2 Is Nothing Then
                                                mp5_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The Uzi laser shares the Uzi flashlight's vectors, including the
                        ' rotation on all three axes.
                        If wp = Weapon.SMG_Uzi Then
                            Dim uzi_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(uzi_2) Then
                                If Not uzi_2 Is Nothing Then
                                    uzi_2.Visible = False
                                    uzi_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                                    Wait(100)
                                    If Exists(uzi_2) Then
                                        If Not uzi_2 Is Nothing Then
                                            uzi_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                uzi_2 = World.CreateObject("light_2", target.Position)
                                If Exists(uzi_2) Then
                                    If Not uzi_2 Is Nothing Then
                                        uzi_2.Visible = False
                                        uzi_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                                        Wait(100)
                                        If Exists(uzi_2) Then
                                            If Not uzi_2 Is Nothing Then
                                                uzi_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If


                        ' Baretta laser, placed with the same vectors as the Baretta flashlight.
                        If wp = Weapon.Shotgun_Baretta Then
                            Dim baretta_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(baretta_2) Then
                                If Not baretta_2 Is Nothing Then
                                    baretta_2.Visible = False
                                    baretta_2.AttachToPed(target, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                                    Wait(100)
                                    If Exists(baretta_2) Then
                                        If Not baretta_2 Is Nothing Then
                                            baretta_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                baretta_2 = World.CreateObject("light_2", target.Position)
                                If Exists(baretta_2) Then
                                    If Not baretta_2 Is Nothing Then
                                        baretta_2.Visible = False
                                        baretta_2.AttachToPed(target, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                                        Wait(100)
                                        If Exists(baretta_2) Then
                                            If Not baretta_2 Is Nothing Then
                                                baretta_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If wp = Weapon.Shotgun_Basic Then
                            Dim shotgun_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(shotgun_2) Then
                                If Not shotgun_2 Is Nothing Then
                                    shotgun_2.Visible = False
                                    shotgun_2.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                                    Wait(100)
                                    If Exists(shotgun_2) Then
                                        If Not shotgun_2 Is Nothing Then
                                            shotgun_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                shotgun_2 = World.CreateObject("light_2", target.Position)
                                If Exists(shotgun_2) Then
                                    If Not shotgun_2 Is Nothing Then
                                        shotgun_2.Visible = False
                                        shotgun_2.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                                        Wait(100)
                                        If Exists(shotgun_2) Then
                                            If Not shotgun_2 Is Nothing Then
                                                shotgun_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' M4 laser, with the same vectors as the M4 flashlight and code 8 of
                        ' BuildWeapons1 to 3.
                        If wp = Weapon.Rifle_M4 Then
                            Dim ar3_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(ar3_2) Then
                                If Not ar3_2 Is Nothing Then
                                    ar3_2.Visible = False
                                    ar3_2.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                                    Wait(100)
                                    If Exists(ar3_2) Then
                                        If Not ar3_2 Is Nothing Then
                                            ar3_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ar3_2 = World.CreateObject("light_2", target.Position)
                                If Exists(ar3_2) Then
                                    If Not ar3_2 Is Nothing Then
                                        ar3_2.Visible = False
                                        ar3_2.AttachToPed(target, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                                        Wait(100)
                                        If Exists(ar3_2) Then
                                            If Not ar3_2 Is Nothing Then
                                                ar3_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' AK47 laser, with the same vectors as the AK47 flashlight and code 7 of
                        ' BuildWeapons1 to 3.
                        If wp = Weapon.Rifle_AK47 Then
                            Dim ar4_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(ar4_2) Then
                                If Not ar4_2 Is Nothing Then
                                    ar4_2.Visible = False
                                    ar4_2.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                                    Wait(100)
                                    If Exists(ar4_2) Then
                                        If Not ar4_2 Is Nothing Then
                                            ar4_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ar4_2 = World.CreateObject("light_2", target.Position)
                                If Exists(ar4_2) Then
                                    If Not ar4_2 Is Nothing Then
                                        ar4_2.Visible = False
                                        ar4_2.AttachToPed(target, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                                        Wait(100)
                                        If Exists(ar4_2) Then
                                            If Not ar4_2 Is Nothing Then
                                                ar4_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' These M40A1 and basic sniper laser offsets are the ones BuildWeapons1 to
                        ' 3 use for both light types.
                        If wp = Weapon.SniperRifle_M40A1 Then
                            Dim sniper_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(sniper_2) Then
                                If Not sniper_2 Is Nothing Then
                                    sniper_2.Visible = False
                                    sniper_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                                    Wait(100)
                                    If Exists(sniper_2) Then
                                        If Not sniper_2 Is Nothing Then
                                            sniper_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                sniper_2 = World.CreateObject("light_2", target.Position)
                                If Exists(sniper_2) Then
                                    If Not sniper_2 Is Nothing Then
                                        sniper_2.Visible = False
                                        sniper_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                                        Wait(100)
                                        If Exists(sniper_2) Then
                                            If Not sniper_2 Is Nothing Then
                                                sniper_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If wp = Weapon.SniperRifle_Basic Then
                            Dim sniper2_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(sniper2_2) Then
                                If Not sniper2_2 Is Nothing Then
                                    sniper2_2.Visible = False
                                    ' The basic sniper laser sits further back on the first axis,
                                    ' at -0.16, and higher on the third, at 0.07, than the M40A1
                                    ' laser's -0.03 and 0.05.
                                    sniper2_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                                    Wait(100)
                                    If Exists(sniper2_2) Then
                                        If Not sniper2_2 Is Nothing Then
                                            sniper2_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                sniper2_2 = World.CreateObject("light_2", target.Position)
                                If Exists(sniper2_2) Then
                                    If Not sniper2_2 Is Nothing Then
                                        sniper2_2.Visible = False
                                        sniper2_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                                        Wait(100)
                                        If Exists(sniper2_2) Then
                                            If Not sniper2_2 Is Nothing Then
                                                sniper2_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Rocket launcher laser, with the vectors shared by every rocket launcher
                        ' light in this script.
                        If wp = Weapon.Heavy_RocketLauncher Then
                            Dim rpg_2 As GTA.Object = World.CreateObject("light_2", target.Position)
                            If Exists(rpg_2) Then
                                If Not rpg_2 Is Nothing Then
                                    rpg_2.Visible = False
                                    rpg_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                                    Wait(100)
                                    If Exists(rpg_2) Then
                                        If Not rpg_2 Is Nothing Then
                                            rpg_2.Visible = True
                                        End If
                                    End If
                                End If
                            Else
                                ' Second attempt for the rocket launcher laser, after the first
                                ' failed Exists.
                                rpg_2 = World.CreateObject("light_2", target.Position)
                                If Exists(rpg_2) Then
                                    If Not rpg_2 Is Nothing Then
                                        rpg_2.Visible = False
                                        rpg_2.AttachToPed(target, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                                        Wait(100)
                                        If Exists(rpg_2) Then
                                            If Not rpg_2 Is Nothing Then
                                                rpg_2.Visible = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Spawns one guard of kind 1, placed on the ground 3 units from the player. There is no count
    ''' per kind, so each press adds another guard. The only limit is that the player's group must
    ''' report fewer than 7 members. All three spawn keys share that limit, and members added by
    ''' other means also count toward it.
    ''' </summary>
    Private Sub BuildABodyguard1()
        ' The count is read on every press. With 6 members the check passes and one more guard is
        ' added. With 7, the press does nothing and prints no message.
        If Group.MemberCount < 7 Then
            ' Around(3) gives a point 3 units from the player's position, and ToGround moves it to
            ' ground height there. The model is the Guard setting string.
            Dim ped As Ped = World.CreatePed(Guard, Player.Character.Position.Around(3).ToGround)
            ' If the model cannot be created, the press ends here with no message.
            If Exists(ped) Then
                If Not ped Is Nothing Then
                    ' Helmet and invincibility are applied before the guard joins the group.
                    If Helm1 = 1 Then
                        ' The helmet is applied to the fresh ped before any other setup, and only
                        ' when Helm1 is 1.
                        PutOnTheDamnHelmet(ped)
                    End If
                    If Invin = 1 Then
                        CantKillUs(ped)
                    End If
                    ' The guard joins the group and gets its weapon and light before its health
                    ' and armour from settings are set. When a light is added, AddToGroup1 waits
                    ' 100 ms, so the guard stands in the world for that time before those values
                    ' apply.
                    AddToGroup1(ped)
                    ' Set after AddToGroup1 returns, so it replaces the health the model started
                    ' with. This also happens for an invincible guard.
                    ped.Health = Health
                    ped.Armor = Armor
                    ' MaxHealth is fixed at 1000 whatever the Health setting is.
                    ped.MaxHealth = 1000
                    ' Printed last, after health, armour and MaxHealth have all been set.
                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Custom Bodyguard 1 Spawned", 4000, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up a new guard and adds it to the player's group. It returns without changes for a ped
    ''' that no longer exists or is already a member, so this path never builds weapons or lights
    ''' twice for the same ped.
    ''' </summary>
    Private Sub AddToGroup1(ByVal p As Ped)
        If Not Exists(p) Then Return
        ' A ped already in the group returns here before any flag is set. A repeated call
        ' therefore cannot reset its weapons or attach a second light.
        If Group.isMember(p) Then Return
        ' Puts the guard in the same interior room as the player.
        p.CurrentRoom = Player.Character.CurrentRoom

        ' These behaviour flags are set before the ped joins the group, and are the same for all
        ' three kinds.
        p.WillDoDrivebys = True
        p.PriorityTargetForEnemies = True
        p.DuckWhenAimedAtByGroupMember = True

        p.SetPathfinding(True, True, True)

        ' Accuracy 100 is given to every guard of every kind; there is no setting for it.
        p.AlwaysDiesOnLowHealth = True
        p.Accuracy = 100
        ' Keeps the guard on the one weapon given in BuildWeapons1. Light offsets are chosen per
        ' weapon, so a switch would leave the light placed for the old weapon.
        p.CanSwitchWeapons = False

        'RELATIONSHIP GROUPS
        p.RelationshipGroup = 0
        ' The value 0 is used for the relationship group, the relationship change and the damage
        ' rule in all three AddToGroup methods. Change them together.
        p.ChangeRelationship(0, 0)

        p.CantBeDamagedByRelationshipGroup(0, False)

        ' Separation range and formation spacing are group-wide and are set again on every add.
        ' AddToGroup2 and AddToGroup3 use the same numbers, so the group's settings do not depend
        ' on which kind joined last.
        Group.SeparationRange = 150
        ' AddMember runs between the two group-wide settings. The separation range is therefore
        ' set before the ped joins, and the spacing after.
        Group.AddMember(p)
        Group.FormationSpacing = 2
        ' Weapons come last, after the ped has joined the group.
        BuildWeapons1(p)
    End Sub

    Private Sub PutOnTheDamnHelmet(ByVal p As Ped)
        ' Called from each spawn method before the ped joins the group and before its weapon is
        ' built.
        p.ForceHelmet(True)
    End Sub

    ''' <summary>
    ''' Gives the guard weapon code GUNZ with 999999 rounds. For codes 1 to 11 it also attaches the
    ''' light chosen by Lamp. Codes 12 to 16 are unarmed, melee or thrown and never get a light.
    ''' </summary>
    Private Sub BuildWeapons1(ByVal p As Ped)
        ' Set only for Lamp 1 or 2. Lamp 0 skips every use of it below.
        Dim lightz As String
        ' Only 1 and 2 give lightz a model name. The branches below skip the light only when Lamp
        ' is 0.
        If Lamp = 1 Then lightz = "light_1"
        If Lamp = 2 Then lightz = "light_2"
        ' One local per weapon code, each used only in its own branch. No reference survives the
        ' method, which is why the tick handlers find these lights by distance.
        Dim light_1 As GTA.Object
        Dim eagleEye_1 As GTA.Object
        Dim uzi_1 As GTA.Object
        Dim mp5_1 As GTA.Object
        Dim shotgun_1 As GTA.Object
        Dim baretta_1 As GTA.Object
        Dim ar2_1 As GTA.Object
        Dim ar3_1 As GTA.Object
        Dim sniper_1 As GTA.Object
        Dim sniper2_1 As GTA.Object
        Dim rpg_1 As GTA.Object

        'have bodyguards rebuild their weapons.
        If GUNZ = 1 Then
            ' 999999 rounds keeps Ammo far above 0, which the tick handlers check before deleting
            ' a light.
            p.Weapons.Glock.Ammo = 999999
            ' The empty Then branch means Lamp 0 gives the weapon alone, with no light and no
            ' wait.
            If Lamp = 0 Then
            Else
                ' Created at the guard's position, then moved onto the bone.
                light_1 = World.CreateObject(lightz, p.Position)
                ' If the object fails Exists, no second attempt is made, unlike in the light keys,
                ' and the guard has no light until a light key is pressed.
                If Exists(light_1) Then
                    If Not light_1 Is Nothing Then
                        ' Unlike in FlashlightBG, the light is not hidden first, so it shows at
                        ' the guard's position for the 100 ms before it is attached.
                        Wait(100)
                        ' The Glock vectors match the Glock branches in FlashlightBG and
                        ' LaserSightBG, so pressing a light key later rebuilds the light in the
                        ' same place.
                        light_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    End If
                End If
            End If
        End If


        ' GUNZ holds one value, so at most one of these branches runs and at most one light is
        ' created per guard.
        If GUNZ = 2 Then
            p.Weapons.DesertEagle.Ammo = 999999
            If Lamp = 0 Then
            Else
                eagleEye_1 = World.CreateObject(lightz, p.Position)
                If Exists(eagleEye_1) Then
                    If Not eagleEye_1 Is Nothing Then
                        Wait(100)
                        ' The Desert Eagle vectors match both light keys.
                        eagleEye_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                    End If
                End If
            End If
        End If

        ' Code 3 is the Uzi. Its offsets match the Uzi branch in FlashlightBG.
        If GUNZ = 3 Then
            p.Weapons.Uzi.Ammo = 999999
            If Lamp = 0 Then
            Else
                uzi_1 = World.CreateObject(lightz, p.Position)
                If Exists(uzi_1) Then
                    If Not uzi_1 Is Nothing Then
                        Wait(100)
                        ' The Uzi vectors match both light keys.
                        uzi_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                    End If
                End If
            End If
        End If

        If GUNZ = 4 Then
            p.Weapons.MP5.Ammo = 999999
            If Lamp = 0 Then
            Else
                mp5_1 = World.CreateObject(lightz, p.Position)
                If Exists(mp5_1) Then
                    If Not mp5_1 Is Nothing Then
                        Wait(100)
                        ' The MP5 vectors match both light keys.
                        mp5_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    End If
                End If
            End If
        End If

        ' Codes 5 and 6 are the basic and Baretta shotguns. Each has its own offsets, matching the
        ' same shotgun in FlashlightBG.
        If GUNZ = 5 Then
            p.Weapons.BasicShotgun.Ammo = 999999
            If Lamp = 0 Then
            Else
                shotgun_1 = World.CreateObject(lightz, p.Position)
                If Exists(shotgun_1) Then
                    If Not shotgun_1 Is Nothing Then
                        Wait(100)
                        ' The basic shotgun vectors match both light keys.
                        shotgun_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    End If
                End If
            End If
        End If


        If GUNZ = 6 Then
            p.Weapons.BarettaShotgun.Ammo = 999999
            If Lamp = 0 Then
            Else
                baretta_1 = World.CreateObject(lightz, p.Position)
                If Exists(baretta_1) Then
                    If Not baretta_1 Is Nothing Then
                        Wait(100)
                        ' The Baretta vectors match both light keys.
                        baretta_1.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    End If
                End If
            End If
        End If

        ' Codes 7 and 8 are the AK47 and M4. Their offsets match FlashlightBG's rifle branches.
        If GUNZ = 7 Then
            p.Weapons.AssaultRifle_AK47.Ammo = 999999
            If Lamp = 0 Then
            Else
                ar2_1 = World.CreateObject(lightz, p.Position)
                If Exists(ar2_1) Then
                    If Not ar2_1 Is Nothing Then
                        Wait(100)
                        ' The AK47 vectors match the AK47 branches in both light keys.
                        ar2_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                    End If
                End If
            End If
        End If

        If GUNZ = 8 Then
            p.Weapons.AssaultRifle_M4.Ammo = 999999
            If Lamp = 0 Then
            Else
                ar3_1 = World.CreateObject(lightz, p.Position)
                If Exists(ar3_1) Then
                    If Not ar3_1 Is Nothing Then
                        Wait(100)
                        ' The M4 vectors match the M4 branches in both light keys.
                        ar3_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    End If
                End If
            End If
        End If

        ' Sniper codes 9 and 10 use the laser-sight offsets from LaserSightBG for both Lamp 1 and
        ' Lamp 2.
        If GUNZ = 9 Then
            p.Weapons.SniperRifle_M40A1.Ammo = 999999
            If Lamp = 0 Then
            Else
                sniper_1 = World.CreateObject(lightz, p.Position)
                If Exists(sniper_1) Then
                    If Not sniper_1 Is Nothing Then
                        Wait(100)
                        ' The M40A1 laser vectors are used even for Lamp 1. A spawned flashlight
                        ' on this rifle sits where a laser would, not where FlashlightBG would put
                        ' it after a key press.
                        sniper_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ = 10 Then
            p.Weapons.BasicSniperRifle.Ammo = 999999
            If Lamp = 0 Then
            Else
                sniper2_1 = World.CreateObject(lightz, p.Position)
                If Exists(sniper2_1) Then
                    If Not sniper2_1 Is Nothing Then
                        Wait(100)
                        ' Same rule for the basic sniper: laser vectors for both light types.
                        sniper2_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ = 11 Then
            p.Weapons.RocketLauncher.Ammo = 999999
            If Lamp = 0 Then
            Else
                rpg_1 = World.CreateObject(lightz, p.Position)
                If Exists(rpg_1) Then
                    If Not rpg_1 Is Nothing Then
                        Wait(100)
                        ' Rocket launcher vectors, the same in all four places that place a light
                        ' on it.
                        rpg_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        ' Codes 12 to 16 only set ammo, with no light and no wait.
        If GUNZ = 12 Then
            ' Code 12 writes ammo to the unarmed slot and gives no other weapon.
            p.Weapons.Unarmed.Ammo = 999999
        End If

        If GUNZ = 13 Then
            p.Weapons.Knife.Ammo = 999999
        End If

        If GUNZ = 14 Then
            p.Weapons.BaseballBat.Ammo = 999999
        End If

        If GUNZ = 15 Then
            p.Weapons.MolotovCocktails.Ammo = 999999
        End If

        If GUNZ = 16 Then
            p.Weapons.Grenades.Ammo = 999999
        End If

    End Sub
#Region "Body Guard 2 Creation/Customization"
    ''' <summary>
    ''' Same as BuildABodyguard1, but with the model, helmet and weapon settings for kind 2. Health,
    ''' armour, invincibility and the 7-member limit are shared with the other kinds.
    ''' </summary>
    Private Sub BuildABodyguard2()
        ' All kinds share the count. With no other members, 3 of kind 1 and 3 of kind 2 make 6, so
        ' one kind 3 press still spawns, and the next press of any spawn key is refused.
        If Group.MemberCount < 7 Then
            ' Guard2 is the model. The placement is the same as for kind 1, 3 units from the
            ' player on the ground.
            Dim ped As Ped = World.CreatePed(Guard2, Player.Character.Position.Around(3).ToGround)
            If Exists(ped) Then
                If Not ped Is Nothing Then
                    If Helm2 = 1 Then
                        PutOnTheDamnHelmet(ped)
                    End If
                    If Invin = 1 Then
                        ' Invincibility uses the shared Invin setting, not a per-kind one.
                        CantKillUs(ped)
                    End If
                    ' As for kind 1, joining and the weapon come before health and armour, so a
                    ' light's 100 ms wait delays them.
                    AddToGroup2(ped)
                    ped.Health = Health
                    ped.Armor = Armor
                    ' The same fixed MaxHealth is used for every kind.
                    ped.MaxHealth = 1000
                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Custom Bodyguard 2 Spawned", 4000, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same setup as AddToGroup1. Keep the two in step, since the group-wide settings made here
    ''' apply to every member.
    ''' </summary>
    Private Sub AddToGroup2(ByVal p As Ped)
        If Not Exists(p) Then Return
        If Group.isMember(p) Then Return
        ' Same room as the player, as in AddToGroup1.
        p.CurrentRoom = Player.Character.CurrentRoom
        p.WillDoDrivebys = True
        p.PriorityTargetForEnemies = True
        p.DuckWhenAimedAtByGroupMember = True
        p.SetPathfinding(True, True, True)
        p.AlwaysDiesOnLowHealth = True
        p.Accuracy = 100
        ' With weapon switching off, the placement BuildWeapons2 chooses stays matched to the one
        ' weapon the guard is given.
        p.CanSwitchWeapons = False
        p.RelationshipGroup = 0
        p.ChangeRelationship(0, 0)
        p.CantBeDamagedByRelationshipGroup(0, False)

        ' Same group-wide numbers as AddToGroup1, so adding a kind 2 guard leaves the group's
        ' settings as they were.
        Group.SeparationRange = 150
        Group.AddMember(p)
        Group.FormationSpacing = 2

        ' Weapons come last, after joining, as in AddToGroup1.
        BuildWeapons2(p)
    End Sub

    ''' <summary>
    ''' Same codes, offsets and waits as BuildWeapons1, reading GUNZ2 and Lamp2.
    ''' </summary>
    Private Sub BuildWeapons2(ByVal p As Ped)
        ' Reads Lamp2, not Lamp, so each kind can carry a different light type, or none.
        Dim lightz As String
        If Lamp2 = 1 Then lightz = "light_1"
        If Lamp2 = 2 Then lightz = "light_2"
        Dim light_1 As GTA.Object
        Dim eagleEye_1 As GTA.Object
        Dim uzi_1 As GTA.Object
        Dim mp5_1 As GTA.Object
        Dim shotgun_1 As GTA.Object
        Dim baretta_1 As GTA.Object
        Dim ar2_1 As GTA.Object
        Dim ar3_1 As GTA.Object
        Dim sniper_1 As GTA.Object
        Dim sniper2_1 As GTA.Object
        Dim rpg_1 As GTA.Object

        'have bodyguards rebuild their weapons.
        If GUNZ2 = 1 Then
            p.Weapons.Glock.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                ' Created at the guard's position and left visible there during the wait, as in
                ' BuildWeapons1.
                light_1 = World.CreateObject(lightz, p.Position)
                If Exists(light_1) Then
                    If Not light_1 Is Nothing Then
                        Wait(100)
                        light_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    End If
                End If
            End If
        End If


        ' GUNZ2 holds one value, so only one branch runs and at most one light is made.
        If GUNZ2 = 2 Then
            p.Weapons.DesertEagle.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                eagleEye_1 = World.CreateObject(lightz, p.Position)
                If Exists(eagleEye_1) Then
                    If Not eagleEye_1 Is Nothing Then
                        Wait(100)
                        eagleEye_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 3 Then
            p.Weapons.Uzi.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                uzi_1 = World.CreateObject(lightz, p.Position)
                If Exists(uzi_1) Then
                    If Not uzi_1 Is Nothing Then
                        Wait(100)
                        uzi_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 4 Then
            p.Weapons.MP5.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                mp5_1 = World.CreateObject(lightz, p.Position)
                If Exists(mp5_1) Then
                    If Not mp5_1 Is Nothing Then
                        Wait(100)
                        mp5_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 5 Then
            p.Weapons.BasicShotgun.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                shotgun_1 = World.CreateObject(lightz, p.Position)
                If Exists(shotgun_1) Then
                    If Not shotgun_1 Is Nothing Then
                        Wait(100)
                        shotgun_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    End If
                End If
            End If
        End If


        If GUNZ2 = 6 Then
            p.Weapons.BarettaShotgun.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                baretta_1 = World.CreateObject(lightz, p.Position)
                If Exists(baretta_1) Then
                    If Not baretta_1 Is Nothing Then
                        Wait(100)
                        baretta_1.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 7 Then
            p.Weapons.AssaultRifle_AK47.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                ar2_1 = World.CreateObject(lightz, p.Position)
                If Exists(ar2_1) Then
                    If Not ar2_1 Is Nothing Then
                        Wait(100)
                        ar2_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 8 Then
            p.Weapons.AssaultRifle_M4.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                ar3_1 = World.CreateObject(lightz, p.Position)
                If Exists(ar3_1) Then
                    If Not ar3_1 Is Nothing Then
                        Wait(100)
                        ar3_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 9 Then
            p.Weapons.SniperRifle_M40A1.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                sniper_1 = World.CreateObject(lightz, p.Position)
                If Exists(sniper_1) Then
                    If Not sniper_1 Is Nothing Then
                        Wait(100)
                        ' The sniper laser vectors are used for both light types, as for kinds 1
                        ' and 3.
                        sniper_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 10 Then
            p.Weapons.BasicSniperRifle.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                sniper2_1 = World.CreateObject(lightz, p.Position)
                If Exists(sniper2_1) Then
                    If Not sniper2_1 Is Nothing Then
                        Wait(100)
                        sniper2_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 11 Then
            p.Weapons.RocketLauncher.Ammo = 999999
            If Lamp2 = 0 Then
            Else
                rpg_1 = World.CreateObject(lightz, p.Position)
                If Exists(rpg_1) Then
                    If Not rpg_1 Is Nothing Then
                        Wait(100)
                        rpg_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ2 = 12 Then
            ' Codes 12 to 16 set ammo only, with no light and no wait.
            p.Weapons.Unarmed.Ammo = 999999
        End If

        If GUNZ2 = 13 Then
            p.Weapons.Knife.Ammo = 999999
        End If

        If GUNZ2 = 14 Then
            p.Weapons.BaseballBat.Ammo = 999999
        End If

        If GUNZ2 = 15 Then
            p.Weapons.MolotovCocktails.Ammo = 999999
        End If

        If GUNZ2 = 16 Then
            p.Weapons.Grenades.Ammo = 999999
        End If

    End Sub

#End Region

#Region "Body Guard 3 Creation/Customization"
    ''' <summary>
    ''' Same as BuildABodyguard1, but with the model, helmet and weapon settings for kind 3. It
    ''' shares the 7-member limit.
    ''' </summary>
    Private Sub BuildABodyguard3()
        ' The same shared 7-member limit as the other two spawn keys.
        If Group.MemberCount < 7 Then
            ' Guard3 is the model, placed 3 units from the player on the ground.
            Dim ped As Ped = World.CreatePed(Guard3, Player.Character.Position.Around(3).ToGround)
            If Exists(ped) Then
                If Not ped Is Nothing Then
                    If Helm3 = 1 Then
                        PutOnTheDamnHelmet(ped)
                    End If
                    If Invin = 1 Then
                        CantKillUs(ped)
                    End If
                    ' AddToGroup3 runs BuildWeapons3 before returning, so health and armour are
                    ' set after any light wait.
                    AddToGroup3(ped)
                    ped.Health = Health
                    ped.Armor = Armor
                    ped.MaxHealth = 1000
                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Custom Bodyguard 3 Spawned", 4000, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same setup as AddToGroup1 and AddToGroup2. Keep all three in step.
    ''' </summary>
    Private Sub AddToGroup3(ByVal p As Ped)
        If Not Exists(p) Then Return
        ' A ped already in the group is left unchanged.
        If Group.isMember(p) Then Return
        p.CurrentRoom = Player.Character.CurrentRoom
        p.WillDoDrivebys = True
        p.PriorityTargetForEnemies = True
        p.DuckWhenAimedAtByGroupMember = True
        p.SetPathfinding(True, True, True)
        p.AlwaysDiesOnLowHealth = True
        p.Accuracy = 100
        ' Switching stays off so the light from BuildWeapons3 keeps matching the guard's weapon.
        p.CanSwitchWeapons = False
        p.RelationshipGroup = 0
        p.ChangeRelationship(0, 0)
        p.CantBeDamagedByRelationshipGroup(0, False)

        ' The same numbers as in AddToGroup1 and AddToGroup2.
        Group.SeparationRange = 150
        Group.AddMember(p)
        Group.FormationSpacing = 2

        ' Weapons come last, after joining, as for the other kinds.
        BuildWeapons3(p)
    End Sub

    ''' <summary>
    ''' Same codes, offsets and waits as BuildWeapons1, reading GUNZ3 and Lamp3.
    ''' </summary>
    Private Sub BuildWeapons3(ByVal p As Ped)
        ' Reads Lamp3, so kind 3's light type is set apart from kinds 1 and 2.
        Dim lightz As String
        If Lamp3 = 1 Then lightz = "light_1"
        If Lamp3 = 2 Then lightz = "light_2"
        Dim light_1 As GTA.Object
        Dim eagleEye_1 As GTA.Object
        Dim uzi_1 As GTA.Object
        Dim mp5_1 As GTA.Object
        Dim shotgun_1 As GTA.Object
        Dim baretta_1 As GTA.Object
        Dim ar2_1 As GTA.Object
        Dim ar3_1 As GTA.Object
        Dim sniper_1 As GTA.Object
        Dim sniper2_1 As GTA.Object
        Dim rpg_1 As GTA.Object

        'have bodyguards rebuild their weapons.
        If GUNZ3 = 1 Then
            p.Weapons.Glock.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                ' Shown at the guard's position during the wait, then moved onto the bone.
                light_1 = World.CreateObject(lightz, p.Position)
                If Exists(light_1) Then
                    If Not light_1 Is Nothing Then
                        Wait(100)
                        light_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    End If
                End If
            End If
        End If


        If GUNZ3 = 2 Then
            p.Weapons.DesertEagle.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                eagleEye_1 = World.CreateObject(lightz, p.Position)
                If Exists(eagleEye_1) Then
                    If Not eagleEye_1 Is Nothing Then
                        Wait(100)
                        eagleEye_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.2, -0.021, 0), New Vector3(0, 0.07, 0))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 3 Then
            p.Weapons.Uzi.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                uzi_1 = World.CreateObject(lightz, p.Position)
                If Exists(uzi_1) Then
                    If Not uzi_1 Is Nothing Then
                        Wait(100)
                        uzi_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.25, -0.1, 0), New Vector3(0, -0.09, 0.18))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 4 Then
            p.Weapons.MP5.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                mp5_1 = World.CreateObject(lightz, p.Position)
                If Exists(mp5_1) Then
                    If Not mp5_1 Is Nothing Then
                        Wait(100)
                        mp5_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 5 Then
            p.Weapons.BasicShotgun.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                shotgun_1 = World.CreateObject(lightz, p.Position)
                If Exists(shotgun_1) Then
                    If Not shotgun_1 Is Nothing Then
                        Wait(100)
                        shotgun_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    End If
                End If
            End If
        End If


        If GUNZ3 = 6 Then
            p.Weapons.BarettaShotgun.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                baretta_1 = World.CreateObject(lightz, p.Position)
                If Exists(baretta_1) Then
                    If Not baretta_1 Is Nothing Then
                        Wait(100)
                        baretta_1.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 7 Then
            p.Weapons.AssaultRifle_AK47.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                ar2_1 = World.CreateObject(lightz, p.Position)
                If Exists(ar2_1) Then
                    If Not ar2_1 Is Nothing Then
                        Wait(100)
                        ar2_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.005), New Vector3(0, 0.1, -0.04))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 8 Then
            p.Weapons.AssaultRifle_M4.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                ar3_1 = World.CreateObject(lightz, p.Position)
                If Exists(ar3_1) Then
                    If Not ar3_1 Is Nothing Then
                        Wait(100)
                        ar3_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 9 Then
            p.Weapons.SniperRifle_M40A1.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                sniper_1 = World.CreateObject(lightz, p.Position)
                If Exists(sniper_1) Then
                    If Not sniper_1 Is Nothing Then
                        Wait(100)
                        ' The M40A1 laser vectors, used for both light types as in BuildWeapons1.
                        sniper_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.03, -0.025, 0.05), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 10 Then
            p.Weapons.BasicSniperRifle.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                sniper2_1 = World.CreateObject(lightz, p.Position)
                If Exists(sniper2_1) Then
                    If Not sniper2_1 Is Nothing Then
                        Wait(100)
                        sniper2_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.16, -0.025, 0.07), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        If GUNZ3 = 11 Then
            p.Weapons.RocketLauncher.Ammo = 999999
            If Lamp3 = 0 Then
            Else
                rpg_1 = World.CreateObject(lightz, p.Position)
                If Exists(rpg_1) Then
                    If Not rpg_1 Is Nothing Then
                        Wait(100)
                        rpg_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.07, 0, 0.05), New Vector3(0, 0, 0))
                    End If
                End If
            End If
        End If

        ' Codes 12 to 16 set ammo only, with no light created.
        If GUNZ3 = 12 Then
            p.Weapons.Unarmed.Ammo = 999999
        End If

        If GUNZ3 = 13 Then
            p.Weapons.Knife.Ammo = 999999
        End If

        If GUNZ3 = 14 Then
            p.Weapons.BaseballBat.Ammo = 999999
        End If

        If GUNZ3 = 15 Then
            p.Weapons.MolotovCocktails.Ammo = 999999
        End If

        If GUNZ3 = 16 Then
            p.Weapons.Grenades.Ammo = 999999
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Invincibility is only ever turned on here. Dissolving the group does not turn it off.
    ''' </summary>
    Private Sub CantKillUs(ByVal p As Ped)
        ' Set before the guard joins the group, and kept through the later Health, Armor and
        ' MaxHealth assignments in the spawn methods.
        p.Invincible = True
    End Sub

    ''' <summary>
    ''' Bound to the dissolve key. It strips every member's weapons, releases the members to the
    ''' game and empties the group. It then deletes every light_1 and light_2 in the world that is
    ''' at least 1 unit from the player, whoever carries it.
    ''' </summary>
    Private Sub BodyguardWithLightRemoval()
        ' Taken once when the key is pressed. The method has no waits, so nothing is added to the
        ' list while it runs.
        Dim targets As Ped() = World.GetAllPeds
        ' The body runs once per ped in the world. The group is empty after the first pass, so
        ' later passes only repeat the light sweep. If no peds are returned, nothing is dissolved.
        For Each target As Ped In targets
            ' Any existing ped starts the dissolve, whether or not it is a member.
            If Exists(target) Then
                If Not target Is Nothing Then
                    ' Group is enumerated as it stands. Nothing is removed from it until
                    ' RemoveAllMembers runs after this loop.
                    For Each b As Ped In Group
                        ' Weapons are removed before the ped is released, while this script still
                        ' holds it.
                        b.Weapons.RemoveAll()
                        ' The ped is handed back to the game's own handling while still listed in
                        ' Group. It leaves the group only after the loop.
                        b.NoLongerNeeded()
                        ' Printed once per member, so the message shows again for each guard.
                        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Group Split", 4000, 1)
                    Next

                    ' Emptying the group after the loop keeps the enumeration above from changing
                    ' while it runs. Later passes find the group empty and skip that loop.
                    Group.RemoveAllMembers()

                    ' The first pass deletes every far light_1. Later passes only find lights
                    ' within 1 unit of the player, which they keep.
                    For Each obj In World.GetAllObjects(New Model("light_1"))
                        If Exists(obj) Then
                            If Not obj Is Nothing Then
                                ' Lights within 1 unit of the player are kept.
                                If obj.Position.DistanceTo(Player.Character.Position) >= 1 Then
                                    ' Hidden lights are deleted too, such as those of a guard in a
                                    ' vehicle, because visibility is not checked here.
                                    obj.Delete()
                                End If
                            End If
                        End If
                    Next

                    ' Same rule for light_2. A laser 0.9 from the player stays, and one exactly
                    ' 1.0 away is deleted, since the test is at least 1.
                    For Each obj In World.GetAllObjects(New Model("light_2"))
                        If Exists(obj) Then
                            If Not obj Is Nothing Then
                                If obj.Position.DistanceTo(Player.Character.Position) >= 1 Then
                                    obj.Delete()
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Next
    End Sub
End Class
