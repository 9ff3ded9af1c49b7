' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA

    ''' <summary>
    ''' Stand-in only: the game's side. It resets the world, runs a script's frames and console commands, holds
    ''' keys and controls, and records natives, draws and pickups for the caller to read.
    ''' </summary>
    Public Class Host
        ''' <summary>Mouse movement over the next frame (GET_MOUSE_INPUT); cleared after each frame.</summary>
        Public Shared Property MouseDX As Single
        Public Shared Property MouseDY As Single
        ''' <summary>What IS_PLAYER_BEING_ARRESTED answers.</summary>
        Public Shared Property Arrested As Boolean
        ''' <summary>Every native called, as NAME(arg, arg, ...).</summary>
        Public Shared ReadOnly Property Natives As New List(Of String)
        ''' <summary>Pickups made by CREATE_PICKUP_ROTATE, as "model at (x, y, z)".</summary>
        Public Shared ReadOnly Property Pickups As New List(Of String)
        Friend Shared ReadOnly HeldKeys As New HashSet(Of Keys)
        Friend Shared ReadOnly HeldControls As New HashSet(Of Integer)
        Friend Shared ReadOnly Cameras As New List(Of Camera)
        Friend Shared Waypoint As Blip
        Private Shared mLastDraws As New List(Of String)
        ''' <summary>The draw lines of the last frame.</summary>
        Public Shared ReadOnly Property LastDraws As List(Of String)
            Get
                Return mLastDraws
            End Get
        End Property
        ''' <summary>A new empty world with the player (model "player") at the origin; all host state cleared.</summary>
        Public Shared Sub Reset()
            World.Peds.Clear()
            World.Vehicles.Clear()
            World.Blips.Clear()
            Cameras.Clear()
            Dim p As Ped = World.CreatePed(New Model("player"), Vector3.Zero)
            p.Health = 200
            Game.mPlayer = New Player(p)
            Game.CurrentEpisode = GameEpisode.GTAIV
            Game.TimeScale = 1
            Game.mFaded = False
            HeldKeys.Clear()
            HeldControls.Clear()
            MouseDX = 0
            MouseDY = 0
            Arrested = False
            Waypoint = Nothing
            Natives.Clear()
            Pickups.Clear()
            mLastDraws = New List(Of String)
        End Sub
        ''' <summary>
        ''' One frame: waits until the script's Interval has passed since its last tick, raises Tick, then
        ''' PerFrameDrawing with a fresh Graphics (its lines become LastDraws). A handler that throws is printed.
        ''' </summary>
        Public Shared Sub Frame(s As Script)
            Dim rest As Double = s.Interval - Now.Subtract(s.LastTick).TotalMilliseconds
            If rest > 0 Then Threading.Thread.Sleep(CInt(Math.Ceiling(rest)))
            s.LastTick = Now
            Try
                s.RaiseTick()
            Catch ex As Exception
                Report("Tick", ex)
            End Try
            Dim g As New Graphics()
            Try
                s.RaiseDrawing(New GraphicsEventArgs(g))
            Catch ex As Exception
                Report("PerFrameDrawing", ex)
            End Try
            mLastDraws = g.Lines
            MouseDX = 0
            MouseDY = 0
        End Sub
        ''' <summary>A line typed in the game's console.</summary>
        Public Shared Sub Console(s As Script, text As String)
            Try
                s.RaiseConsole(New ConsoleEventArgs(text))
            Catch ex As Exception
                Report("ConsoleCommand", ex)
            End Try
        End Sub
        Private Shared Sub Report(what As String, ex As Exception)
            System.Console.WriteLine("script error in " & what & ": " & ex.ToString())
        End Sub
        ''' <summary>Holds a key (a Keys name) or a control (a number or a GameKey name). False for an unknown name.</summary>
        Public Shared Function Hold(name As String) As Boolean
            Return Press(name, True)
        End Function
        Public Shared Function Release(name As String) As Boolean
            Return Press(name, False)
        End Function
        Private Shared Function Press(name As String, down As Boolean) As Boolean
            Dim n As Integer
            Dim k As Keys
            Dim gk As GameKey
            If Integer.TryParse(name, n) Then
            ElseIf [Enum].TryParse(name, True, k) Then
                If down Then HeldKeys.Add(k) Else HeldKeys.Remove(k)
                Return True
            ElseIf [Enum].TryParse(name, True, gk) Then
                n = gk
            Else
                Return False
            End If
            If down Then HoldControl(n) Else ReleaseControl(n)
            Return True
        End Function
        Public Shared Sub HoldControl(n As Integer)
            HeldControls.Add(n)
        End Sub
        Public Shared Sub ReleaseControl(n As Integer)
            HeldControls.Remove(n)
        End Sub
        ''' <summary>Sets the map waypoint (Game.GetWaypoint), replacing the previous one.</summary>
        Public Shared Sub SetWaypoint(pos As Vector3)
            If Waypoint IsNot Nothing Then Waypoint.Delete()
            Waypoint = New Blip(Nothing, pos) With {.Name = "waypoint"}
            World.Blips.Add(Waypoint)
        End Sub
        ''' <summary>The player, every ped and vehicle (position, health, seat, task), blips and scripted cameras.</summary>
        Public Shared Function Describe() As String
            Dim pl As Player = Game.LocalPlayer
            Dim sb As New Text.StringBuilder()
            sb.AppendLine($"player {pl.Model.Name} wanted {pl.WantedLevel} control {pl.CanControlCharacter} episode {CInt(Game.CurrentEpisode)} timescale {Num(Game.TimeScale)}{If(Game.isScreenFadedOut, " faded", "")}")
            For Each p As Ped In World.Peds
                sb.Append($"ped {p.Model.Name}{If(p Is pl.Character, " (player)", "")} {p.Position} heading {Num(p.Heading)} health {p.Health} armor {p.Armor}")
                If p.mVehicle IsNot Nothing Then sb.Append($" in {p.mVehicle.Model.Name} {CType(Array.IndexOf(p.mVehicle.Seats, p) - 1, VehicleSeat)}")
                If p.isGettingIntoAVehicle Then sb.Append($" entering {p.Entering.Model.Name}")
                If p.Velocity <> Vector3.Zero Then sb.Append($" velocity {p.Velocity}")
                sb.Append($" weapon {p.mWeapon}")
                For Each w As value.Weapon In p.Weapons.All.Values
                    If w.Ammo > 0 Then sb.Append($" {w.Number}:{w.AmmoInClip}/{w.Ammo}")
                Next
                If Not p.Visible Then sb.Append(" invisible")
                If p.FreezePosition Then sb.Append(" frozen")
                If p.isRagdoll Then sb.Append(" ragdoll")
                If p.mRelationship IsNot Nothing Then sb.Append(" " & p.mRelationship)
                If p.LastTask <> "" Then sb.Append($" task ""{p.LastTask}""")
                sb.AppendLine()
            Next
            For Each v As Vehicle In World.Vehicles
                sb.Append($"vehicle {v.Model.Name} {v.Position} heading {Num(v.Heading)} health {v.Health}")
                For i As Integer = 0 To 3
                    If v.Seats(i) IsNot Nothing Then sb.Append($" {CType(i - 1, VehicleSeat)}:{v.Seats(i).Model.Name}")
                Next
                sb.AppendLine()
            Next
            For Each b As Blip In World.Blips
                sb.AppendLine($"blip ""{b.Name}"" {b.Position} color {CInt(b.Color)} display {b.Display}{If(b.Flashing, " flashing", "")}")
            Next
            For Each c As Camera In Cameras
                sb.AppendLine($"camera {c.Position}{If(c.isActive, " active", "")}")
            Next
            Return sb.ToString().TrimEnd()
        End Function
        Friend Shared Function Num(v As Double) As String
            Return v.ToString("0.##", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
