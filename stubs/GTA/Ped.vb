' Stand-in for the game's .NET script hook: peds, their weapons, the player, his skin and his group.

Public Class Ped
    ''' <summary>
    ''' Peds in this stub never move by themselves: Position changes only when something assigns it,
    ''' while in the game peds walk, drive and fall.
    ''' </summary>
    Public Property Position As Vector3
    Public Property Model As Model
    ''' <summary>
    ''' Nothing in this stub ever damages a ped, so Health changes only by assignment, and isDead is
    ''' just Health &lt;= 0, while in the game gunfire, falls and fire lower it.
    ''' </summary>
    Public Property Health As Integer = 100
    Public Property Armor As Integer
    Public Property MaxHealth As Integer = 100
    Public Property PedType As PedType = PedType.Civilian
    Public Property Invincible As Boolean
    Public ReadOnly Property Helmet As Boolean
    Public ReadOnly Property Weapons As New WeaponCollection
    Public Property CurrentRoom As Integer
    ''' <summary>Set by the game: in a vehicle, on screen, and the animation playing.</summary>
    Public Property isInVehicle As Boolean
    ''' <summary>
    ''' Starts True and changes only when assigned, whereas in the game whether a ped is on screen
    ''' follows the camera.
    ''' </summary>
    Public Property isOnScreen As Boolean = True
    Public Property AnimSet As String
    Public Property AnimName As String
    ''' <summary>The AI settings the scripts give, stored as given.</summary>
    Public Property WillDoDrivebys As Boolean
    Public Property PriorityTargetForEnemies As Boolean
    Public Property DuckWhenAimedAtByGroupMember As Boolean
    Public Property AlwaysDiesOnLowHealth As Boolean
    Public Property Accuracy As Integer
    Public Property CanSwitchWeapons As Boolean = True
    Public Property RelationshipGroup As Integer
    Public ReadOnly Property Pathfinding As Boolean()
    Public ReadOnly Property Relationships As New Dictionary(Of Integer, Integer)
    Public ReadOnly Property CantBeDamagedBy As New Dictionary(Of Integer, Boolean)
    Public ReadOnly Property Needed As Boolean = True

    Friend Sub New(model As Model, position As Vector3)
        Me.Model = model
        Me.Position = position
    End Sub

    Public ReadOnly Property isDead As Boolean
        Get
            Return Health <= 0
        End Get
    End Property

    Public ReadOnly Property isAlive As Boolean
        Get
            Return Not isDead
        End Get
    End Property

    Public ReadOnly Property isInGroup As Boolean
        Get
            Return ScriptHost.Player.Group.isMember(Me)
        End Get
    End Property

    Public Sub ForceHelmet(enable As Boolean)
        _Helmet = enable
    End Sub

    Public Sub SetPathfinding(a As Boolean, b As Boolean, c As Boolean)
        _Pathfinding = {a, b, c}
    End Sub

    Public Sub ChangeRelationship(group As Integer, level As Integer)
        Relationships(group) = level
    End Sub

    Public Sub CantBeDamagedByRelationshipGroup(group As Integer, value As Boolean)
        CantBeDamagedBy(group) = value
    End Sub

    ''' <summary>The script lets go of the ped; the game may remove it later.</summary>
    Public Sub NoLongerNeeded()
        _Needed = False
    End Sub

    Public Shared Operator =(a As Ped, b As Ped) As Boolean
        Return a Is b
    End Operator

    Public Shared Operator <>(a As Ped, b As Ped) As Boolean
        Return a IsNot b
    End Operator
End Class

''' <summary>
''' A ped's weapons, one object per weapon. Unarmed is always had; giving ammo to a weapon the ped
''' lacks gives it and makes it current.
''' </summary>
Public Class WeaponCollection
    Private ReadOnly all As New Dictionary(Of Weapon, PedWeapon)
    Private ReadOnly had As New HashSet(Of Weapon) From {Weapon.Unarmed}

    Public Property Current As PedWeapon

    Friend Sub New()
        Current = Item(Weapon.Unarmed)
    End Sub

    Default Public ReadOnly Property Item(type As Weapon) As PedWeapon
        Get
            If Not all.ContainsKey(type) Then all(type) = New PedWeapon(Me, type)
            Return all(type)
        End Get
    End Property

    Friend Sub Given(weapon As PedWeapon)
        If had.Add(weapon.Type) Then Current = weapon
    End Sub

    Public Sub RemoveAll()
        For Each weapon In all.Values
            If weapon.Type <> GTA.Weapon.Unarmed Then weapon.AmmoLeft = 0
        Next
        had.Clear()
        had.Add(GTA.Weapon.Unarmed)
        Current = Unarmed
    End Sub

    Public ReadOnly Property Unarmed As PedWeapon
        Get
            Return Item(Weapon.Unarmed)
        End Get
    End Property
    Public ReadOnly Property Knife As PedWeapon
        Get
            Return Item(Weapon.Melee_Knife)
        End Get
    End Property
    Public ReadOnly Property BaseballBat As PedWeapon
        Get
            Return Item(Weapon.Melee_BaseballBat)
        End Get
    End Property
    Public ReadOnly Property MolotovCocktails As PedWeapon
        Get
            Return Item(Weapon.Thrown_Molotov)
        End Get
    End Property
    Public ReadOnly Property Grenades As PedWeapon
        Get
            Return Item(Weapon.Thrown_Grenade)
        End Get
    End Property
    Public ReadOnly Property Glock As PedWeapon
        Get
            Return Item(Weapon.Handgun_Glock)
        End Get
    End Property
    Public ReadOnly Property DesertEagle As PedWeapon
        Get
            Return Item(Weapon.Handgun_DesertEagle)
        End Get
    End Property
    Public ReadOnly Property Uzi As PedWeapon
        Get
            Return Item(Weapon.SMG_Uzi)
        End Get
    End Property
    Public ReadOnly Property MP5 As PedWeapon
        Get
            Return Item(Weapon.SMG_MP5)
        End Get
    End Property
    Public ReadOnly Property BasicShotgun As PedWeapon
        Get
            Return Item(Weapon.Shotgun_Basic)
        End Get
    End Property
    Public ReadOnly Property BarettaShotgun As PedWeapon
        Get
            Return Item(Weapon.Shotgun_Baretta)
        End Get
    End Property
    Public ReadOnly Property AssaultRifle_AK47 As PedWeapon
        Get
            Return Item(Weapon.Rifle_AK47)
        End Get
    End Property
    Public ReadOnly Property AssaultRifle_M4 As PedWeapon
        Get
            Return Item(Weapon.Rifle_M4)
        End Get
    End Property
    Public ReadOnly Property BasicSniperRifle As PedWeapon
        Get
            Return Item(Weapon.SniperRifle_Basic)
        End Get
    End Property
    Public ReadOnly Property SniperRifle_M40A1 As PedWeapon
        Get
            Return Item(Weapon.SniperRifle_M40A1)
        End Get
    End Property
    Public ReadOnly Property RocketLauncher As PedWeapon
        Get
            Return Item(Weapon.Heavy_RocketLauncher)
        End Get
    End Property
End Class

''' <summary>One weapon of one ped; it converts to and compares with the Weapon it is.</summary>
Public Class PedWeapon
    Private ReadOnly owner As WeaponCollection
    Friend AmmoLeft As Integer

    Public ReadOnly Property Type As Weapon

    Friend Sub New(owner As WeaponCollection, type As Weapon)
        Me.owner = owner
        Me.Type = type
    End Sub

    Public Property Ammo As Integer
        Get
            Return AmmoLeft
        End Get
        Set(value As Integer)
            AmmoLeft = value
            owner.Given(Me)
        End Set
    End Property

    Public Shared Widening Operator CType(weapon As PedWeapon) As Weapon
        Return weapon.Type
    End Operator

    Public Shared Operator =(a As PedWeapon, b As Weapon) As Boolean
        Return a.Type = b
    End Operator

    Public Shared Operator <>(a As PedWeapon, b As Weapon) As Boolean
        Return a.Type <> b
    End Operator
End Class

Public Class Player
    Public ReadOnly Property Character As Ped
    Public ReadOnly Property Group As New Group
    Public ReadOnly Property Skin As Skin
    Public Property MaxHealth As Integer = 100
    Public Property MaxArmor As Integer = 100
    Public Property WantedLevel As Integer
    Public Property NeverGetsTired As Boolean

    Friend Sub New(character As Ped)
        Me.Character = character
        Skin = New Skin(Me)
    End Sub

    ''' <summary>Setting it replaces the character with a new ped of that model at the same place; the old ped is gone.</summary>
    Public Property Model As Model
        Get
            Return Character.Model
        End Get
        Set(value As Model)
            ScriptHost.Peds.Remove(Character)
            _Character = World.CreatePed(value, Character.Position)
        End Set
    End Property
End Class

Public Class Skin
    Private ReadOnly owner As Player

    Friend Sub New(owner As Player)
        Me.owner = owner
    End Sub

    Public Property Template As SkinTemplate
        Get
            Return New SkinTemplate(owner.Model)
        End Get
        Set(value As SkinTemplate)
            owner.Model = value.Model
        End Set
    End Property

    Public Shared Widening Operator CType(skin As Skin) As SkinTemplate
        Return skin.Template
    End Operator
End Class

Public Class SkinTemplate
    Public ReadOnly Property Model As Model

    Friend Sub New(model As Model)
        Me.Model = model
    End Sub
End Class

''' <summary>The player's group: he leads it and is not one of its members.</summary>
Public Class Group
    Implements IEnumerable(Of Ped)

    Private ReadOnly members As New List(Of Ped)

    Public Property SeparationRange As Single
    Public Property FormationSpacing As Single

    Public ReadOnly Property MemberCount As Integer
        Get
            Return members.Count
        End Get
    End Property

    Public Function isMember(ped As Ped) As Boolean
        Return members.Contains(ped)
    End Function

    Public Sub AddMember(ped As Ped)
        If Not isMember(ped) Then members.Add(ped)
    End Sub

    Public Sub RemoveAllMembers()
        members.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Ped) Implements IEnumerable(Of Ped).GetEnumerator
        Return members.GetEnumerator()
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
