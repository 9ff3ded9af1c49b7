' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA

    ''' <summary>The game's control numbers. The script's pad enums reuse 1..9; other pad controls take 20 and up.</summary>
    Public Enum GameKey
        MoveForward = 1
        MoveBackward = 2
        MoveLeft = 3
        MoveRight = 4
        Sprint = 5
        Jump = 6
        Crouch = 7
        Attack = 8
        Aim = 9
    End Enum

    ''' <summary>Weapon numbers; any Integer may be CType'd to Weapon.</summary>
    Public Enum Weapon
        Unarmed = 0
        Melee_Knife = 3
        Episodic_19 = 39
        Parachute = 41
    End Enum

    Public Enum VehicleSeat
        None = -3
        AnyPassenger = -2
        Driver = -1
        RightFront = 0
        LeftRear = 1
        RightRear = 2
    End Enum

    ''' <summary>Any Integer is a colour.</summary>
    Public Enum BlipColor
        White = 0
    End Enum

    Public Enum BlipDisplay
        Hidden = 0
        MapOnly = 2
        ArrowAndMap = 4
    End Enum

    Public Enum GroundType
        Closest = 1
        NextBelowCurrent = 4
    End Enum

    Public Enum PedType
        CivMale = 4
        Cop = 6
    End Enum

    Public Enum RelationshipGroup
        Player = 0
    End Enum

    Public Enum Relationship
        Respect = 1
        Neutral = 3
    End Enum

    Public Enum ShootMode
        GoToLocationAndShoot = 0
    End Enum

    <Flags>
    Public Enum AnimationFlags
        None = 0
        Unknown01 = 1
    End Enum

    Public Enum RadioStation
        None = -1
    End Enum

    <Flags>
    Public Enum TextAlignment
        Center = 1
        VerticalCenter = 2
        WordBreak = 4
    End Enum

    Public Enum GameEpisode
        GTAIV = 0
        TLAD = 1
        TBOGT = 2
    End Enum

    ''' <summary>A model by name or hash. Kinds of vehicle come from small name tables.</summary>
    Public Structure Model
        Public ReadOnly Property Hash As Integer
        ''' <summary>Stand-in only: the name, or #hash when the name is not known.</summary>
        Public ReadOnly Property Name As String
        Private Shared ReadOnly Names As New Dictionary(Of Integer, String)
        Private Shared ReadOnly Helis As String() = {"maverick", "polmav", "annihilator", "buzzard", "swift"}
        Private Shared ReadOnly Bikes As String() = {"nrg900", "pcj", "faggio", "sanchez", "hexer", "hellfury", "innovation", "zombieb"}
        Private Shared ReadOnly Planes As String() = {"shamal"}
        Public Sub New(name As String)
            Me.Name = name
            Me.Hash = HashOf(name)
            Names(Me.Hash) = name
        End Sub
        Public Sub New(hash As Integer)
            Me.Hash = hash
            Me.Name = If(Names.ContainsKey(hash), Names(hash), "#" & hash)
        End Sub
        Public Shared Widening Operator CType(name As String) As Model
            Return New Model(name)
        End Operator
        ''' <summary>Jenkins one-at-a-time hash of the lower-case name.</summary>
        Friend Shared Function HashOf(name As String) As Integer
            Const M As ULong = &HFFFFFFFFUL
            Dim h As ULong = 0
            For Each b As Byte In Text.Encoding.UTF8.GetBytes(name.ToLowerInvariant())
                h = (h + b) And M
                h = (h + (h << 10)) And M
                h = h Xor (h >> 6)
            Next
            h = (h + (h << 3)) And M
            h = h Xor (h >> 11)
            h = (h + (h << 15)) And M
            Return BitConverter.ToInt32(BitConverter.GetBytes(CUInt(h)), 0)
        End Function
        Private Function IsIn(table As String()) As Boolean
            Return Array.IndexOf(table, Name.ToLowerInvariant()) >= 0
        End Function
        ''' <summary>
        ''' Kinds come only from the name tables here, so any model not listed, including one made
        ''' from an unknown hash, counts as a car, unlike the game, which knows every model's kind.
        ''' </summary>
        Public ReadOnly Property isBike As Boolean
            Get
                Return IsIn(Bikes)
            End Get
        End Property
        Public ReadOnly Property isHelicopter As Boolean
            Get
                Return IsIn(Helis)
            End Get
        End Property
        Public ReadOnly Property isPlane As Boolean
            Get
                Return IsIn(Planes)
            End Get
        End Property
        Public ReadOnly Property isCar As Boolean
            Get
                Return Not (isBike OrElse isHelicopter OrElse isPlane)
            End Get
        End Property
    End Structure

    Public Class AnimationSet
        Public ReadOnly Property Name As String
        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>A sprite. Stand-in: Name is the PNG's tEXt "Title", else texture#N.</summary>
    Public Class Texture
        Private Shared Count As Integer
        Public ReadOnly Property Name As String
        Public Sub New(data As Byte())
            Count += 1
            Name = "texture#" & Count
            Dim i As Integer = 8
            While i + 8 <= data.Length
                Dim len As Integer = (CInt(data(i)) << 24) Or (CInt(data(i + 1)) << 16) Or (CInt(data(i + 2)) << 8) Or data(i + 3)
                Dim kind As String = Text.Encoding.ASCII.GetString(data, i + 4, 4)
                If kind = "tEXt" AndAlso i + 8 + len <= data.Length Then
                    Dim parts As String() = Text.Encoding.GetEncoding(28591).GetString(data, i + 8, len).Split(ChrW(0))
                    If parts.Length = 2 AndAlso parts(0) = "Title" Then Name = parts(1)
                End If
                i += 12 + len
            End While
        End Sub
    End Class

    Public Class Font
        ''' <summary>
        ''' The size is ignored in this stub, while the real font keeps it for drawing text.
        ''' </summary>
        Public Sub New(size As Single)
        End Sub
    End Class

End Namespace
