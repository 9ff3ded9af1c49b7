' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA

    ''' <summary>Base of a script. The host (stand-in: Host.Frame / Host.Console) raises its events.</summary>
    Public Class Script
        Public Property Interval As Integer
        Public Event Tick As EventHandler
        Public Event PerFrameDrawing As EventHandler(Of GraphicsEventArgs)
        Public Event ConsoleCommand As EventHandler(Of ConsoleEventArgs)
        Friend LastTick As DateTime
        Public ReadOnly Property Player As Player
            Get
                Return Game.LocalPlayer
            End Get
        End Property
        ''' <summary>Nothing: False; a ped, vehicle, blip or camera: its Exists; anything else: True.</summary>
        Public Shared Function Exists(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If TypeOf obj Is Ped Then Return DirectCast(obj, Ped).Exists
            If TypeOf obj Is Vehicle Then Return DirectCast(obj, Vehicle).Exists
            If TypeOf obj Is Blip Then Return DirectCast(obj, Blip).Exists
            If TypeOf obj Is Camera Then Return DirectCast(obj, Camera).Exists
            Return True
        End Function
        ''' <summary>Stand-in: a real sleep.</summary>
        Public Sub Wait(ms As Integer)
            Threading.Thread.Sleep(ms)
        End Sub
        Friend Sub RaiseTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub
        Friend Sub RaiseDrawing(e As GraphicsEventArgs)
            RaiseEvent PerFrameDrawing(Me, e)
        End Sub
        Friend Sub RaiseConsole(e As ConsoleEventArgs)
            RaiseEvent ConsoleCommand(Me, e)
        End Sub
    End Class

    Public Class Player
        Friend mCharacter As Ped
        Friend PendingWanted As Integer
        Public Property CanControlCharacter As Boolean = True
        ''' <summary>Stand-in only.</summary>
        Public Property WantedLevel As Integer
        Friend Sub New(character As Ped)
            mCharacter = character
        End Sub
        Public ReadOnly Property Character As Ped
            Get
                Return mCharacter
            End Get
        End Property
        Public ReadOnly Property Model As Model
            Get
                Return mCharacter.Model
            End Get
        End Property
    End Class

    Public Class Game
        Public Shared Property TimeScale As Single = 1
        ''' <summary>
        ''' Fixed at 30 here; the game reports its current frame rate.
        ''' </summary>
        Public Shared ReadOnly Property FPS As Single = 30
        ''' <summary>
        ''' Fixed here; the game reports its actual screen size.
        ''' </summary>
        Public Shared ReadOnly Property Resolution As Size = New Size(1680, 1050)
        ''' <summary>Settable here: the host sets it.</summary>
        Public Shared Property CurrentEpisode As GameEpisode
        Friend Shared mPlayer As Player
        Friend Shared mFaded As Boolean
        Public Shared ReadOnly Property LocalPlayer As Player
            Get
                Return mPlayer
            End Get
        End Property
        ''' <summary>Stand-in only.</summary>
        Public Shared ReadOnly Property isScreenFadedOut As Boolean
            Get
                Return mFaded
            End Get
        End Property
        ''' <summary>The game camera: 5 behind and 2 above the player, looking along his direction.</summary>
        Public Shared ReadOnly Property CurrentCamera As Camera
            Get
                Dim c As Ped = mPlayer.Character
                Return New Camera(c.Position - c.Direction * 5 + Vector3.WorldUp * 2, c.Direction)
            End Get
        End Property
        Public Shared Function GetWaypoint() As Blip
            Return Host.Waypoint
        End Function
        Public Shared Function isKeyPressed(key As Keys) As Boolean
            Return Host.HeldKeys.Contains(key)
        End Function
        Public Shared Function isGameKeyPressed(key As GameKey) As Boolean
            Return Host.HeldControls.Contains(key)
        End Function
        ''' <summary>
        ''' Faded at once here, whatever the duration, so isScreenFadedOut is True right away even
        ''' when not waiting; the duration only matters as a sleep.
        ''' </summary>
        Public Shared Sub FadeScreenOut(duration As Integer, waitUntilDone As Boolean)
            mFaded = True
            If waitUntilDone Then Threading.Thread.Sleep(duration)
        End Sub
        Public Shared Sub FadeScreenIn(duration As Integer, waitUntilDone As Boolean)
            mFaded = False
            If waitUntilDone Then Threading.Thread.Sleep(duration)
        End Sub
        ''' <summary>
        ''' Blocks the thread like Script.Wait here; in the game the script yields while the game
        ''' runs on.
        ''' </summary>
        Public Shared Sub WaitInCurrentScript(ms As Integer)
            Threading.Thread.Sleep(ms)
        End Sub
    End Class

    ''' <summary>The flat world at ground height 0.</summary>
    Public Class World
        ''' <summary>Stand-in only: what exists.</summary>
        Public Shared ReadOnly Peds As New List(Of Ped)
        Public Shared ReadOnly Vehicles As New List(Of Vehicle)
        Public Shared ReadOnly Blips As New List(Of Blip)
        Public Shared Function CreatePed(model As Model, position As Vector3) As Ped
            Dim p As New Ped(model, position, 100)
            Peds.Add(p)
            Return p
        End Function
        Public Shared Function CreateVehicle(model As Model, position As Vector3) As Vehicle
            Dim v As New Vehicle(model, position)
            Vehicles.Add(v)
            Return v
        End Function
        Public Shared Function GetPeds(position As Vector3, radius As Single) As Ped()
            Return Peds.Where(Function(p) p.Position.DistanceTo(position) <= radius).ToArray()
        End Function
        Public Shared Function GetVehicles(position As Vector3, radius As Single) As Vehicle()
            Return Vehicles.Where(Function(v) v.Position.DistanceTo(position) <= radius).ToArray()
        End Function
        Public Shared Function GetVehicles(position As Vector3, radius As Single, model As Model) As Vehicle()
            Return GetVehicles(position, radius).Where(Function(v) v.Model.Hash = model.Hash).ToArray()
        End Function
        ''' <summary>
        ''' The ground type is ignored; on this flat world the point is only moved to ground height
        ''' 0.
        ''' </summary>
        Public Shared Function GetGroundPosition(position As Vector3, type As GroundType) As Vector3
            Return position.ToGround()
        End Function
        ''' <summary>
        ''' Empty here; the game loads collision around that position.
        ''' </summary>
        Public Shared Sub TriggerCollisionsAt(position As Vector3)
        End Sub
    End Class

    Public Class Group
        Public Property FormationSpacing As Single
        ''' <summary>Stand-in only.</summary>
        Public ReadOnly Property Members As New List(Of Ped)
        ''' <summary>
        ''' The leader is ignored and no game group is created; Members only holds what AddMember
        ''' adds.
        ''' </summary>
        Public Sub New(leader As Player)
        End Sub
        Public Sub AddMember(p As Ped, neverLeave As Boolean)
            If Not Members.Contains(p) Then Members.Add(p)
        End Sub
        Public Sub RemoveMember(p As Ped)
            Members.Remove(p)
        End Sub
    End Class

    ''' <summary>Stand-in: each draw call appends one line to Lines (kind, text or texture, position, size, ARGB colour).</summary>
    Public Class Graphics
        Public ReadOnly Property Lines As New List(Of String)
        Private Shared Function N(v As Single) As String
            Return Host.Num(v)
        End Function
        Private Shared Function C(color As Color) As String
            Return color.ToArgb().ToString("x8")
        End Function
        Public Sub DrawLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single, width As Single, color As Color)
            Lines.Add($"Line {N(x1)},{N(y1)}-{N(x2)},{N(y2)} w{N(width)} {C(color)}")
        End Sub
        Public Sub DrawRectangle(centerX As Single, centerY As Single, width As Single, height As Single, color As Color)
            Lines.Add($"Rect {N(centerX)},{N(centerY)} {N(width)}x{N(height)} {C(color)}")
        End Sub
        Public Sub DrawSprite(tex As Texture, centerX As Single, centerY As Single, width As Single, height As Single, rotation As Single, color As Color)
            Lines.Add($"Sprite {tex.Name} {N(centerX)},{N(centerY)} {N(width)}x{N(height)} rot {N(rotation)} {C(color)}")
        End Sub
        Public Sub DrawSprite(tex As Texture, centerX As Single, centerY As Single, width As Single, height As Single, rotation As Single)
            DrawSprite(tex, centerX, centerY, width, height, rotation, Color.White)
        End Sub
        Public Sub DrawText(text As String, rect As RectangleF, alignment As TextAlignment, color As Color, font As Font)
            Lines.Add($"Text ""{text}"" {N(rect.X)},{N(rect.Y)} {N(rect.Width)}x{N(rect.Height)} {C(color)}")
        End Sub
        Public Sub DrawText(text As String, x As Single, y As Single, color As Color, font As Font)
            Lines.Add($"Text ""{text}"" {N(x)},{N(y)} {C(color)}")
        End Sub
        Public Sub DrawText(text As String, x As Single, y As Single, color As Color)
            DrawText(text, x, y, color, Nothing)
        End Sub
    End Class

    Public Class GraphicsEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics
        Public Sub New(g As Graphics)
            Graphics = g
        End Sub
    End Class

    Public Class ConsoleEventArgs
        Inherits EventArgs
        Public ReadOnly Property Command As String
        Public Sub New(command As String)
            Me.Command = command
        End Sub
    End Class

End Namespace
