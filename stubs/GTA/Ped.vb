' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA

    ''' <summary>A person in the world. It keeps what is set on it; tasks are mostly only remembered (LastTask).</summary>
    Public Class Ped
        Public ReadOnly Property Model As Model
        Public Property Heading As Single
        Public Property Velocity As Vector3
        Public Property Health As Integer
        Public Property MaxHealth As Integer = 200
        Public Property Armor As Integer
        Public Property Accuracy As Integer
        Public Property DuckWhenAimedAtByGroupMember As Boolean
        Public Property FreezePosition As Boolean
        Public Property isRequiredForMission As Boolean
        Public Property PreventRagdoll As Boolean
        Public Property Visible As Boolean = True
        Public Property WillUseCarsInCombat As Boolean
        ' Set by the host (stand-in: plain settable).
        Public Property isInMeleeCombat As Boolean
        Public Property isShooting As Boolean
        Public Property isRagdoll As Boolean
        Public Property isGettingUp As Boolean
        ''' <summary>Stand-in only: the last task given, e.g. "RunTo (1.00, 2.00, 0.00)"; "" when cleared.</summary>
        Public Property LastTask As String = ""
        ''' <summary>Stand-in only: the last ApplyForce direction.</summary>
        Public Property LastForce As Vector3
        ''' <summary>Stand-in only: clothes (component drawables and textures 0..9, props 0..8).</summary>
        Public ReadOnly Drawable As Integer() = New Integer(9) {}
        Public ReadOnly TextureVar As Integer() = New Integer(9) {}
        Public ReadOnly Prop As Integer() = New Integer(8) {}
        Public ReadOnly Property Animation As value.PedAnimation
        Public ReadOnly Property Task As value.PedTasks
        Public ReadOnly Property Weapons As value.WeaponCollection
        Public ReadOnly Property Euphoria As GTA.Euphoria.EuphoriaCollection
        Private mPosition As Vector3
        Friend mVehicle As Vehicle
        Friend mWeapon As Integer
        Friend mDeleted As Boolean
        Friend mRelationship As String
        Friend Sub New(model As Model, position As Vector3, health As Integer)
            Me.Model = model
            mPosition = position
            Me.Health = health
            Animation = New value.PedAnimation()
            Task = New value.PedTasks(Me)
            Weapons = New value.WeaponCollection(Me)
            Euphoria = New GTA.Euphoria.EuphoriaCollection(Me)
        End Sub
        ''' <summary>Seated, it is where its vehicle is.</summary>
        Public Property Position As Vector3
            Get
                If mVehicle IsNot Nothing Then Return mVehicle.Position
                Return mPosition
            End Get
            Set(value As Vector3)
                mPosition = value
            End Set
        End Property
        Public ReadOnly Property Direction As Vector3
            Get
                Return Helper.HeadingToDirection(Heading)
            End Get
        End Property
        ''' <summary>Stand-in only: the vehicle the ped is getting into while its seat is taken, until a task seats or clears it.</summary>
        Public Property Entering As Vehicle
        Public ReadOnly Property CurrentVehicle As Vehicle
            Get
                Return If(mVehicle, Entering)
            End Get
        End Property
        Public ReadOnly Property isSittingInVehicle As Boolean
            Get
                Return mVehicle IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property isGettingIntoAVehicle As Boolean
            Get
                Return mVehicle Is Nothing AndAlso Entering IsNot Nothing
            End Get
        End Property
        ''' <summary>
        ''' Decided only by whether the model name contains "cop", unlike the game, which reports
        ''' the ped's own type; every other ped counts as CivMale.
        ''' </summary>
        Public ReadOnly Property PedType As PedType
            Get
                If Model.Name.ToLowerInvariant().Contains("cop") Then Return PedType.Cop
                Return PedType.CivMale
            End Get
        End Property
        Public ReadOnly Property Exists As Boolean
            Get
                Return Not mDeleted
            End Get
        End Property
        ''' <summary>Offset X is to the right, Y to the front, Z up.</summary>
        Public Function GetOffsetPosition(offset As Vector3) As Vector3
            Return Position + Helper.HeadingToDirection(Heading - 90) * offset.X + Direction * offset.Y + Vector3.WorldUp * offset.Z
        End Function
        Public Sub ApplyForce(direction As Vector3)
            Velocity += direction
            LastForce = direction
        End Sub
        ''' <summary>
        ''' The rotation is ignored here, whereas the game also applies it as a turning force.
        ''' </summary>
        Public Sub ApplyForce(direction As Vector3, rotation As Vector3)
            ApplyForce(direction)
        End Sub
        Public Function AttachBlip() As Blip
            Dim b As New Blip(Me, Vector3.Zero)
            World.Blips.Add(b)
            Return b
        End Function
        Public Function GetControllingPlayer() As Player
            If Game.LocalPlayer IsNot Nothing AndAlso Game.LocalPlayer.Character Is Me Then Return Game.LocalPlayer
            Return Nothing
        End Function
        Public Sub ChangeRelationship(group As RelationshipGroup, level As Relationship)
            mRelationship = group.ToString() & " " & level.ToString()
        End Sub
        ''' <summary>
        ''' Does nothing here; in the game it lets the engine remove the ped, but here the ped stays
        ''' in World.Peds until Delete.
        ''' </summary>
        Public Sub NoLongerNeeded()
        End Sub
        Public Sub Delete()
            Unseat()
            mDeleted = True
            World.Peds.Remove(Me)
        End Sub
        ''' <summary>Ends any entering, takes the ped out of its vehicle and puts it 2 to the vehicle's left.</summary>
        Friend Sub Unseat()
            Entering = Nothing
            Dim v As Vehicle = mVehicle
            If v Is Nothing Then Return
            v.Seats(Array.IndexOf(v.Seats, Me)) = Nothing
            mVehicle = Nothing
            mPosition = v.Position + Helper.HeadingToDirection(v.Heading + 90) * 2
        End Sub
        Public Shared Operator =(a As Ped, b As Ped) As Boolean
            Return a Is b
        End Operator
        Public Shared Operator <>(a As Ped, b As Ped) As Boolean
            Return a IsNot b
        End Operator
    End Class

    Namespace value

        ''' <summary>Warp/enter seat the ped at once, leave unseats it; other tasks are only remembered as LastTask.</summary>
        Public Class PedTasks
            Private ReadOnly p As Ped
            Public Property AlwaysKeepTask As Boolean
            Friend Sub New(p As Ped)
                Me.p = p
            End Sub
            Public Sub ClearAll()
                p.LastTask = ""
            End Sub
            Public Sub ClearAllImmediately()
                p.LastTask = ""
                p.Unseat()
            End Sub
            ''' <summary>Seats the ped on that seat (AnyPassenger: the first free one); a taken seat only records the task.</summary>
            Private Sub SeatIn(v As Vehicle, seat As VehicleSeat, what As String)
                If seat = VehicleSeat.AnyPassenger Then seat = v.GetFreeSeat()
                If v.isSeatFree(seat) Then
                    p.Unseat()
                    v.Seats(seat + 1) = p
                    p.mVehicle = v
                Else
                    p.LastTask = what & " " & v.Model.Name & " " & seat.ToString()
                End If
            End Sub
            Public Sub EnterVehicle(v As Vehicle, seat As VehicleSeat)
                SeatIn(v, seat, "EnterVehicle")
            End Sub
            Public Sub WarpIntoVehicle(v As Vehicle, seat As VehicleSeat)
                SeatIn(v, seat, "WarpIntoVehicle")
            End Sub
            Public Sub LeaveVehicle()
                p.Unseat()
            End Sub
            Public Sub LeaveVehicleImmediately(v As Vehicle)
                p.Unseat()
            End Sub
            Public Sub CruiseWithVehicle(v As Vehicle, speed As Single, obeyTrafficLaws As Boolean)
                p.LastTask = "CruiseWithVehicle " & v.Model.Name & " " & Host.Num(speed)
            End Sub
            Public Sub FightAgainst(target As Ped)
                p.LastTask = "FightAgainst " & target.Model.Name
            End Sub
            Public Sub FleeFromChar(target As Ped)
                p.LastTask = "FleeFromChar " & target.Model.Name
            End Sub
            Public Sub LandHelicopter(heli As Vehicle, position As Vector3)
                p.LastTask = "LandHelicopter " & heli.Model.Name & " " & position.ToString()
            End Sub
            Public Sub RunTo(position As Vector3)
                p.LastTask = "RunTo " & position.ToString()
            End Sub
            ''' <summary>
            ''' ignorePaths is dropped, so both overloads record the same LastTask.
            ''' </summary>
            Public Sub RunTo(position As Vector3, ignorePaths As Boolean)
                RunTo(position)
            End Sub
            ''' <summary>
            ''' The shoot mode is ignored and the ped does not fire; only the target name and
            ''' duration are recorded.
            ''' </summary>
            Public Sub ShootAt(target As Ped, mode As ShootMode, ms As Integer)
                p.LastTask = "ShootAt " & target.Model.Name & " " & ms
            End Sub
            Public Sub Wait(ms As Integer)
                p.LastTask = "Wait " & ms
            End Sub
        End Class

        ''' <summary>One animation at a time; it lasts 1 s of real time at speed 1.</summary>
        Public Class PedAnimation
            Private mSet, mName As String
            Private mSpeed As Single
            Private mBase As Double
            Private mSince As DateTime
            ''' <summary>
            ''' The flags are ignored here, unlike the game, which applies them; every animation
            ''' counts as done after 1 s of progress at speed 1.
            ''' </summary>
            Public Sub Play(animSet As AnimationSet, animName As String, speed As Single, flags As AnimationFlags)
                mSet = animSet.Name : mName = animName : mSpeed = speed : mBase = 0 : mSince = Now
            End Sub
            Private Function Progress() As Double
                Return mBase + Now.Subtract(mSince).TotalSeconds * mSpeed
            End Function
            Private Function IsThis(setName As String, animName As String) As Boolean
                Return mName IsNot Nothing AndAlso String.Equals(mSet, setName, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(mName, animName, StringComparison.OrdinalIgnoreCase)
            End Function
            Public Function isPlaying(animSet As AnimationSet, animName As String) As Boolean
                Return IsThis(animSet.Name, animName) AndAlso Progress() < 1
            End Function
            ''' <summary>Progress 0..1 of that animation; 0 when another one or none plays.</summary>
            Public Function GetCurrentAnimationTime(animSet As AnimationSet, animName As String) As Single
                If Not IsThis(animSet.Name, animName) Then Return 0
                Return CSng(Math.Min(1, Progress()))
            End Function
            ''' <summary>SET_CHAR_ANIM_SPEED: progress stays continuous.</summary>
            Friend Sub SetSpeed(setName As String, animName As String, speed As Single)
                If Not IsThis(setName, animName) Then Return
                mBase = Progress() : mSince = Now : mSpeed = speed
            End Sub
        End Class

        ''' <summary>One weapon of one ped, by weapon number. Ammo is the total; AmmoInClip never exceeds it.</summary>
        Public Class Weapon
            Private ReadOnly p As Ped
            Friend ReadOnly Number As Integer
            Private mAmmo, mClip As Integer
            Friend Sub New(p As Ped, number As Integer)
                Me.p = p
                Me.Number = number
            End Sub
            Public Property Ammo As Integer
                Get
                    Return mAmmo
                End Get
                Set(value As Integer)
                    mAmmo = value
                    mClip = Math.Min(mClip, mAmmo)
                End Set
            End Property
            Public Property AmmoInClip As Integer
                Get
                    Return mClip
                End Get
                Set(value As Integer)
                    mClip = Math.Min(value, mAmmo)
                End Set
            End Property
            ''' <summary>Makes it the ped's current weapon when it has ammo or is Unarmed.</summary>
            Public Sub [Select]()
                If mAmmo > 0 OrElse Number = GTA.Weapon.Unarmed Then p.mWeapon = Number
            End Sub
            Public Shared Operator =(a As Weapon, b As GTA.Weapon) As Boolean
                Return a.Number = b
            End Operator
            Public Shared Operator <>(a As Weapon, b As GTA.Weapon) As Boolean
                Return a.Number <> b
            End Operator
        End Class

        Public Class WeaponCollection
            Private ReadOnly p As Ped
            Friend ReadOnly All As New SortedDictionary(Of Integer, Weapon)
            Public ReadOnly Glock, DesertEagle, BasicShotgun, Uzi, MP5, AssaultRifle_AK47, AssaultRifle_M4 As Weapon
            Friend Sub New(p As Ped)
                Me.p = p
                Glock = Item(7) : DesertEagle = Item(9) : BasicShotgun = Item(10) : Uzi = Item(12)
                MP5 = Item(13) : AssaultRifle_AK47 = Item(14) : AssaultRifle_M4 = Item(15)
            End Sub
            Default Public ReadOnly Property Item(w As GTA.Weapon) As Weapon
                Get
                    If Not All.ContainsKey(w) Then All(w) = New Weapon(p, w)
                    Return All(w)
                End Get
            End Property
            ''' <summary>The selected weapon (Unarmed at start).</summary>
            Public ReadOnly Property Current As Weapon
                Get
                    Return Item(p.mWeapon)
                End Get
            End Property
            Public Sub RemoveAll()
                For Each w As Weapon In All.Values
                    w.Ammo = 0
                Next
                p.mWeapon = GTA.Weapon.Unarmed
            End Sub
        End Class

    End Namespace

    Namespace Euphoria

        Public Class EuphoriaCollection
            Public ReadOnly Property BeingShot As BeingShotHelper
            Friend Sub New(p As Ped)
                BeingShot = New BeingShotHelper(p)
            End Sub
        End Class

        Public Class BeingShotHelper
            Private ReadOnly p As Ped
            Friend Sub New(p As Ped)
                Me.p = p
            End Sub
            ''' <summary>Makes the ped ragdoll and records the task.</summary>
            Public Sub Start(durationMs As Integer)
                p.isRagdoll = True
                p.LastTask = "BeingShot " & durationMs
            End Sub
        End Class

    End Namespace

End Namespace
