' Runs the script V_Style in the stand-in host (stubs/GTA), as the game would, reading one command a line
' from standard input:
'   frames N            run N frames (Tick, then PerFrameDrawing)
'   hold KEY            hold a key or control: a Keys name, a GameKey name, a number, or a name of the
'   release KEY         script's pad enums XboxDpad / XboxAnalog / XboxButton
'   mouse DX DY         mouse movement over the next frame
'   console TEXT        a line typed in the game's console
'   health N · armor N · wanted N · pos X Y Z · velocity X Y Z     set on the player (pos: on his vehicle
'                       when he sits in one)
'   clothes COMP D      put drawable D on the player's clothes component COMP
'   episode N           the game episode (0 GTA IV, 1 TLAD, 2 TBOGT)
'   vehicle MODEL       a new vehicle with the player as driver
'   enter               the player gets into the nearest vehicle within 5, heading for the driver's seat:
'                       he sits if it is free, else he is left entering
'   leave               the player leaves his vehicle
'   ped MODEL X Y Z [N] a new ped (N: pistol ammo, to fight back)
'   shoot on|off        the player shoots, or stops
'   melee on|off        the player fights in melee, throwing a jab (on), or stops
'   kill MODEL          the first living ped of that model dies
'   waypoint X Y Z      the map waypoint
'   arrest 1|0          the game reports the player being arrested, or not
'   weapon N AMMO [CLIP] the player's ammo of weapon number N (total, in clip)
'   sounds              the script's sound players: when each last started, and each loop's volume
'   show                the world, the last frame's draws and the natives called since the last show
' Blank lines and lines starting with # are skipped; each command is echoed as "> command".
Module Program

    Sub Main()
        Host.Reset()
        Dim s As New V_Style()
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            line = line.Trim()
            If line <> "" AndAlso Not line.StartsWith("#") Then
                Console.WriteLine("> " & line)
                Try
                    Run(s, line)
                Catch ex As Exception
                    Console.WriteLine("error: " & ex.Message)
                End Try
            End If
            line = Console.ReadLine()
        End While
    End Sub

    Private Sub Run(s As V_Style, line As String)
        Dim parts As String() = line.Split(New Char() {" "c}, 2)
        Dim rest As String = If(parts.Length > 1, parts(1).Trim(), "")
        Dim a As String() = rest.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim player As Ped = Game.LocalPlayer.Character
        Select Case parts(0).ToLowerInvariant()
            Case "frames"
                For i As Integer = 1 To Integer.Parse(a(0))
                    Host.Frame(s)
                Next
            Case "hold"
                Press(rest, True)
            Case "release"
                Press(rest, False)
            Case "mouse"
                Host.MouseDX = Num(a(0))
                Host.MouseDY = Num(a(1))
            Case "console"
                Host.Console(s, rest)
            Case "health"
                player.Health = Integer.Parse(a(0))
            Case "armor"
                player.Armor = Integer.Parse(a(0))
            Case "wanted"
                Game.LocalPlayer.WantedLevel = Integer.Parse(a(0))
            Case "pos"
                If player.CurrentVehicle IsNot Nothing Then player.CurrentVehicle.Position = Vec(a, 0) Else player.Position = Vec(a, 0)
            Case "velocity"
                player.Velocity = Vec(a, 0)
            Case "clothes"
                player.Drawable(Integer.Parse(a(0))) = Integer.Parse(a(1))
            Case "episode"
                Game.CurrentEpisode = CType(Integer.Parse(a(0)), GameEpisode)
            Case "vehicle"
                Dim v As Vehicle = World.CreateVehicle(New Model(a(0)), player.Position)
                v.Heading = player.Heading
                player.Task.WarpIntoVehicle(v, VehicleSeat.Driver)
            Case "enter"
                Dim v As Vehicle = World.GetVehicles(player.Position, 5).OrderBy(Function(k) k.Position.DistanceTo(player.Position)).FirstOrDefault()
                If v Is Nothing Then
                    Console.WriteLine("no vehicle within 5")
                ElseIf v.isSeatFree(VehicleSeat.Driver) Then
                    player.Task.EnterVehicle(v, VehicleSeat.Driver)
                Else
                    player.Entering = v
                End If
            Case "leave"
                player.Task.LeaveVehicle()
            Case "ped"
                Dim p As Ped = World.CreatePed(New Model(a(0)), Vec(a, 1))
                If a.Length > 4 Then p.Weapons.Glock.Ammo = Integer.Parse(a(4))
            Case "shoot"
                player.isShooting = (rest = "on")
            Case "melee"
                player.isInMeleeCombat = (rest = "on")
                If player.isInMeleeCombat Then player.Animation.Play(New AnimationSet("melee_unarmed_base"), "jab", 1, AnimationFlags.None)
            Case "kill"
                World.Peds.First(Function(k) k.Model.Name = rest AndAlso k.Health > 0).Health = 0
            Case "waypoint"
                Host.SetWaypoint(Vec(a, 0))
            Case "arrest"
                Host.Arrested = (a(0) = "1")
            Case "weapon"
                player.Weapons(CType(Integer.Parse(a(0)), Weapon)).Ammo = Integer.Parse(a(1))
                If a.Length > 2 Then player.Weapons(CType(Integer.Parse(a(0)), Weapon)).AmmoInClip = Integer.Parse(a(2))
            Case "show"
                Show()
            Case "sounds"
                Sounds(s)
            Case Else
                Console.WriteLine("unknown command: " & parts(0))
        End Select
    End Sub

    ''' <summary>Holds or releases a key or control; names the host does not know are looked up in the script's pad enums.</summary>
    Private Sub Press(name As String, down As Boolean)
        If If(down, Host.Hold(name), Host.Release(name)) Then Return
        Dim app As Reflection.Assembly = GetType(V_Style).Assembly
        For Each typeName As String In {"XboxDpad", "XboxAnalog", "XboxButton"}
            Dim t As Type = If(app.GetType(typeName), app.GetType("V_Style+" & typeName))
            If t IsNot Nothing AndAlso t.IsEnum AndAlso [Enum].GetNames(t).Contains(name, StringComparer.OrdinalIgnoreCase) Then
                Dim n As Integer = Convert.ToInt32([Enum].Parse(t, name, True))
                If down Then Host.HoldControl(n) Else Host.ReleaseControl(n)
                Return
            End If
        Next
        Console.WriteLine("unknown key: " & name)
    End Sub

    ''' <summary>The world, the last frame's draw lines, then the natives called since the last show (repeats in a row counted).</summary>
    Private Sub Show()
        Console.WriteLine(Host.Describe())
        Console.WriteLine("draws: " & Host.LastDraws.Count)
        For Each d As String In Host.LastDraws
            Console.WriteLine("  " & d)
        Next
        Console.WriteLine("natives: " & Host.Natives.Count)
        Dim i As Integer = 0
        While i < Host.Natives.Count
            Dim n As Integer = 1
            While i + n < Host.Natives.Count AndAlso Host.Natives(i + n) = Host.Natives(i)
                n += 1
            End While
            Console.WriteLine("  " & Host.Natives(i) & If(n > 1, " x" & n, ""))
            i += n
        End While
        Host.Natives.Clear()
    End Sub

    ''' <summary>There is no sound device here: the players' own fields tell what they did.</summary>
    Private Sub Sounds(s As V_Style)
        For Each f As Reflection.FieldInfo In GetType(V_Style).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If f.FieldType.Name.StartsWith("NIBSound") Then
                Dim p As Object = f.GetValue(s)
                Dim t As DateTime = p.GetType().GetField("timePlayed").GetValue(p)
                Dim v As Reflection.FieldInfo = p.GetType().GetField("volume")
                Console.WriteLine($"  {f.Name}: {If(t = Nothing, "never played", "played " & Now.Subtract(t).TotalSeconds.ToString("0.##", CultureInfo.InvariantCulture) & " s ago")}{If(v Is Nothing, "", " volume " & v.GetValue(p))}")
            End If
        Next
    End Sub

    Private Function Num(text As String) As Single
        Return Single.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Private Function Vec(a As String(), at As Integer) As Vector3
        Return New Vector3(Num(a(at)), Num(a(at + 1)), Num(a(at + 2)))
    End Function

End Module
