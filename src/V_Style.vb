' Runs the script's per-tick logic: it keeps retrying the mod load until it succeeds, then reads
' input and lays out the squared-map health, armor and ability bars. It then calls the other tick
' routines in a fixed order and handles passive healing, a screen flash effect and helmet removal.
' It also coordinates the three character records (NikoInfo, LuisInfo, JohnnyInfo) and their fake
' peds: companion driving once per second and player/companion bookkeeping every 200 ms. State
' lives in class fields carried between ticks, such as lastHealth, the timers and the menu flags.
' While the character-switch key is held, the tick freezes game time and returns early; the switch
' itself and the camera and HUD restore happen on the first tick after release.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class V_Style
    Inherits Script

    ''' <summary>
    ''' Called on every script tick, and later steps depend on earlier ones in the same tick:
    ''' lastHealth is read by the bar code before being overwritten at the regen step, and the
    ''' once-per-second block forces the 200 ms block to run on the same tick.
    ''' </summary>
    Private Sub general_tick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' loadMod is attempted on every tick. If it throws, the three records' b objects are
            ' deleted and hospitalPoints is cleared before one retry, and a second failure is
            ' swallowed so the next tick tries again.
            Call loadMod()
        Catch
            Try
                If Exists(NikoInfo.b) Then NikoInfo.b.Delete()
                If Exists(LuisInfo.b) Then LuisInfo.b.Delete()
                If Exists(JohnnyInfo.b) Then JohnnyInfo.b.Delete()
                hospitalPoints.Clear()
                loadMod()
            Catch
            End Try
        End Try
        ' Until loading has set bModLoaded, nothing below runs.
        If bModLoaded = False Then Return

        Dim i, k As Integer
        Dim fT, fT2, fRange As Double
        Dim fTarg As GTA.Vector3
        Dim tPed As GTA.Ped

        ' Cached before the switch-menu code, which can set Player.CanControlCharacter back to
        ' True later in this tick.
        canControlCharacter = Player.CanControlCharacter

        myNatives.tick()

        ' D-pad states are read once here and reused by the task-cancel check near the end of the
        ' tick.
        bMoveForwardDown = Game.isGameKeyPressed(XboxDpad.DPadUp)
        bMoveBackwardDown = Game.isGameKeyPressed(XboxDpad.DPadDown)
        bMoveLeftDown = Game.isGameKeyPressed(XboxDpad.DPadLeft)
        bMoveRightDown = Game.isGameKeyPressed(XboxDpad.DPadRight)

        If bTempCarActions = True Then
            ' The temporary car-action window lasts 15000 ms from timeTempCarActions. Inside it,
            ' holding MoveForward pushes the character along the current vehicle's direction, and
            ' any exception from that push is ignored.
            If Now.Subtract(timeTempCarActions).TotalMilliseconds > 15000 Then
                bTempCarActions = False
            Else
                Try
                    If Game.isGameKeyPressed(GTA.GameKey.MoveForward) Then
                        Player.Character.ApplyForce(Player.Character.CurrentVehicle.Direction * 0.1)
                    End If
                Catch
                End Try
            End If
        End If

        If bSquaredMap = True Then
            ' The three bars sit in a row relative to the radar. Health spans from X - 0.49 width
            ' to X, armor starts at X + 0.01 width and is 0.24 width long, and ability starts at X
            ' + 0.26 width and is 0.235 width long.
            barHeight = 10 * myNatives.getHeightCoef()
            healthBarStartPos = radarPosition.X - radarSize.X * 0.49
            armorBarStartPos = radarPosition.X + radarSize.X * 0.01
            abilityBarStartPos = radarPosition.X + radarSize.X * 0.26

            i = Player.Character.Health
            ' Health is capped at 100 before becoming a 0..1 fraction, so a health of 60 gives
            ' 0.6.
            If i > 100 Then i = 100
            healthBarEndPos = (i / 100)
            ' At 25 or below the bar blinks: alpha drops 6 per tick and wraps to 255 once it
            ' reaches zero or less. Starting from 255 it hits 3 after 42 ticks and wraps on the
            ' 43rd.
            If i <= 25 Then
                healthBarBackColor = Color.FromArgb(255, 90, 9, 5)
                healthBarColor = Color.FromArgb(healthBarAlpha, 209, 69, 64)
                If healthBarAlpha > 0 Then
                    healthBarAlpha = healthBarAlpha - 6
                    If healthBarAlpha <= 0 Then healthBarAlpha = 255
                End If
            Else
                healthBarBackColor = Color.FromArgb(255, 91, 119, 103)
                healthBarColor = Color.FromArgb(255, 131, 169, 122)
                healthBarAlpha = 255
            End If
            fT = healthBarStartPos
            fT2 = radarPosition.X
            fRange = fT2 - fT
            ' The fraction is mapped onto screen X. With radar X 0.2 and width 0.2, the bar starts
            ' at 0.102 with range 0.098, so health 50 ends at 0.151, while the background always
            ' ends at the full range.
            healthBarEndPos = fT + fRange * healthBarEndPos
            healthBarEndPosBackG = fT + fRange * 1
            ' lastHealth still holds the previous tick's value here. A drop of 1 to 99 places the
            ' damage trail end at the new bar end plus the lost fraction, which is where the bar
            ' was before. For example, going from 80 to 70 extends it by 0.1 of the range.
            If lastHealth > i Then
                k = lastHealth - i
                If k > 0 AndAlso k < 100 Then
                    barDamageAmount = healthBarEndPos + fRange * (k / 100)
                    barDamageAlpha = 255
                End If
            End If
            If barDamageAlpha > 0 Then
                ' The trail fades 5 alpha per tick, so a fresh 255 reaches exactly 0 after 51
                ' ticks.
                barDamageAlpha = barDamageAlpha - 5
                If barDamageAlpha < 0 Then
                    barDamageAlpha = 0
                End If
            End If
            i = Player.Character.Armor
            ' Armor uses the same cap-and-map steps as health, over its own 0.24-width range.
            If i > 100 Then i = 100
            armorBarEndPos = (i / 100)
            fT = armorBarStartPos
            fT2 = armorBarStartPos + radarSize.X * 0.24
            fRange = fT2 - fT
            armorBarEndPos = fT + fRange * armorBarEndPos
            armorBarEndPosBackG = fT + fRange * 1

            ' The ability fraction is not clamped here: abilityHeadingAux 90 gives 0.5, and values
            ' above 180 would run past the background.
            abilityBarEndPos = abilityHeadingAux / 180
            fT = abilityBarStartPos
            fT2 = abilityBarStartPos + radarSize.X * 0.235
            fRange = fT2 - fT
            abilityBarEndPos = fT + fRange * abilityBarEndPos
            abilityBarEndPosBackG = fT + fRange * 1
        End If

        ' The fill flag is cleared once more than 50 ms have passed since timeKeepDrawScreenFill,
        ' so it stays on only while that time keeps being renewed.
        If bDrawScreenFill = True AndAlso Now.Subtract(timeKeepDrawScreenFill).TotalMilliseconds > 50 Then bDrawScreenFill = False

        ' Snapshot taken before controlTick and the other tick routines run, and used as the gate
        ' for passive healing below.
        playerHealth = Player.Character.Health

        controlTick()

        If bEnableSounds = True Then
            ' Both sound loops advance by 15 each tick, and only while sounds are enabled.
            soundLoopWSel.loopTick(15)
            soundLoop.loopTick(15)
        End If

        multipleGunsTick()

        ' Each companion's queued task logic runs every tick, before the menus.
        NikoInfo.taskTick()
        LuisInfo.taskTick()
        JohnnyInfo.taskTick()

        mMenu.main_tick()
        mMenuInteraction.main_tick()
        mMenuOptions.main_tick()

        bAiming = Game.isGameKeyPressed(XboxAnalog.ButtonLTrigger)

        If playerHealth >= 0 Then
            ' Passive healing needs the player to be slower than 2, not shooting, not in melee,
            ' and not to have lost health since last tick. Any of these failing restarts the
            ' 3-second stillness timer.
            If Player.Character.Velocity.Length() < 2 AndAlso Player.Character.isShooting = False AndAlso Player.Character.isInMeleeCombat = False AndAlso lastHealth <= Player.Character.Health Then
                If Now.Subtract(timePlayerStopped).TotalSeconds > 3 Then
                    ' After 3 s still and below half of playerMaxHealth, the player gains 1 point
                    ' every 300 ms. With a max of 200, healing from 60 to 100 takes about 12 s.
                    If Player.Character.Health < playerMaxHealth * 0.5 Then
                        If Now.Subtract(timeHealPlayer).TotalMilliseconds > 300 Then
                            timeHealPlayer = Now
                            Player.Character.Health = Player.Character.Health + 1
                        End If
                    End If
                End If
            Else
                timePlayerStopped = Now
            End If
        End If
        ' Updated after healing, so the script's own +1 is never read as damage by the bar trail
        ' or the healing gate on the next tick.
        lastHealth = Player.Character.Health

        weaponWheelTick()

        ''''' Effects
        If fragScreenEffectShade > 0 Then
            fragScreenEffectShade = fragScreenEffectShade - 10
            If fragScreenEffectShade < 20 Then
                If checkCamera(customCam) = True Then customCam.Deactivate()
                fragScreenEffectShade = 0
            Else
                If checkCamera(customCam) = True Then
                    customCam.Direction = myNatives.game_camera().Direction
                    ' While the flash lasts, customCam copies the game camera's direction and sits
                    ' 0.2 behind its position.
                    customCam.Position = myNatives.game_camera().Position - customCam.Direction * 0.2
                End If
                Native.Function.Call("DRAW_RECT", 0.5, 0.5, 1.0, 1.0, 200, 200, 200, fragScreenEffectShade)
            End If
        End If

        MichaelAbilityTick()
        FranklinAbilityTick()
        TrevorAbilityTick()
        jumpTrickTick()
        meleeAttackTick()

        ' Once-per-second block. Pushing timer200ms an hour into the past guarantees the 200 ms
        ' block below also runs on this same tick.
        If Now.Subtract(timer1Second).TotalSeconds > 1 Then
            timer1Second = Now
            timer200ms = Now.Subtract(New TimeSpan(1, 0, 0))

            If Exists(Player.Character.CurrentVehicle) AndAlso Player.Character.isSittingInVehicle Then
                ' if player is on a char's car and other is on the car with a coop car task given, starts the task
                tPed = Nothing
                ' For whichever character the player is, the other two fake peds are checked and
                ' the first one driving the player's vehicle becomes tPed. Luis is checked before
                ' Johnny, and Niko before Johnny.
                If (isNiko()) Then
                    If LuisInfo.fakePed.CurrentVehicle = Player.Character.CurrentVehicle AndAlso LuisInfo.fakePed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = LuisInfo.fakePed Then
                        tPed = LuisInfo.fakePed
                    ElseIf (JohnnyInfo.fakePed.CurrentVehicle = Player.Character.CurrentVehicle) AndAlso JohnnyInfo.fakePed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = JohnnyInfo.fakePed Then
                        tPed = JohnnyInfo.fakePed
                    End If

                    ' If one companion is still getting in while the other sits in the seat
                    ' indexed by the vehicle's PassengerSeats value, the first has its tasks
                    ' cleared and is warped to a free seat. The ElseIf means at most one companion
                    ' is warped per second.
                    If LuisInfo.fakePed.isGettingIntoAVehicle AndAlso Exists(LuisInfo.fakePed.CurrentVehicle) AndAlso LuisInfo.fakePed.CurrentVehicle.GetPedOnSeat(LuisInfo.fakePed.CurrentVehicle.PassengerSeats) = JohnnyInfo.fakePed Then
                        LuisInfo.fakePed.Task.ClearAll()
                        LuisInfo.fakePed.Task.WarpIntoVehicle(LuisInfo.fakePed.CurrentVehicle, LuisInfo.fakePed.CurrentVehicle.GetFreeSeat)
                    ElseIf JohnnyInfo.fakePed.isGettingIntoAVehicle AndAlso Exists(JohnnyInfo.fakePed.CurrentVehicle) AndAlso JohnnyInfo.fakePed.CurrentVehicle.GetPedOnSeat(JohnnyInfo.fakePed.CurrentVehicle.PassengerSeats) = LuisInfo.fakePed Then
                        JohnnyInfo.fakePed.Task.ClearAll()
                        JohnnyInfo.fakePed.Task.WarpIntoVehicle(JohnnyInfo.fakePed.CurrentVehicle, JohnnyInfo.fakePed.CurrentVehicle.GetFreeSeat)
                    End If
                ElseIf (isLuis()) Then
                    If NikoInfo.fakePed.CurrentVehicle = Player.Character.CurrentVehicle AndAlso NikoInfo.fakePed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = NikoInfo.fakePed Then
                        tPed = NikoInfo.fakePed
                    ElseIf (JohnnyInfo.fakePed.CurrentVehicle = Player.Character.CurrentVehicle) AndAlso JohnnyInfo.fakePed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = JohnnyInfo.fakePed Then
                        tPed = JohnnyInfo.fakePed
                    End If

                    If NikoInfo.fakePed.isGettingIntoAVehicle AndAlso Exists(NikoInfo.fakePed.CurrentVehicle) AndAlso NikoInfo.fakePed.CurrentVehicle.GetPedOnSeat(NikoInfo.fakePed.CurrentVehicle.PassengerSeats) = JohnnyInfo.fakePed Then
                        NikoInfo.fakePed.Task.ClearAll()
                        NikoInfo.fakePed.Task.WarpIntoVehicle(NikoInfo.fakePed.CurrentVehicle, NikoInfo.fakePed.CurrentVehicle.GetFreeSeat)
                    ElseIf JohnnyInfo.fakePed.isGettingIntoAVehicle AndAlso Exists(JohnnyInfo.fakePed.CurrentVehicle) AndAlso JohnnyInfo.fakePed.CurrentVehicle.GetPedOnSeat(JohnnyInfo.fakePed.CurrentVehicle.PassengerSeats) = NikoInfo.fakePed Then
                        JohnnyInfo.fakePed.Task.ClearAll()
                        JohnnyInfo.fakePed.Task.WarpIntoVehicle(JohnnyInfo.fakePed.CurrentVehicle, JohnnyInfo.fakePed.CurrentVehicle.GetFreeSeat)
                    End If
                ElseIf (isJohnny()) Then
                    If LuisInfo.fakePed.CurrentVehicle = Player.Character.CurrentVehicle AndAlso LuisInfo.fakePed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = LuisInfo.fakePed Then
                        tPed = LuisInfo.fakePed
                    ElseIf (NikoInfo.fakePed.CurrentVehicle = Player.Character.CurrentVehicle) AndAlso NikoInfo.fakePed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = NikoInfo.fakePed Then
                        tPed = NikoInfo.fakePed
                    End If

                    If LuisInfo.fakePed.isGettingIntoAVehicle AndAlso Exists(LuisInfo.fakePed.CurrentVehicle) AndAlso LuisInfo.fakePed.CurrentVehicle.GetPedOnSeat(LuisInfo.fakePed.CurrentVehicle.PassengerSeats) = NikoInfo.fakePed Then
                        LuisInfo.fakePed.Task.ClearAll()
                        LuisInfo.fakePed.Task.WarpIntoVehicle(LuisInfo.fakePed.CurrentVehicle, LuisInfo.fakePed.CurrentVehicle.GetFreeSeat)
                    ElseIf NikoInfo.fakePed.isGettingIntoAVehicle AndAlso Exists(NikoInfo.fakePed.CurrentVehicle) AndAlso NikoInfo.fakePed.CurrentVehicle.GetPedOnSeat(NikoInfo.fakePed.CurrentVehicle.PassengerSeats) = LuisInfo.fakePed Then
                        NikoInfo.fakePed.Task.ClearAll()
                        NikoInfo.fakePed.Task.WarpIntoVehicle(NikoInfo.fakePed.CurrentVehicle, NikoInfo.fakePed.CurrentVehicle.GetFreeSeat)
                    End If
                End If

                ' With a waypoint set, the driving companion heads to it. The distance is measured
                ' from the player, who shares the car.
                If Exists(tPed) AndAlso Exists(Game.GetWaypoint) Then
                    fT = Game.GetWaypoint.Position.DistanceTo(Player.Character.Position)
                    fTarg = Game.GetWaypoint.Position
                    If tPed.CurrentVehicle.Model.isHelicopter = False Then
                        ' Ground vehicles use cruise speed 45 when the waypoint is more than 100
                        ' away, dropping to 10 for the final approach.
                        If fT > 100 Then
                            Native.Function.Call("TASK_CAR_MISSION_COORS_TARGET", tPed, tPed.CurrentVehicle, fTarg.X, fTarg.Y, fTarg.Z, 4, 45.0, 2, 15.0, 10)
                        Else
                            Native.Function.Call("TASK_CAR_MISSION_COORS_TARGET", tPed, tPed.CurrentVehicle, fTarg.X, fTarg.Y, fTarg.Z, 4, 10.0, 2, 15.0, 10)
                        End If
                    Else
                        Dim tVehicle As Vehicle
                        Dim finalHeight As Short = 0
                        Dim fVec As Vector3
                        Dim fPos As Vector3
                        Dim fPos2 As Vector3
                        Dim fPos3 As Vector3
                        tVehicle = tPed.CurrentVehicle
                        ' Helicopter cruise height is 25 above the highest of three ground samples
                        ' taken 50, 100 and 200 ahead on the flat heading. finalHeight is a Short,
                        ' so heights become whole numbers.
                        finalHeight = tVehicle.Position.ToGround.Z + 25
                        If fT > 20 Then
                            fVec = tVehicle.Direction
                            fVec.Z = 0
                            fPos = World.GetGroundPosition(tVehicle.Position + fVec * 200, GroundType.Closest)
                            fPos2 = World.GetGroundPosition(tVehicle.Position + fVec * 100, GroundType.Closest)
                            fPos3 = World.GetGroundPosition(tVehicle.Position + fVec * 50, GroundType.Closest)

                            If fPos.Z > fPos2.Z Then fPos2 = fPos
                            If fPos2.Z > fPos3.Z Then fPos3.Z = fPos2.Z
                            finalHeight = fPos3.Z + 25
                            ' heliMinZ jumps straight up to any higher target but sinks only 0.1
                            ' per second when terrain drops. For example, samples of 40, 55 and 30
                            ' give a target of 80; with heliMinZ at 90 it becomes 89.9, and the
                            ' ceiling keeps the flight height at 90.
                            If finalHeight > heliMinZ Then
                                heliMinZ = finalHeight
                            ElseIf heliMinZ > finalHeight Then
                                heliMinZ = heliMinZ - 0.1
                            End If
                            finalHeight = Math.Ceiling(heliMinZ)
                            Native.Function.Call("TASK_HELI_MISSION", tPed, tVehicle, 0, 0, fTarg.X, fTarg.Y, fTarg.Z, 4, 80.0, 10, -1, -1, CInt(finalHeight))
                        Else
                            ' Within 20 of the waypoint, a helicopter more than 7 above it is
                            ' pushed down. If it is also more than 5 away horizontally, it gets a
                            ' small level push toward the target and the pilot is told to land
                            ' there.
                            If (tVehicle.Position.Z - fTarg.Z > 7) Then
                                tVehicle.ApplyForce(Vector3.WorldDown * 0.05)
                                If tVehicle.Position.DistanceTo2D(fTarg) > 5 Then
                                    fPos = fTarg
                                    fPos2 = tVehicle.Position
                                    fPos.Z = 0
                                    fPos2.Z = 0
                                    tPed.CurrentVehicle.ApplyForce(Vector3.Normalize(fPos - fPos2) * 0.01)
                                    tPed.Task.LandHelicopter(tVehicle, fTarg)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Outside the base GTAIV episode, sitting in a helicopter or plane marks the flag and
            ' guarantees at least one parachute.
            If Game.CurrentEpisode <> GameEpisode.GTAIV AndAlso Exists(Player.Character.CurrentVehicle) Then
                If Player.Character.CurrentVehicle.Model.isHelicopter OrElse Player.Character.CurrentVehicle.Model.isPlane Then
                    playerWasInHeliPlane = True
                    If Player.Character.Weapons(Weapon.Parachute).Ammo <= 0 Then
                        Player.Character.Weapons(Weapon.Parachute).Ammo = 1
                    End If
                End If
            End If
            ' Once the player is out of the vehicle and more than 20 above the ground below, the
            ' parachute is selected a single time and the flag is cleared.
            If playerWasInHeliPlane = True AndAlso Exists(Player.Character.CurrentVehicle) = False AndAlso Player.Character.Position.DistanceTo(Player.Character.Position.ToGround) > 20 Then
                playerWasInHeliPlane = False
                If Player.Character.Weapons(Weapon.Parachute).Ammo > 0 Then
                    Player.Character.Weapons(Weapon.Parachute).Select()
                End If
            End If
        End If

        deathTick()

        ' Runs every 200 ms, and also whenever the once-per-second block has just reset
        ' timer200ms.
        If Now.Subtract(timer200ms).TotalMilliseconds > 200 Then
            timer200ms = Now
            playerWithParachute = Player.Character.Weapons(Weapon.Parachute).Ammo > 0
            If Player.Character.isShooting Then timeSinceLastShot = Now

            victimsTick()

            ' Reapplied on every pass so the player never drops weapons on death.
            Native.Function.Call("SET_CHAR_DROPS_WEAPONS_WHEN_DEAD", Player.Character, False)

            arrestTick()

            tPed = Nothing
            ' For each character that is not the player, its fake ped is kept visible and timeAway
            ' is refreshed while it is within 100 of the player. For the character the player is,
            ' the record takes the player's position, car, health and armor, and the other two
            ' records store their fake peds' cars and seats. If none of isNiko, isLuis or isJohnny
            ' is true, all three fake peds are shown.
            If isNiko() = False Then
                tPed = NikoInfo.fakePed
                If NikoInfo.fakePed.Position.DistanceTo(Player.Character.Position) < 100 Then NikoInfo.timeAway = Now
                NikoInfo.fakePed.Visible = True
            Else
                NikoInfo.timeAway = Now
                NikoInfo.playerPos = Player.Character.Position
                NikoInfo.car = Player.Character.CurrentVehicle
                NikoInfo.health = Player.Character.Health
                NikoInfo.armor = Player.Character.Armor

                LuisInfo.car = LuisInfo.fakePed.CurrentVehicle
                LuisInfo.tVehicleSeat = myNatives.getPedSeat(LuisInfo.fakePed)
                JohnnyInfo.car = JohnnyInfo.fakePed.CurrentVehicle
                JohnnyInfo.tVehicleSeat = myNatives.getPedSeat(JohnnyInfo.fakePed)
            End If

            If isLuis() = False Then
                tPed = LuisInfo.fakePed
                If LuisInfo.fakePed.Position.DistanceTo(Player.Character.Position) < 100 Then LuisInfo.timeAway = Now
                LuisInfo.fakePed.Visible = True
            Else
                LuisInfo.timeAway = Now
                LuisInfo.playerPos = Player.Character.Position
                LuisInfo.car = Player.Character.CurrentVehicle
                LuisInfo.health = Player.Character.Health
                LuisInfo.armor = Player.Character.Armor

                NikoInfo.car = NikoInfo.fakePed.CurrentVehicle
                NikoInfo.tVehicleSeat = myNatives.getPedSeat(NikoInfo.fakePed)
                JohnnyInfo.car = JohnnyInfo.fakePed.CurrentVehicle
                JohnnyInfo.tVehicleSeat = myNatives.getPedSeat(JohnnyInfo.fakePed)
            End If

            If isJohnny() = False Then
                tPed = JohnnyInfo.fakePed
                If JohnnyInfo.fakePed.Position.DistanceTo(Player.Character.Position) < 100 Then JohnnyInfo.timeAway = Now
                JohnnyInfo.fakePed.Visible = True
            Else
                JohnnyInfo.timeAway = Now
                JohnnyInfo.playerPos = Player.Character.Position
                JohnnyInfo.car = Player.Character.CurrentVehicle
                JohnnyInfo.health = Player.Character.Health
                JohnnyInfo.armor = Player.Character.Armor

                LuisInfo.car = LuisInfo.fakePed.CurrentVehicle
                LuisInfo.tVehicleSeat = myNatives.getPedSeat(LuisInfo.fakePed)
                NikoInfo.car = NikoInfo.fakePed.CurrentVehicle
                NikoInfo.tVehicleSeat = myNatives.getPedSeat(NikoInfo.fakePed)
            End If
        End If

        ' bAvoidHelmet is set on every tick the player has no vehicle. The first tick on a bike
        ' after being on foot therefore starts a 2000 ms countdown.
        If bAvoidHelmet Then
            If Exists(Player.Character.CurrentVehicle) Then
                If Player.Character.CurrentVehicle.Model.isBike Then
                    bAvoidHelmet = False
                    timeAvoidHelmet = 2000
                End If
            End If
        End If
        If timeAvoidHelmet > 0 Then
            ' The countdown drops by the script Interval each tick and removes the helmet on every
            ' tick it runs. With a 50 ms Interval, that is 40 calls.
            timeAvoidHelmet = timeAvoidHelmet - Interval
            Native.Function.Call("REMOVE_PLAYER_HELMET", Player, True)
        End If

        bAvoidHelmet = Exists(Player.Character.CurrentVehicle) = False
        ' The timestamp is refreshed while seated or with no vehicle. It therefore only ages while
        ' the player has a CurrentVehicle without being seated, which is the boarding phase.
        If Player.Character.isSittingInVehicle OrElse Exists(Player.Character.CurrentVehicle) = False Then
            timeSinceInVeh = Now
        End If

        ' If boarding lasts over 5 s and a companion is driving, the player is redirected, once
        ' per boarding, to the right front, left rear or right rear seat. If none is free, other
        ' occupants within 7 are told to leave. The flag re-arms whenever the condition is false.
        If Exists(Player.Character.CurrentVehicle) AndAlso Player.Character.isSittingInVehicle = False AndAlso Now.Subtract(timeSinceInVeh).TotalMilliseconds > 5000 Then
            If bCancelPlayerCarEntrance = True Then
                bCancelPlayerCarEntrance = False
                If Player.Character.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = NikoInfo.fakePed OrElse Player.Character.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = LuisInfo.fakePed OrElse Player.Character.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = JohnnyInfo.fakePed Then
                    Dim tVehicle As Vehicle
                    Dim timeWaitStart As Date

                    tVehicle = Player.Character.CurrentVehicle
                    Player.Character.Task.ClearAllImmediately()
                    If tVehicle.isSeatFree(VehicleSeat.RightFront) Then
                        Player.Character.Task.EnterVehicle(tVehicle, VehicleSeat.RightFront)
                    ElseIf tVehicle.isSeatFree(VehicleSeat.LeftRear) Then
                        Player.Character.Task.EnterVehicle(tVehicle, VehicleSeat.LeftRear)
                    ElseIf tVehicle.isSeatFree(VehicleSeat.RightRear) Then
                        Player.Character.Task.EnterVehicle(tVehicle, VehicleSeat.RightRear)
                    Else
                        Dim tmpPed As Ped
                        Dim tmpPeds As Ped()
                        tmpPeds = World.GetPeds(tVehicle.Position, 7)
                        For Each tmpPed In tmpPeds
                            Try
                                If Exists(tmpPed) AndAlso tmpPed.CurrentVehicle = tVehicle AndAlso tmpPed <> NikoInfo.fakePed AndAlso tmpPed <> LuisInfo.fakePed AndAlso tmpPed <> JohnnyInfo.fakePed Then
                                    tmpPed.Task.LeaveVehicle()
                                End If
                            Catch
                            End Try
                        Next
                    End If

                    ' This loop blocks the tick in 100 ms waits until the player is seated. After
                    ' 3 s it warps the player into any passenger seat, but only once their speed
                    ' is below 2.
                    timeWaitStart = Now
                    While Player.Character.isSittingInVehicle = False
                        Wait(100)
                        If Now.Subtract(timeWaitStart).TotalMilliseconds > 3000 Then
                            If Player.Character.Velocity.Length() < 2 Then
                                Player.Character.Task.WarpIntoVehicle(tVehicle, VehicleSeat.AnyPassenger)
                                Exit While
                            End If
                        End If
                    End While
                End If
            End If
        Else
            bCancelPlayerCarEntrance = True
        End If

        If bCancelPlayerTask = True Then
            ' Any movement, crouch, attack, sprint, aim or jump input clears the player's tasks
            ' once and drops the flag.
            If bMoveForwardDown OrElse bMoveBackwardDown OrElse bMoveLeftDown OrElse bMoveRightDown OrElse Game.isGameKeyPressed(GTA.GameKey.Crouch) OrElse Game.isGameKeyPressed(GTA.GameKey.Attack) OrElse Game.isGameKeyPressed(GTA.GameKey.Sprint) OrElse Game.isGameKeyPressed(GTA.GameKey.Aim) OrElse Game.isGameKeyPressed(GTA.GameKey.Jump) Then
                bCancelPlayerTask = False
                Player.Character.Task.ClearAll()
            End If
        End If

        If bScreenFill = True Then
            Call drawScreenFillers(False, False)
        End If
        If bEnableSwitchSystem = True AndAlso bShowWeaponsWheel = False Then
            ' While the switch key or controller button is held and health is not negative, game
            ' time and camera control are frozen and the character selection is drawn. The Return
            ' skips the rest of the tick, including the timecycle reset.
            If Game.isKeyPressed(hkShowMenu) OrElse myControl.isButtonDown(xHKShowCharSelection, 0) Then
                If Player.Character.Health >= 0 Then
                    bResetTimecycleMod = True

                    Native.Function.Call("SET_GAME_CAMERA_CONTROLS_ACTIVE", 0)
                    Call drawScreenFillers(False, False)
                    bWasMenuON = True

                    Game.TimeScale = 0

                    bDrawChars = True

                    If Now.Subtract(timeWaitCheckMouseMove).TotalMilliseconds > 200 Then
                        ' Mouse movement is added only once 200 ms have passed since
                        ' timeWaitCheckMouseMove. Each tick it is damped by 0.7 while its size is
                        ' at least 1, so 10 becomes 7, then 4.9, then 3.43.
                        mouseMoveX = mouseMoveX + SomeNativeCalls.getMouseMovementPixel().X
                        mouseMoveY = mouseMoveY + SomeNativeCalls.getMouseMovementPixel().Y
                    End If
                    If Math.Abs(mouseMoveX) >= 1 Then mouseMoveX = mouseMoveX * 0.7
                    If Math.Abs(mouseMoveY) >= 1 Then mouseMoveY = mouseMoveY * 0.7
                    Call checkMouseMoveForCharSelection()

                    Return
                End If
            End If
        End If

        ' This runs on the first tick after release and restores the timecycle and time scale
        ' before switching.
        If bWasMenuON = True Then
            Call changeTimecycle()
            bWasMenuON = False
            Game.TimeScale = 1

            bDrawChars = False

            Dim tNiko, tLuis, tJohnny, tNormal As Boolean
            ' In the base GTAIV episode, NormalChar counts as Niko, and likewise TBOGT for Luis
            ' and TLAD for Johnny. A target therefore needs its draw flag set and must not already
            ' be the player's model. tNormal is chosen only when no draw flag is set.
            tNiko = (bDrawNiko = True) AndAlso (Player.Model.Hash <> Niko.Hash) AndAlso ((Game.CurrentEpisode <> GameEpisode.GTAIV) OrElse Player.Model.Hash <> NormalChar.Hash)
            tLuis = (bDrawLuis = True) AndAlso (Player.Model.Hash <> Luis.Hash) AndAlso ((Game.CurrentEpisode <> GameEpisode.TBOGT) OrElse Player.Model.Hash <> NormalChar.Hash)
            tJohnny = (bDrawJohnny = True) AndAlso (Player.Model.Hash <> Johnny.Hash) AndAlso ((Game.CurrentEpisode <> GameEpisode.TLAD) OrElse Player.Model.Hash <> NormalChar.Hash)
            tNormal = (bDrawNiko = False AndAlso bDrawLuis = False AndAlso bDrawJohnny = False)

            bHideAbilityBar = True
            Native.Function.Call("SET_GAME_CAMERA_CONTROLS_ACTIVE", 1)

            Try
                ' A failed switch only shows a 3-second message, and the control, camera, HUD and
                ' radar restore below still runs.
                switchChar(tNiko, tLuis, tJohnny, tNormal, False)
            Catch
                msg("Error :(", 3000)
            End Try

            Player.CanControlCharacter = True

            Game.TimeScale = 1
            bHideAbilityBar = False
            Native.Function.Call("SET_GAME_CAMERA_CONTROLS_ACTIVE", 1)
            Native.Function.Call("DISPLAY_HUD", 1)
            Native.Function.Call("DISPLAY_RADAR", 1)
        End If

        ' Set on each held tick, so clearTimecycle runs on the release tick after the switch, and
        ' it skips while the menu is held.
        If bResetTimecycleMod = True Then
            bResetTimecycleMod = False
            Call clearTimecycle()
        End If
    End Sub

End Class
