Imports GTA
Imports System.Windows.Forms

Public Class SwatLights
    Inherits Script

    ''' <summary>
    ''' Both flags start False, so the first press turns lights on and the first press of the other
    ''' key turns helicopters off.
    ''' </summary>
    Dim Swat As Boolean = False
    Dim Helis As Boolean = False
    Dim timer As New GTA.Timer

    Sub New()
        ' Keys are read from the SETTINGS section and fall back to F11 and F10.
        Me.BindKey(Settings.GetValueKey("SWAT Lights", "SETTINGS", Keys.F11), AddressOf ToggleSwatLights)

        Me.BindKey(Settings.GetValueKey("Toggle Helicopters", "SETTINGS", Keys.F10), AddressOf RemoveHelis)
    End Sub
    Private Sub ToggleSwatLights()
        Swat = Not Swat 'toggle
        If Swat = True Then
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Special Police Weapon Lighting Activated", 4000, 1)
            ' The first batch comes 150 ms after activation, because ElapsedTime counts from this
            ' Start.
            timer.Start()

        Else
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Special Police Weapon Lighting Deactivated", 4000, 1)
            ' On deactivation every light_1 and light_2 in the world is deleted, except those
            ' within 1 unit of the player.
            For Each light_object In World.GetAllObjects("light_1")
                If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) >= 1 Then
                        light_object.Delete()
                    End If
                End If
            Next
            For Each light_object In World.GetAllObjects("light_2")
                If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                    If light_object.Position.DistanceTo(Player.Character.Position) >= 1 Then
                        light_object.Delete()
                    End If
                End If
            Next
            timer.Stop()
        End If
    End Sub
    Private Sub RemoveHelis()
        Helis = Not Helis 'toggle
        If Helis = True Then
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Disabled Police Helicopters", 4000, 1)
            Native.Function.Call("SWITCH_POLICE_HELIS", False)
        Else
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Enabled Police Helicopters", 4000, 1)
            Native.Function.Call("SWITCH_POLICE_HELIS", True)
        End If
    End Sub
    ''' <summary>
    ''' Runs on every tick whether or not Swat is on. Lights within 0.6 of a cop in a vehicle are
    ''' deleted, and so is any light 60 or more from the player.
    ''' </summary>
    Private Sub KeepPoliceLightsProper_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
        For Each p As Ped In World.GetAllPeds()
            If Me.Exists(p) Then
                If p Is Nothing Then Continue For

                If p = Player.Character Then Continue For

                If p.PedType <> PedType.Cop Then Continue For

                If p.isInGroup Then Continue For
                If Me.Exists(p) AndAlso p IsNot Nothing AndAlso Not p.isInGroup AndAlso p.PedType = PedType.Cop AndAlso p.isInVehicle AndAlso Not p = Player.Character Then
                    For Each light_object In World.GetAllObjects("light_1")
                        If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                            If light_object.Position.DistanceTo(p.Position) <= 0.6 Then
                                light_object.Delete()
                            End If
                        End If
                    Next
                    For Each light_object In World.GetAllObjects("light_2")
                        If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                            If light_object.Position.DistanceTo(p.Position) <= 0.6 Then
                                light_object.Delete()
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' This sweep removes lights whose cop has walked or driven far from the player.
        For Each light_object In World.GetAllObjects("light_1")
            If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                If light_object.Position.DistanceTo(Player.Character.Position) >= 60 Then
                    light_object.Delete()
                End If
            End If
        Next
        For Each light_object In World.GetAllObjects("light_2")
            If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                If light_object.Position.DistanceTo(Player.Character.Position) >= 60 Then
                    light_object.Delete()
                End If
            End If
        Next
    End Sub
    Private Sub GetSwatWeapons_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
        ' Runs at most once per 150 ms of timer time. The timer is restarted after each pass, so
        ' lights are attached in batches rather than on every tick.
        If Swat AndAlso timer.ElapsedTime >= 150 Then
            For Each p As Ped In World.GetAllPeds()
                If Me.Exists(p) Then
                    If p Is Nothing Then Continue For

                    If p = Player.Character Then Continue For

                    If p.PedType <> PedType.Cop Then Continue For

                    If p.isInGroup Then Continue For

                    ' Only cops who are off screen and on foot get lights. Cops in vehicles are
                    ' left to the cleanup tick, which strips their lights.
                    If p.isOnScreen Then Continue For

                    If p.isInVehicle Then Continue For

                    ' Any light within 0.7 of this cop is deleted before new ones are attached, so
                    ' each pass replaces the cop's lights instead of stacking more on the same
                    ' ped.
                    If Me.Exists(p) AndAlso p IsNot Nothing AndAlso Not p.isInGroup AndAlso p.PedType = PedType.Cop AndAlso Not p.isOnScreen AndAlso Not p = Player.Character Then
                        For Each light_object In World.GetAllObjects("light_1")
                            If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                                If light_object.Position.DistanceTo(p.Position) <= 0.7 Then
                                    light_object.Delete()
                                End If
                            End If
                        Next
                        For Each light_object In World.GetAllObjects("light_2")
                            If Me.Exists(light_object) AndAlso light_object IsNot Nothing Then
                                If light_object.Position.DistanceTo(p.Position) <= 0.7 Then
                                    light_object.Delete()
                                End If
                            End If
                        Next
                    End If
                    ' This is reached for every cop that passed the filters above, whatever the
                    ' inner If decided.
                    GivemWeapons(p)
                End If
            Next
            timer.Start()
        End If
    End Sub

    Private Sub GivemWeapons(ByVal p As Ped)
        Dim CurrentWeapon As Weapon = p.Weapons.Current
        ' Only a Glock on the M_Y_SWAT model takes light_1 here. If that object fails to be
        ' created, light_2 is tried at the same offsets.
        If CurrentWeapon = Weapon.Handgun_Glock AndAlso p.Model = "M_Y_SWAT" Then
            Dim light_1 As [Object] = World.CreateObject("light_1", p.Position)
            If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                ' The light is created at the ped's position and stays hidden until it is attached
                ' to the hand, so it is not drawn where it was spawned.
                light_1.Visible = False
                ' The first vector is the position and the second the rotation, both relative to
                ' the right hand bone. Each weapon block has its own pair.
                light_1.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                ' Me.Wait yields the script, so the object can stop existing meanwhile. That is
                ' why Exists is checked again before the light is shown.
                Me.Wait(10)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = True
                End If
            Else
                Dim light_2 As [Object] = World.CreateObject("light_2", p.Position)
                If Me.Exists(light_2) AndAlso light_2 IsNot Nothing Then
                    light_2.Visible = False
                    light_2.AttachToPed(p, Bone.RightHand, New Vector3(-0.22, -0.012, 0), New Vector3(0, 0.07, 0))
                    Me.Wait(10)
                    If Me.Exists(light_2) AndAlso light_2 IsNot Nothing Then
                        light_2.Visible = True
                    End If
                End If
            End If
        End If
        ' These are separate Ifs, but CurrentWeapon holds one value, so at most one weapon block
        ' runs per call.
        If CurrentWeapon = Weapon.SMG_MP5 Then
            Dim light_2 As [Object] = World.CreateObject("light_2", p.Position)
            If Me.Exists(light_2) AndAlso light_2 IsNot Nothing Then
                light_2.Visible = False
                light_2.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                Me.Wait(10)
                If Me.Exists(light_2) AndAlso light_2 IsNot Nothing Then
                    light_2.Visible = True
                End If
            Else
                Dim light_1 As [Object] = World.CreateObject("light_1", p.Position)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = False
                    light_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0, -0.005), New Vector3(0, 0, -0.03))
                    Me.Wait(10)
                    If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                        light_1.Visible = True
                    End If
                End If
            End If
        End If
        ' If creation fails, creation is tried again at the same offsets.
        If CurrentWeapon = Weapon.Shotgun_Baretta Then
            Dim light_1 As [Object] = World.CreateObject("light_1", p.Position)
            If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                light_1.Visible = False
                light_1.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                Me.Wait(10)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = True
                End If
            Else
                light_1 = World.CreateObject("light_1", p.Position)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = False
                    light_1.AttachToPed(p, Bone.RightHand, New Vector3(0.29, 0, -0.04), New Vector3(0, 0.065, -0.015))
                    Me.Wait(10)
                    If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                        light_1.Visible = True
                    End If
                End If
            End If
        End If
        If CurrentWeapon = Weapon.Rifle_M4 Then
            Dim light_2 As [Object] = World.CreateObject("light_2", p.Position)
            If Me.Exists(light_2) AndAlso light_2 IsNot Nothing Then
                light_2.Visible = False
                light_2.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                Me.Wait(10)
                If Me.Exists(light_2) AndAlso light_2 IsNot Nothing Then
                    light_2.Visible = True
                End If
            Else
                Dim light_1 As [Object] = World.CreateObject("light_1", p.Position)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = False
                    light_1.AttachToPed(p, Bone.RightHand, New Vector3(0.028, 0.02, -0.005), New Vector3(0, 0.1, -0.04))
                    Me.Wait(10)
                    If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                        light_1.Visible = True
                    End If
                End If
            End If
        End If
        If CurrentWeapon = Weapon.Shotgun_Basic AndAlso p.Model = "M_Y_SWAT" Then
            Dim light_1 As [Object] = World.CreateObject("light_1", p.Position)
            If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                light_1.Visible = False
                light_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                Me.Wait(10)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = True
                End If
            Else
                light_1 = World.CreateObject("light_1", p.Position)
                If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                    light_1.Visible = False
                    light_1.AttachToPed(p, Bone.RightHand, New Vector3(0.1, 0, -0.05), New Vector3(0, 0.09, -0.015))
                    Me.Wait(10)
                    If Me.Exists(light_1) AndAlso light_1 IsNot Nothing Then
                        light_1.Visible = True
                    End If
                End If
            End If
        End If
    End Sub
End Class
