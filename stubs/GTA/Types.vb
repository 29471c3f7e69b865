' Stand-in for the game's .NET script hook: models, positions, objects and the enumerations the scripts use.

Public Enum Weapon
    Unarmed
    Melee_Knife
    Melee_BaseballBat
    Thrown_Molotov
    Thrown_Grenade
    Handgun_Glock
    Handgun_DesertEagle
    SMG_Uzi
    SMG_MP5
    Shotgun_Basic
    Shotgun_Baretta
    Rifle_AK47
    Rifle_M4
    SniperRifle_Basic
    SniperRifle_M40A1
    Heavy_RocketLauncher
End Enum

Public Enum Bone
    RightHand = 1232
End Enum

Public Enum PedType
    Civilian
    Cop
End Enum

Public Enum GameKey
    Sprint
    Aim
    Cover
    MoveForward
    MoveBackward
    EnterCar
End Enum

''' <summary>A model by name; names compare without regard to case.</summary>
Public Structure Model
    Public ReadOnly Property Name As String

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    Public Shared Widening Operator CType(name As String) As Model
        Return New Model(name)
    End Operator

    Public Shared Operator =(a As Model, b As Model) As Boolean
        Return String.Equals(a.Name, b.Name, StringComparison.OrdinalIgnoreCase)
    End Operator

    Public Shared Operator <>(a As Model, b As Model) As Boolean
        Return Not a = b
    End Operator

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Structure

Public Structure Vector3
    Public X As Single
    Public Y As Single
    Public Z As Single
    ''' <summary>How many points Around has given; each is a seventh of a turn on from the last.</summary>
    Private Shared aroundCount As Integer

    Public Sub New(x As Single, y As Single, z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Function DistanceTo(other As Vector3) As Single
        Return CSng(Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2))
    End Function

    ''' <summary>A point that distance away on the flat.</summary>
    Public Function Around(distance As Single) As Vector3
        aroundCount += 1
        Dim angle = aroundCount * 2 * Math.PI / 7
        Return New Vector3(X + distance * CSng(Math.Cos(angle)), Y + distance * CSng(Math.Sin(angle)), Z)
    End Function

    ''' <summary>The ground is flat, at z = 0.</summary>
    Public Function ToGround() As Vector3
        Return New Vector3(X, Y, 0)
    End Function

    Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
        Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator
End Structure

''' <summary>
''' An object in the world until deleted. Once attached, its position is its ped's plus the offset.
''' </summary>
Public Class [Object]
    Private ReadOnly spawnedAt As Vector3
    Private offset As Vector3

    Public ReadOnly Property Model As Model
    Public Property Visible As Boolean = True
    Public ReadOnly Property AttachedTo As Ped
    Public ReadOnly Property Deleted As Boolean

    Friend Sub New(model As Model, position As Vector3)
        Me.Model = model
        spawnedAt = position
    End Sub

    Public ReadOnly Property Position As Vector3
        Get
            Return If(AttachedTo Is Nothing, spawnedAt, AttachedTo.Position + offset)
        End Get
    End Property

    ''' <summary>The stand-in adds the offset to the ped's position; bone and rotation change nothing.</summary>
    Public Sub AttachToPed(ped As Ped, bone As Bone, offset As Vector3, rotation As Vector3)
        _AttachedTo = ped
        Me.offset = offset
    End Sub

    Public Sub Delete()
        _Deleted = True
        ScriptHost.Objects.Remove(Me)
    End Sub
End Class
