Public Class SwitchTests

    ''' <summary>Holds the switch key with this mouse movement for 10 frames (the damping brings it below 1).</summary>
    Private Sub Pick(s As V_Style, dx As Single, dy As Single)
        Host.Hold("Z")
        Host.MouseDX = dx : Host.MouseDY = dy
        Frames(s, 10)
    End Sub

    Private Sub Switch(s As V_Style, dx As Single, dy As Single)
        ' The release comes only after Pick's ten frames, so the highlight has settled; the extra
        ' frame is the one on which the release is seen and the switch completes.
        Pick(s, dx, dy)
        Host.Release("Z")
        Host.Frame(s)
    End Sub

    <Fact> Public Sub HoldingFreezesTimeDimsAndTheMouseHighlightsPastTheThreshold()
        Dim s As V_Style = StartScript()
        ' With no mouse movement the selection screen is already up: time stopped, camera controls
        ' off, a full-screen rectangle at alpha 150, and both mp_sel and actual_niko drawn.
        Pick(s, 0, 0)
        Assert.Equal(0F, Game.TimeScale)
        Assert.Contains("SET_GAME_CAMERA_CONTROLS_ACTIVE(0)", Host.Natives)
        Assert.Contains("DRAW_RECT(0.5, 0.5, 1, 1, 0, 0, 0, 150)", Host.Natives)
        Assert.True(Drew("mp_sel") AndAlso Drew("actual_niko"))
        ' Each tuple is dx, dy and the sprite expected. Left, up, right and down reach niko, luis,
        ' johnny and mp, while a 3-pixel nudge right after picking niko still draws niko_sel.
        For Each c In {(-20, 0, "niko_sel"), (3, 0, "niko_sel"), (0, -20, "luis_sel"), (20, 0, "johnny_sel"), (0, 20, "mp_sel")}
            Pick(s, c.Item1, c.Item2)
            Assert.True(Drew(c.Item3), c.ToString())
        Next
    End Sub

    <Fact> Public Sub ReleasingOnACharacterMakesThePlayerHimAndLeavesTheOldOneBehind()
        Dim s As V_Style = StartScript()
        Dim luis As Object = Info("LuisInfo")
        Dim luisPed As Ped = GetF(luis, "fakePed")
        luisPed.Drawable(3) = 4
        SetF(luis, "timeAway", Now)
        SetF(luis, "armor", 20S)
        SetF(luis, "wantedLevel", 1S)
        CType(GetF(luis, "gunAmmo"), Short())(7) = 30
        ' The player's values all differ from Luis's seeded ones, so each assertion shows which
        ' side a value came from.
        Player().Position = New Vector3(5, 5, 0)
        Player().Health = 150
        Player().Weapons(12).Ammo = 100
        Player().Drawable(3) = 2 : Player().Prop(0) = 1
        Game.LocalPlayer.WantedLevel = 2
        ' The controller Back button works as the switch key like Z, and dy -20 picks Luis.
        Host.HoldControl(XboxButton.Back)
        Host.MouseDY = -20
        Frames(s, 10)
        Host.ReleaseControl(XboxButton.Back)
        Host.Frame(s)

        Assert.Equal("luis", Player().Model.Name)
        Assert.Equal(luisPed.Position, Player().Position)
        ' Health is 200 although none was seeded for Luis. Armour 20, slot 7 ammo 30, wanted level
        ' 1 and drawable 4 all come from Luis's info, and slot 12 drops to 0, so Niko's 100 and
        ' wanted level 2 do not carry over.
        Assert.Equal({200, 20, 30, 0, 1, 4}, {Player().Health, Player().Armor, Player().Weapons(7).Ammo, Player().Weapons(12).Ammo, Game.LocalPlayer.WantedLevel, Player().Drawable(3)})
        Assert.True(Not luisPed.Visible AndAlso luisPed.FreezePosition AndAlso Not World.Blips.Any(Function(b) b.Name = "Luis"))
        Dim niko As Ped = GetF(Info("NikoInfo"), "fakePed")
        Assert.Equal("niko", niko.Model.Name)
        Assert.Equal(New Vector3(5, 5, 0), niko.Position)
        Assert.Equal({2, 1}, {niko.Drawable(3), niko.Prop(0)})
        Assert.Equal(niko.Position, CType(GetF(Info("NikoInfo"), "b"), Blip).Position)
        Assert.Equal(1.0F, Game.TimeScale)
        Assert.True(Game.LocalPlayer.CanControlCharacter AndAlso Not Game.isScreenFadedOut)
        ' Of the last four natives, the first three must be camera, HUD and radar restored, in
        ' that order.
        Assert.Equal({"SET_GAME_CAMERA_CONTROLS_ACTIVE(1)", "DISPLAY_HUD(1)", "DISPLAY_RADAR(1)"}, Host.Natives.Skip(Host.Natives.Count - 4).Take(3))
        Dim cam As Camera = GetF(s, "customCam")
        Assert.True(cam.isActive)

        niko.Visible = False
        Frames(s, 30)
        Assert.False(cam.isActive)
        Assert.Equal(0, GetF(s, "fragScreenEffectShade"))
        Assert.True(niko.Visible)
    End Sub

    <Fact> Public Sub BackAndForthGivesEachHisOwnHealthArmourAmmoClothesAndSeat()
        Dim s As V_Style = StartScript()
        SetF(Info("JohnnyInfo"), "timeAway", Now)
        Dim car As Vehicle = World.CreateVehicle(New Model("sultan"), Vector3.Zero)
        Player().Task.WarpIntoVehicle(car, VehicleSeat.Driver)
        Player().Health = 150 : Player().Armor = 50
        Player().Weapons(12).Ammo = 100 : Player().Weapons(12).AmmoInClip = 30 : Player().Weapons(12).Select()
        Player().Drawable(3) = 2 : Player().TextureVar(3) = 1
        Switch(s, 20, 0)
        ' Johnny gets his own seat, health, weapon and clothes, so the switch back can show they
        ' were kept apart.
        Player().Task.WarpIntoVehicle(car, VehicleSeat.RightFront)
        Player().Health = 120
        Player().Weapons(7).Ammo = 50 : Player().Weapons(7).Select()
        Player().Drawable(4) = 3

        Switch(s, -20, 0)
        Assert.Equal("niko", Player().Model.Name)
        Assert.Same(Player(), car.GetPedOnSeat(VehicleSeat.Driver))
        Assert.Same(GetF(Info("JohnnyInfo"), "fakePed"), car.GetPedOnSeat(VehicleSeat.RightFront))
        Assert.Equal({150, 50, 100, 30, 2, 1}, {Player().Health, Player().Armor, Player().Weapons(12).Ammo, Player().Weapons(12).AmmoInClip, Player().Drawable(3), Player().TextureVar(3)})
        Assert.True(Player().Weapons.Current = 12)

        Switch(s, 20, 0)
        Assert.Equal("johnny", Player().Model.Name)
        Assert.Same(Player(), car.GetPedOnSeat(VehicleSeat.RightFront))
        Assert.Same(GetF(Info("NikoInfo"), "fakePed"), car.GetPedOnSeat(VehicleSeat.Driver))
        ' Johnny's armour 0 and empty slot 12 show Niko's 50 armour and 100 rounds did not leak
        ' into him.
        Assert.Equal({120, 0, 50, 0, 3}, {Player().Health, Player().Armor, Player().Weapons(7).Ammo, Player().Weapons(12).Ammo, Player().Drawable(4)})
        Assert.True(Player().Weapons.Current = 7)
    End Sub

    <Fact> Public Sub NothingHighlightedGoesToTheEpisodeCharacterAndTheSameOneChangesNothing()
        Dim s As V_Style = StartScript(2)
        SetF(Info("NikoInfo"), "timeAway", Now)
        Switch(s, -20, 0)
        ' In episode 2 the down pick ends on the "player" model, with Luis's info current and
        ' bIsLuis set.
        Switch(s, 0, 20)
        Assert.Equal("player", Player().Model.Name)
        Assert.Same(Info("LuisInfo"), GetF(s, "actualInfo"))
        Assert.True(GetF(s, "bIsLuis") AndAlso Not GetF(s, "bIsNiko"))
        Dim p As Ped = Player()
        ' Clearing the natives lets Called count only the two switches that follow.
        Host.Natives.Clear()
        ' Both picks lead to the character already current, so the ped stays the same and no model
        ' change is issued.
        Switch(s, 0, 20)
        Switch(s, 0, -20)
        Assert.Same(p, Player())
        Assert.Equal(0, Called("CHANGE_PLAYER_MODEL"))
    End Sub

    <Fact> Public Sub ASwitchThatThrowsSaysSoAndStillGivesBackTimeCameraAndScreen()
        Dim s As V_Style = StartScript()
        ' Luis has no recent timeAway, so his switch reads spawnPoint; set to Nothing, the switch
        ' throws.
        SetF(Info("LuisInfo"), "spawnPoint", Nothing)
        Switch(s, 0, -20)
        Assert.True(Drew("Error :("))
        Assert.Equal(1.0F, Game.TimeScale)
        Assert.True(Game.LocalPlayer.CanControlCharacter AndAlso Not Game.isScreenFadedOut)
        ' The same slot, fourth from last, holds the camera restore as on the successful path.
        Assert.Equal("SET_GAME_CAMERA_CONTROLS_ACTIVE(1)", Host.Natives(Host.Natives.Count - 4))
    End Sub

    <Fact> Public Sub AfterLongAwayHeStartsAtASpawnPointInItsCarChasedOrWalking()
        Dim s As V_Style = StartScript()
        ' With the first spawn entry removed, Luis starts in a moving car: position, heading 270,
        ' speed 10, wanted level at least 2 and bTempCarActions set.
        CType(GetF(Info("LuisInfo"), "spawnPoint"), IList).RemoveAt(0)
        Switch(s, 0, -20)
        Dim v As Vehicle = Player().CurrentVehicle
        Assert.Equal(New Vector3(-340, 200, 0), v.Position)
        Assert.Equal(270.0F, v.Heading)
        Assert.Equal(10.0, v.Speed, 3)
        Assert.True(Game.LocalPlayer.WantedLevel >= 2 AndAlso GetF(s, "bTempCarActions"))

        ' With Johnny's second entry removed, he starts on foot with one go-straight task and
        ' bCancelPlayerTask set.
        CType(GetF(Info("JohnnyInfo"), "spawnPoint"), IList).RemoveAt(1)
        Switch(s, 20, 0)
        Assert.Equal(New Vector3(0, -320, 0), Player().Position)
        Assert.Equal(1, Called("TASK_GO_STRAIGHT_TO_COORD"))
        Assert.True(GetF(s, "bCancelPlayerTask"))
    End Sub

End Class
