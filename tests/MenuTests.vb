''' <summary>
''' Drives the script's menu with the console command mcs and the Return, Up, Down and Back keys,
''' and checks what each entry draws or makes a companion do. Companions are observed through each
''' character's fakePed, its blip, its LastTask text and the native calls the host records, so
''' several asserts match those text formats. Many checks wait real time in loops because the
''' follow, drive and ride steps run on timers.
''' </summary>
Public Class MenuTests

    ''' <summary>
    ''' Puts the player far from everything at (1000, 1000) and opens the first main entry,
    ''' Interaction.
    ''' </summary>
    Private Shared Function OpenInteraction() As V_Style
        Dim s As V_Style = StartScript()
        Player().Position = New Vector3(1000, 1000, 0)
        Host.Console(s, "mcs")
        Press(s, "Return")
        Return s
    End Function

    ''' <summary>
    ''' Matching the name plus an opening bracket keeps natives whose names merely begin with the
    ''' same text out of the count.
    ''' </summary>
    Private Shared Function CallsTo(native As String) As List(Of String)
        Return Host.Natives.Where(Function(n) n.StartsWith(native & "(")).ToList()
    End Function

    <Fact> Public Sub McsOpensTheMainMenuWhichArrowsEnterAndBackspaceDrive()
        Dim s As V_Style = StartScript()
        ' An unknown console command must draw nothing.
        Host.Console(s, "unknown")
        Host.Frame(s)
        Assert.Empty(Host.LastDraws)
        Host.Console(s, "mcs")
        Host.Frame(s)
        Assert.True(Drew("Text ""V Style""") AndAlso Drew("""> Interaction"""))
        Press(s, "Down")
        Assert.True(Drew("""> Options"""))
        Press(s, "Return")
        Assert.False(Drew("V Style"))
        Assert.True(Drew("Text ""Options"""))
        Press(s, "Up")
        Assert.True(Drew("""> Ability bar: ON"""))
        ' Back from the Options list closes the menu entirely.
        Press(s, "Back")
        Assert.Empty(Host.LastDraws)
    End Sub

    <Fact> Public Sub SquaredMapOptionDrawsBordersAndBarsWithBlinkAndFadingDamageStrip()
        Dim s As V_Style = StartScript()
        Host.Console(s, "mcs")
        Press(s, "Down")
        Press(s, "Return")
        ' Five Downs reach Squared map; its four c8000000 draws, taken to be the borders, appear
        ' only after it is turned on.
        Press(s, "Down", 5)
        Assert.Equal(0, Host.LastDraws.Where(Function(l) l.EndsWith(" c8000000")).Count())
        Press(s, "Return")
        Assert.True(Drew("""> Squared map: ON"""))
        Assert.Equal(4, Host.LastDraws.Where(Function(l) l.EndsWith(" c8000000")).Count())
        Assert.True(Drew(" ff4f9ac9") AndAlso Drew(" ffd2ae42") AndAlso Drew(" ff83a97a"))
        Player().Health = 40
        Host.Frame(s)
        Player().Health = 20
        Host.Frame(s)
        ' After the drop from 40 to 20 health the strip fades one step a frame, for example alpha
        ' fa to f5, and the other colour from fa to f9.
        Assert.True(Drew(" fad0463e") AndAlso Drew(" ffd14540"))
        Host.Frame(s)
        Assert.True(Drew(" f5d0463e") AndAlso Drew(" f9d14540"))
    End Sub

    <Fact> Public Sub FollowMeBringsAFreshCompanionThatDrivesWhenFarAndDeadOnesCannotHelp()
        Dim s As V_Style = OpenInteraction()
        Dim oldLuis As Ped = GetF(Info("LuisInfo"), "fakePed")
        ' Follow me, the first Interaction entry, replaces Luis with a new ped near the player
        ' with 500 health and 100 armor, in the player's group, running to him with a flashing
        ' blip.
        Press(s, "Return")
        Dim luis As Ped = GetF(Info("LuisInfo"), "fakePed")
        Assert.NotSame(oldLuis, luis)
        Assert.True(luis.Position.DistanceTo(Player().Position) < 20)
        Assert.Equal(500, luis.Health)
        Assert.Equal(100, luis.Armor)
        Assert.Contains(luis, CType(GetF(GetType(V_Style), "playerGroup"), Group).Members)
        Assert.StartsWith("RunTo", luis.LastTask)
        Assert.True(CType(GetF(Info("LuisInfo"), "b"), Blip).Flashing)
        ' A second companion following too runs after the player when he moves.
        Press(s, "Down", 4)
        ' Four Downs from Luis's entry reach the entry that makes Johnny follow as well.
        Press(s, "Return")
        Dim johnny As Ped = GetF(Info("JohnnyInfo"), "fakePed")
        Dim johnnyTask As String = johnny.LastTask
        Player().Position = New Vector3(1000, 1030, 0)
        Dim started As DateTime = Now
        While Now.Subtract(started).TotalSeconds < 1.2
            Host.Frame(s)
        End While
        Assert.StartsWith("RunTo", johnny.LastTask)
        Assert.NotEqual(johnnyTask, johnny.LastTask)

        ' Once the player is 100 away, within 3.5 s Luis has a car within 150 of him and is given
        ' a car mission.
        Player().Position = New Vector3(1100, 1000, 0)
        started = Now
        While Now.Subtract(started).TotalSeconds < 3.5
            Host.Frame(s)
        End While
        Assert.NotNull(luis.CurrentVehicle)
        Assert.True(luis.CurrentVehicle.Position.DistanceTo(Player().Position) < 150)
        Assert.NotEmpty(CallsTo("TASK_CAR_MISSION_COORS_TARGET"))

        luis.Task.LeaveVehicleImmediately(luis.CurrentVehicle)
        luis.Position = Player().Position + New Vector3(5, 0, 0)
        luis.Health = 0
        ' Back up to Luis's entry: a dead Luis only gets the message and is not replaced.
        Press(s, "Up", 4)
        Press(s, "Return")
        Assert.True(Drew("Luis can't help you now"))
        Assert.Same(luis, GetF(Info("LuisInfo"), "fakePed"))
        Assert.Equal(0, luis.Health)
    End Sub

    <Fact> Public Sub ACompanionsCarIsNeverTheOneThePlayerSitsIn()
        StartScript()
        Dim mine As Vehicle = World.CreateVehicle(New Model("nrg900"), New Vector3(1000, 1000, 0))
        Player().Task.WarpIntoVehicle(mine, VehicleSeat.Driver)
        ' A companion car made next to the player's own bike must be a different vehicle, and the
        ' player's bike must not be moved.
        Assert.NotSame(mine, V_Style.createVehicleAux(New Model("nrg900"), New Vector3(1010, 1000, 0)))
        Assert.Equal(1000.0F, mine.Position.X)
    End Sub

    <Fact> Public Sub PickMeUpByCarDrivesToThePlayerThenToTheWaypointAndAWreckTurnsIntoFollow()
        Dim s As V_Style = OpenInteraction()
        ' Pick me up by car: Luis starts driving from 80 to 120 away, and with the player beside
        ' him the car is sent on to the waypoint; a dead engine turns the ride into following.
        Press(s, "Down")
        Press(s, "Return")
        Dim luis As Ped = GetF(Info("LuisInfo"), "fakePed")
        Dim car As Vehicle = luis.CurrentVehicle
        Assert.True(car.Model.isCar AndAlso car.GetPedOnSeat(VehicleSeat.Driver) Is luis)
        Assert.InRange(luis.Position.DistanceTo(Player().Position), 80, 120)
        Assert.NotEmpty(CallsTo("TASK_CAR_MISSION_COORS_TARGET"))
        Host.SetWaypoint(New Vector3(2000, 3000, 0))
        Player().Task.WarpIntoVehicle(car, VehicleSeat.RightFront)
        Host.Natives.Clear()
        Dim started As DateTime = Now
        While Now.Subtract(started).TotalSeconds < 2.2
            Host.Frame(s)
        End While
        Assert.Contains(CallsTo("TASK_CAR_MISSION_COORS_TARGET"), Function(n) n.Contains("2000, 3000"))
        car.EngineHealth = 0
        started = Now
        While Now.Subtract(started).TotalSeconds < 1.2
            Host.Frame(s)
        End While
        Assert.True(GetF(Info("LuisInfo"), "bTaskFollow"))
        Assert.False(GetF(Info("LuisInfo"), "bRideTask"))
    End Sub

    <Fact> Public Sub PickMeUpByHelicopterFliesToThePlayerAndLandsWithinTwenty()
        Dim s As V_Style = OpenInteraction()
        ' The helicopter pickup starts at height 50 or more; placed 15 beside and 30 above the
        ' player, within 2.2 s it is told to land.
        Press(s, "Down", 3)
        Press(s, "Return")
        Dim luis As Ped = GetF(Info("LuisInfo"), "fakePed")
        Dim heli As Vehicle = luis.CurrentVehicle
        Assert.True(heli.Model.isHelicopter AndAlso heli.Position.Z >= 50)
        Assert.NotEmpty(CallsTo("TASK_HELI_MISSION"))
        heli.Position = Player().Position + New Vector3(15, 0, 30)
        Dim started As DateTime = Now
        While Now.Subtract(started).TotalSeconds < 2.2
            Host.Frame(s)
        End While
        Assert.StartsWith("LandHelicopter", luis.LastTask)
    End Sub

    <Fact> Public Sub CoopDrivingSeatsThePlayerBesideTheCompanionAndSendsItToTheWaypointBySpeedOrHeight()
        Dim s As V_Style = StartScript()
        Dim luis As Ped = GetF(Info("LuisInfo"), "fakePed")
        For Each model As String In {"sultan", "maverick"}
            Dim v As Vehicle = World.CreateVehicle(New Model(model), Vector3.Zero)
            luis.Task.WarpIntoVehicle(v, VehicleSeat.Driver)
            ' The player trying the driver's seat is sent to the passenger seat.
            Player().Task.LeaveVehicle()
            ' Entering a vehicle whose driver seat Luis holds puts the player in RightFront
            ' instead.
            Player().Entering = v
            SetF(s, "timeSinceInVeh", DateTime.MinValue)
            Host.Frame(s)
            Assert.Same(Player(), v.GetPedOnSeat(VehicleSeat.RightFront))
            For Each wp As Vector3 In {New Vector3(500, 0, 0), New Vector3(10, 0, 0)}
                Host.SetWaypoint(wp)
                Host.Natives.Clear()
                SetF(s, "timer1Second", DateTime.MinValue)
                Host.Frame(s)
                If model = "sultan" Then
                    ' For the car, a far waypoint gives a mission call containing 45 and a near
                    ' one 10; for the helicopter, only the far waypoint gives a heli mission.
                    Assert.Contains(CallsTo("TASK_CAR_MISSION_COORS_TARGET"), Function(n) n.Contains(If(wp.X = 500, ", 45, ", ", 10, ")))
                Else
                    Assert.Equal(If(wp.X = 500, 1, 0), CallsTo("TASK_HELI_MISSION").Count)
                End If
            Next
        Next
    End Sub

End Class
