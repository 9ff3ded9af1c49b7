Imports System.IO

''' <summary>
''' Checks loading and several regular jobs of the script: the first-frame load, with the two
''' characters not being played placed as peds with blips; a load that fails while a sprite file is
''' missing; timed messages; resting heal; the parachute and helmet handling; and the 200 ms pass
''' that shows nearby characters. The test that removes a file works on the real files under scripts
''' and must put that file back.
''' </summary>
Public Class LoadTests

    <Fact> Public Sub LoadsOnFirstFrameWithTheOtherTwoCharactersAsPeds()
        ' StartScript(1) plays Johnny, so only Niko and Luis get a fakePed, each with the model
        ' hash of its lower-cased name.
        Dim s As V_Style = StartScript(1)
        Assert.True(GetF(s, "bModLoaded"))
        Assert.Same(Info("JohnnyInfo"), GetF(s, "actualInfo"))
        Assert.Null(GetF(Info("JohnnyInfo"), "fakePed"))
        For Each name As String In {"NikoInfo", "LuisInfo"}
            Dim p As Ped = GetF(Info(name), "fakePed")
            Dim b As Blip = GetF(Info(name), "b")
            Assert.Equal(New Model(name.Replace("Info", "").ToLower()).Hash, p.Model.Hash)
            Assert.True(World.Peds.Contains(p) AndAlso World.Blips.Contains(b))
        Next
    End Sub

    <Fact> Public Sub FailedLoadCleansUpItsFirstTrySkipsTheFrameAndLoadsOnceTheFileIsBack()
        ' The relative path below is resolved against the folder of the test binaries.
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Dim f As String = "scripts/branelor files/busted.png"
        ' With busted.png renamed the load fails; the finally block renames it back even when an
        ' assert throws, so later tests still find it.
        File.Move(f, f & ".off")
        Dim s As V_Style
        Try
            s = StartScript()
            Assert.False(GetF(s, "bModLoaded"))
            Assert.Equal(0, Host.LastDraws.Count)
            Assert.Equal(2, World.Blips.Count)
            Assert.Equal(2, CType(GetF(GetType(V_Style), "hospitalPoints"), List(Of Vector3)).Count)
        Finally
            File.Move(f & ".off", f)
        End Try
        ' With the file back, the very next frame completes the load.
        Host.Frame(s)
        Assert.True(GetF(s, "bModLoaded"))
    End Sub

    <Fact> Public Sub MessageIsDrawnForItsTimeAndEmptyOnesNever()
        Dim s As V_Style = StartScript()
        ' A duration of 60 has run out within three frames; the message is drawn padded with four
        ' spaces, and a blank message is never drawn.
        CallM(s, "msg", "Hello", 60)
        Host.Frame(s)
        Assert.True(Drew("Text ""Hello    """))
        Frames(s, 3)
        Assert.False(Drew("Hello"))
        CallM(s, "msg", "  ", 3000)
        Host.Frame(s)
        Assert.False(Drew("Text"))
    End Sub

    <Fact> Public Sub RestingHealStartsAfterThreeStillSecondsAndRestartsOnMoveOrDamage()
        Dim s As V_Style = StartScript()
        Player().Health = 60
        Dim started As DateTime = Now
        While Now.Subtract(started).TotalSeconds < 2.5
            Host.Frame(s)
        End While
        ' Moving and then losing one health point each restart the wait, so at 2.5 s after the
        ' damage the health is still 59, and by 4.2 s it has healed to between 61 and 64.
        Player().Velocity = New Vector3(5, 0, 0)
        Host.Frame(s)
        Player().Velocity = Vector3.Zero
        Player().Health = 59
        Host.Frame(s)
        started = Now
        While Now.Subtract(started).TotalSeconds < 2.5
            Host.Frame(s)
        End While
        Assert.Equal(59, Player().Health)
        While Now.Subtract(started).TotalSeconds < 4.2
            Host.Frame(s)
        End While
        Assert.InRange(Player().Health, 61, 64)
    End Sub

    <Fact> Public Sub AircraftGivesAParachuteSelectedOnceAfterJumpingAndBikesLoseTheHelmet()
        Dim s As V_Style = StartScript(2)
        ' A helicopter at height 50 gives one parachute; leaving it while still at 50 selects the
        ' parachute and clears playerWasInHeliPlane.
        Dim heli As Vehicle = World.CreateVehicle(New Model("maverick"), New Vector3(0, 0, 50))
        Player().Task.WarpIntoVehicle(heli, VehicleSeat.Driver)
        SetF(s, "timer1Second", DateTime.MinValue)
        Host.Frame(s)
        Assert.Equal(1, Player().Weapons(Weapon.Parachute).Ammo)
        Player().Task.LeaveVehicleImmediately(heli)
        Player().Position = New Vector3(0, 0, 50)
        SetF(s, "timer1Second", DateTime.MinValue)
        Host.Frame(s)
        Assert.True(Player().Weapons.Current = Weapon.Parachute)
        Assert.False(GetF(s, "playerWasInHeliPlane"))

        Dim bike As Vehicle = World.CreateVehicle(New Model("pcj"), Vector3.Zero)
        Player().Task.WarpIntoVehicle(bike, VehicleSeat.Driver)
        Host.Natives.Clear()
        Frames(s, 3)
        ' On a bike the helmet removal is called once on each of the three frames.
        Assert.Equal(3, Called("REMOVE_PLAYER_HELMET"))
    End Sub

    <Fact> Public Sub EveryFifthOfASecondOthersNearbyAreShownAndTheCurrentOneCopiesThePlayer()
        Dim s As V_Style = StartScript()
        Dim luis As Ped = GetF(Info("LuisInfo"), "fakePed")
        Dim johnny As Ped = GetF(Info("JohnnyInfo"), "fakePed")
        ' Luis is hidden and the player is placed 50 away from him; one 200 ms pass shows him
        ' again and restamps his timeAway, while Johnny's stays at the earliest date.
        luis.Visible = False
        SetF(Info("LuisInfo"), "timeAway", DateTime.MinValue)
        SetF(Info("JohnnyInfo"), "timeAway", DateTime.MinValue)
        Player().Position = luis.Position + New Vector3(50, 0, 0)
        Player().Armor = 30
        SetF(s, "timer200ms", DateTime.MinValue)
        Host.Frame(s)
        Assert.True(luis.Visible)
        Assert.True(Now.Subtract(GetF(Info("LuisInfo"), "timeAway")).TotalSeconds < 1)
        Assert.Equal(DateTime.MinValue, GetF(Info("JohnnyInfo"), "timeAway"))
        ' Niko, the character being played, copies the player's position and armor; the armor is
        ' stored as a Short.
        Assert.Equal(Player().Position, GetF(Info("NikoInfo"), "playerPos"))
        Assert.Equal(30S, GetF(Info("NikoInfo"), "armor"))
    End Sub

End Class
