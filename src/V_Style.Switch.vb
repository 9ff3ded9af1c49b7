Imports GTA
Imports GTA.Native
Imports System.Drawing

Partial Public Class V_Style
    Inherits Script

    ''' <summary>
    ''' The damped mouse movement picks the highlighted character once it passes 5 on its larger
    ''' axis: left Niko, up Luis, right Johnny, down none (the normal character). Below that the
    ''' highlight stays as it was.
    ''' </summary>
    Private Sub checkMouseMoveForCharSelection()
        ' The larger axis decides. For example, X = -6 and Y = 3 selects Niko. When both axes are
        ' equal, as with (5, 5), the vertical branch runs. A positive Y there leaves all three
        ' flags False.
        If Math.Max(Math.Abs(mouseMoveX), Math.Abs(mouseMoveY)) < 5 Then Return
        If Math.Abs(mouseMoveX) > Math.Abs(mouseMoveY) Then
            bDrawNiko = mouseMoveX < 0
            bDrawJohnny = mouseMoveX > 0
            bDrawLuis = False
        Else
            bDrawNiko = False
            bDrawJohnny = False
            bDrawLuis = mouseMoveY < 0
        End If
    End Sub

    ''' <summary>
    ''' Dims the whole screen for this frame; bHideHud and bHideRadar also turn those off (the
    ''' switch release turns them back on).
    ''' </summary>
    Private Sub drawScreenFillers(ByVal bHideHud As Boolean, ByVal bHideRadar As Boolean)
        ' Uses normalised screen units: the centre is (0.5, 0.5) and the size is 1 x 1, so the
        ' rectangle covers the whole screen. The colour is black at alpha 150 of 255.
        Native.Function.Call("DRAW_RECT", 0.5, 0.5, 1.0, 1.0, 0, 0, 0, 150)
        If bHideHud Then Native.Function.Call("DISPLAY_HUD", 0)
        If bHideRadar Then Native.Function.Call("DISPLAY_RADAR", 0)
    End Sub

    Private Sub changeTimecycle()
        Native.Function.Call("SET_TIMECYCLE_MODIFIER", "char_switch")
    End Sub

    Private Sub clearTimecycle()
        Native.Function.Call("CLEAR_TIMECYCLE_MODIFIER")
    End Sub

    ''' <summary>
    ''' The player becomes the chosen character (or the episode's own one, with NormalChar), and the
    ''' one he was stays behind as a ped where he stood. A character away for over 5 minutes starts
    ''' at one of his spawn points. bNoFade skips the fade out and in.
    ''' </summary>
    Private Sub switchChar(ByVal toNiko As Boolean, ByVal toLuis As Boolean, ByVal toJohnny As Boolean, ByVal toNormal As Boolean, ByVal bNoFade As Boolean)
        Dim T, C As TPlayerInfo
        Dim mModel As Model
        Dim i As Integer
        If toNiko Then
            T = NikoInfo : mModel = Niko
        ElseIf toLuis Then
            T = LuisInfo : mModel = Luis
        ElseIf toJohnny Then
            T = JohnnyInfo : mModel = Johnny
        ElseIf toNormal Then
            ' With NormalChar, the target info follows the episode. TLAD gives Johnny, TBOGT gives
            ' Luis, and any other episode gives Niko.
            T = If(Game.CurrentEpisode = GameEpisode.TLAD, JohnnyInfo, If(Game.CurrentEpisode = GameEpisode.TBOGT, LuisInfo, NikoInfo))
            mModel = NormalChar
        Else
            Return
        End If
        C = actualInfo
        ' The target is the same TPlayerInfo object as the current one. Nothing is saved, faded or
        ' changed.
        If T Is C Then Return

        ' The current character's state is saved before CHANGE_PLAYER_MODEL replaces
        ' Player.Character. Afterwards, his fake ped is rebuilt from these values.
        C.p = Player.Character
        C.playerPos = C.p.Position
        C.heading = C.p.Heading
        C.health = C.p.Health
        C.armor = C.p.Armor
        C.car = C.p.CurrentVehicle
        C.tVehicleSeat = myNatives.getPedSeat(C.p)
        ' Ammo is stored for weapon numbers 0 to 48. If none of them is the current weapon,
        ' current_weapon keeps its old value.
        For i = 0 To 48
            C.gunAmmo(i) = C.p.Weapons(i).Ammo
            C.gunAmmoInClip(i) = C.p.Weapons(i).AmmoInClip
            If C.p.Weapons.Current = CType(i, Weapon) Then C.current_weapon = i
        Next
        C.wantedLevel = myNatives.getWantedLevel()
        C.getClothesInfo()

        ' The target's clothes, position, vehicle and seat are read from his fake ped now. The
        ' steps below clear its tasks and hand it to OH.
        T.p = T.fakePed
        T.getClothesInfo()
        Dim tPos As Vector3 = T.fakePed.Position
        Dim tCar As Vehicle = T.fakePed.CurrentVehicle
        Dim tSeat As VehicleSeat = myNatives.getPedSeat(T.fakePed)

        Player.CanControlCharacter = False
        Native.Function.Call("DISPLAY_HUD", 0)
        Native.Function.Call("DISPLAY_RADAR", 0)
        If Not bNoFade Then Game.FadeScreenOut(300, True)
        ' The Finally block fades the screen back in even if a step inside throws.
        Try
            Native.Function.Call("CHANGE_PLAYER_MODEL", Player, mModel.Hash)

            T.bPauseTasks = True
            T.fakePed.Task.ClearAllImmediately()
            If Exists(T.b) Then T.b.Delete()
            OH.holdPed(T.fakePed)

            Player.Character.Position = tPos
            Player.Character.Heading = T.fakePed.Heading
            Player.Character.Health = T.health
            Player.Character.Armor = T.armor
            For i = 0 To 48
                ' Only weapons the target had ammo for are written. Any other weapon on the new
                ' model is left as it is.
                If T.gunAmmo(i) > 0 Then
                    Player.Character.Weapons(i).Ammo = T.gunAmmo(i)
                    Player.Character.Weapons(i).AmmoInClip = T.gunAmmoInClip(i)
                End If
            Next
            Player.Character.Weapons(T.current_weapon).Select()
            ' The wanted level is cleared first, then set to the target's saved level.
            Native.Function.Call("CLEAR_WANTED_LEVEL", Player)
            myNatives.changeWantedLevel(T.wantedLevel, True)
            ' T.p is pointed at the player's new ped before restoreClothesInfo, so the clothes go
            ' onto the model the player now uses.
            T.p = Player.Character
            T.restoreClothesInfo()

            ' Suppose the target has been away 7 minutes and has 3 spawn points. TRandom.Next(0,
            ' 3) then picks index 0, 1 or 2. With no spawn points, the player is put back into the
            ' fake ped's vehicle instead, if it exists.
            If Now.Subtract(T.timeAway).TotalMinutes > 5 AndAlso T.spawnPoint.Count > 0 Then
                Dim sp As TSpawnPoint = T.spawnPoint(TRandom.Next(0, T.spawnPoint.Count))
                Player.Character.Position = sp.pos
                Player.Character.Heading = sp.heading
                If sp.in_vehicle Then
                    sp.veh = createVehicleAux(pickARandomCarModel(), sp.veh_pos)
                    sp.veh.Heading = sp.veh_heading
                    secureWarpToVehicle(Player.Character, sp.veh, VehicleSeat.Driver, True)
                    sp.veh.Speed = sp.veh_speed
                    bTempCarActions = True
                    timeTempCarActions = Now
                ElseIf sp.walk_to_pavement Then
                    Dim pav As Vector3 = SomeNativeCalls.getPavementPos(sp.pos, 50)
                    Native.Function.Call("TASK_GO_STRAIGHT_TO_COORD", Player.Character, pav.X, pav.Y, pav.Z, 2, -1)
                    bCancelPlayerTask = True
                End If
                If sp.bCopChasing Then myNatives.changeWantedLevel(2, True)
            ElseIf Exists(tCar) Then
                secureWarpToVehicle(Player.Character, tCar, tSeat, True)
            End If

            ' If OH still holds the old fake ped, it is released and reused. Otherwise a new ped
            ' of C.mModel is created at the saved position.
            If OH.peds.Contains(C.fakePed) Then
                OH.releasePed(C.fakePed, True, True)
            Else
                C.fakePed = createPedAux(C.mModel, C.playerPos)
            End If
            C.fakePed.Position = C.playerPos
            C.fakePed.Heading = C.heading
            C.p = C.fakePed
            C.restoreClothesInfo()
            ' The left-behind ped is seated again only if the character had a vehicle and a seat
            ' when the switch started.
            If Exists(C.car) AndAlso C.tVehicleSeat <> VehicleSeat.None Then secureWarpToVehicle(C.fakePed, C.car, C.tVehicleSeat, True)
            attachCharBlip(C)

            ' actualInfo changes only after every step has succeeded. If an earlier step throws,
            ' it still refers to C.
            actualInfo = T
            bIsNiko = isNiko()
            bIsLuis = isLuis()
            bIsJohnny = isJohnny()
        Finally
            If Not bNoFade Then Game.FadeScreenIn(300, False)
        End Try

        ' The white flash: general_tick fades it 10 a frame and turns the camera off below 20.
        If checkCamera(customCam) = False Then customCam = New Camera
        customCam.Direction = myNatives.game_camera().Direction
        customCam.Position = myNatives.game_camera().Position - customCam.Direction * 0.2
        customCam.Activate()
        fragScreenEffectShade = 255
    End Sub

    Private Function checkCamera(ByVal cam As Camera) As Boolean
        Return Exists(cam)
    End Function

End Class
