' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA

    ''' <summary>A vehicle: a driver seat and 3 passenger seats; it keeps what is set on it.</summary>
    Public Class Vehicle
        Public ReadOnly Property Model As Model
        Public Property Position As Vector3
        Public Property Heading As Single
        Public Property Velocity As Vector3
        Public Property Health As Integer = 1000
        Public Property EngineHealth As Single = 1000
        Public Property PetrolTankHealth As Single = 1000
        Public Property isRequiredForMission As Boolean
        ''' <summary>Index = seat + 1: driver, RightFront, LeftRear, RightRear.</summary>
        Friend ReadOnly Seats As Ped() = New Ped(3) {}
        Friend mDeleted As Boolean
        Friend Sub New(model As Model, position As Vector3)
            Me.Model = model
            Me.Position = position
        End Sub
        Public ReadOnly Property Direction As Vector3
            Get
                Return Helper.HeadingToDirection(Heading)
            End Get
        End Property
        Public Property Speed As Single
            Get
                Return Velocity.Length()
            End Get
            Set(value As Single)
                Velocity = Direction * value
            End Set
        End Property
        Public ReadOnly PassengerSeats As Integer = 3
        Public ReadOnly Property Exists As Boolean
            Get
                Return Not mDeleted
            End Get
        End Property
        Public Function GetPedOnSeat(seat As VehicleSeat) As Ped
            If seat < VehicleSeat.Driver OrElse seat > VehicleSeat.RightRear Then Return Nothing
            Return Seats(seat + 1)
        End Function
        Public Function isSeatFree(seat As VehicleSeat) As Boolean
            Return seat >= VehicleSeat.Driver AndAlso seat <= VehicleSeat.RightRear AndAlso Seats(seat + 1) Is Nothing
        End Function
        ''' <summary>The first free passenger seat, or None.</summary>
        Public Function GetFreeSeat() As VehicleSeat
            For s As Integer = VehicleSeat.RightFront To VehicleSeat.RightRear
                If isSeatFree(s) Then Return s
            Next
            Return VehicleSeat.None
        End Function
        ''' <summary>
        ''' The force is added straight onto Velocity in this stub, with none of the game's physics
        ''' or mass.
        ''' </summary>
        Public Sub ApplyForce(direction As Vector3)
            Velocity += direction
        End Sub
        Public Sub Repair()
            Health = 1000 : EngineHealth = 1000 : PetrolTankHealth = 1000
        End Sub
        ''' <summary>
        ''' Empty in this stub; in the game it releases the vehicle so the game may remove it later.
        ''' </summary>
        Public Sub NoLongerNeeded()
        End Sub
        Public Sub Delete()
            For Each p As Ped In Seats
                If p IsNot Nothing Then p.Unseat()
            Next
            mDeleted = True
            World.Vehicles.Remove(Me)
        End Sub
        Public Shared Operator =(a As Vehicle, b As Vehicle) As Boolean
            Return a Is b
        End Operator
        Public Shared Operator <>(a As Vehicle, b As Vehicle) As Boolean
            Return a IsNot b
        End Operator
    End Class

    ''' <summary>A map marker on a ped or at a fixed point.</summary>
    Public Class Blip
        Public Property Color As BlipColor
        Public Property Display As BlipDisplay = BlipDisplay.ArrowAndMap
        Public Property Name As String = ""
        Public Property Scale As Single = 1
        ''' <summary>Stand-in only: set by FLASH_BLIP.</summary>
        Public Property Flashing As Boolean
        Private ReadOnly mPed As Ped
        Private ReadOnly mPoint As Vector3
        Private mDeleted As Boolean
        Friend Sub New(ped As Ped, point As Vector3)
            mPed = ped
            mPoint = point
        End Sub
        Public ReadOnly Property Position As Vector3
            Get
                If mPed IsNot Nothing Then Return mPed.Position
                Return mPoint
            End Get
        End Property
        Public ReadOnly Property Exists As Boolean
            Get
                Return Not mDeleted
            End Get
        End Property
        Public Sub Delete()
            mDeleted = True
            World.Blips.Remove(Me)
        End Sub
    End Class

    ''' <summary>A scripted camera (listed for the host), or the game camera from Game.CurrentCamera.</summary>
    Public Class Camera
        Public Property Position As Vector3
        Public Property Direction As Vector3
        ''' <summary>Stand-in only.</summary>
        Public ReadOnly Property isActive As Boolean
            Get
                Return mActive
            End Get
        End Property
        Private mActive, mDeleted As Boolean
        Public Sub New()
            Host.Cameras.Add(Me)
        End Sub
        Friend Sub New(position As Vector3, direction As Vector3)
            Me.Position = position
            Me.Direction = direction
        End Sub
        Public ReadOnly Property Exists As Boolean
            Get
                Return Not mDeleted
            End Get
        End Property
        ''' <summary>
        ''' Only sets a flag in this stub; in the game an active scripted camera takes over the
        ''' view.
        ''' </summary>
        Public Sub Activate()
            mActive = True
        End Sub
        Public Sub Deactivate()
            mActive = False
        End Sub
        Public Sub Delete()
            mActive = False
            mDeleted = True
            Host.Cameras.Remove(Me)
        End Sub
    End Class

End Namespace
