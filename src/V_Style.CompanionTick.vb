' Runs one companion ped per call: TPlayerInfo holds that companion's state, and taskTick either
' follows a target ped on foot or by car, or drives a ride vehicle toward a ped or the map
' waypoint. Control passes through early exits in a fixed order: a dead companion, paused or idle
' tasks, a ped already boarding, then a companion seated beside its followed ped. Route and
' vehicle orders are reissued at most once per second through timeReloadTask, while the helicopter
' landing assist runs on every call. FinalDestinationPos, bLanding, heliMinZ, bResetGroup and
' tmpCar carry over between calls, so each call depends on what earlier calls left.
Imports GTA

Partial Public Class V_Style
    Inherits Script

    Partial Private Class TPlayerInfo
        Public charName As String = ""
        ''' <summary>
        ''' Ten slots, indices 0 to 9; the constructor fills indices 0 through 8 with integer native
        ''' pointers.
        ''' </summary>
        Public prop(9) As Native.Pointer
        Public bOnStreet As Boolean = False
        ''' <summary>
        ''' VB array bounds are inclusive, so each of these arrays holds 49 entries, indices 0 to
        ''' 48.
        ''' </summary>
        Public gunAmmo(48) As Short, gunAmmoInClip(48) As Short
        Public wantedLevel As Short = 0
        Public bIdleTask As Boolean = False
        Public spawnPoint As New List(Of TSpawnPoint)
        Public bDefaultSpawnPoint As Boolean = False

        Public Sub New()
            For i As Short = 0 To 8
                prop(i) = New Native.Pointer(GetType(Integer))
            Next
        End Sub


        ''' <summary>
        ''' Each companion keeps its own last target. A new RunTo is issued only when the target is
        ''' more than 5 units from that point.
        ''' </summary>
        Public Sub taskPedRunTo(ByVal p As Ped, ByVal pos As Vector3)
            ' Example: with a last target of (0,0,0), a new target of (3,4,0) is exactly 5 away
            ' and is not reissued, while (6,0,0) is reissued and becomes the stored target.
            If (pos.DistanceTo(runToLastPos) > 5.0F) Then
                p.Task.RunTo(pos, False)
                runToLastPos = pos
            End If
        End Sub

        ''' <summary>
        ''' Smoothed minimum flight height for the helicopter branch. It rises at once when terrain
        ''' ahead needs more height, but sinks by only 0.1 per update, so the craft descends slowly
        ''' after passing high ground.
        ''' </summary>
        Private heliMinZ As Double = 0.0
        ''' <summary>
        ''' Set when the companion is taken out of playerGroup to board the followed ped's vehicle.
        ''' The seated branch reads it once, then re-adds the ped and restores the formation.
        ''' </summary>
        Private bResetGroup As Boolean = False


        Public bFindHeli As Boolean = False
        Public bFindCar As Boolean = False
        Public bFindBike As Boolean = False

        ''' <summary>
        ''' When true, taskTick stops right after the death check, so no task is reissued.
        ''' </summary>
        Public bPauseTasks As Boolean = False
        ''' <summary>
        ''' Set when a helicopter landing starts. While it is set, the once-per-second branch issues
        ''' no more flight missions, and the landing assist near the end of taskTick runs on every
        ''' call until the craft is close and low.
        ''' </summary>
        Private bLanding As Boolean = False

        Sub taskTick()
            Try
                If Me.fakePed Is Nothing Then Exit Sub
                ' A dead companion drops both tasks and their target peds, so later calls stop at
                ' the next check until a task is set again.
                If Me.fakePed.Health <= 0 Then
                    Me.bTaskFollow = False
                    Me.bRideTask = False
                    Me.carRide = Nothing
                    Me.pedTaskFollow = Nothing
                    Me.pedTaskRide = Nothing
                    Exit Sub
                End If
                If bPauseTasks OrElse ((Not bTaskFollow) AndAlso (Not bRideTask)) Then Exit Sub
                ' Returning here means none of the orders below can replace the enter-vehicle task
                ' while it is in progress.
                If fakePed.isGettingIntoAVehicle Then Exit Sub
                If (Not Me.b Is Nothing) Then
                    ' Flashing is switched on during the first 10 seconds after timeResetBlipFlash
                    ' and switched off on every later call.
                    If Now.Subtract(Me.timeResetBlipFlash).TotalSeconds < 10 Then
                        If (Now.Subtract(Me.timeResetBlipFlash).Seconds <= 12) Then
                            Native.Function.Call("FLASH_BLIP", b, True)
                        End If
                    Else
                        Native.Function.Call("FLASH_BLIP", b, False)
                    End If
                End If
                ' Measured against the destination kept from the previous update, because
                ' FinalDestinationPos is only refreshed further down, inside the once-per-second
                ' block.
                Dim finalDestDist As Double = Me.fakePed.Position.DistanceTo2D(Me.FinalDestinationPos)
                ' If all six listed weapons are empty, the ped gets 300 Uzi rounds and selects the
                ' Uzi, so it has a firearm again.
                If Me.fakePed.Weapons.Glock.Ammo = 0 AndAlso Me.fakePed.Weapons.DesertEagle.Ammo = 0 _
                AndAlso Me.fakePed.Weapons.Uzi.Ammo = 0 AndAlso Me.fakePed.Weapons.MP5.Ammo = 0 _
                AndAlso Me.fakePed.Weapons.AssaultRifle_M4.Ammo = 0 AndAlso Me.fakePed.Weapons.AssaultRifle_AK47.Ammo = 0 Then
                    Me.fakePed.Weapons.Uzi.Ammo = 300
                    Me.fakePed.Weapons.Uzi.Select()
                End If
                If Me.fakePed.isRagdoll Then
                    Me.fakePed.PreventRagdoll = True
                End If
                If Me.bTaskFollow AndAlso Not Me.pedTaskFollow Is Nothing Then
                    ' Vehicle handling only starts when the followed ped is seated in a vehicle
                    ' within 25 units; otherwise control falls through to the general follow
                    ' logic.
                    If (Me.fakePed.Position.DistanceTo(Me.pedTaskFollow.Position) < 25.0F) AndAlso (Not Me.pedTaskFollow.CurrentVehicle Is Nothing) AndAlso Me.pedTaskFollow.isSittingInVehicle Then

                        If Me.fakePed.CurrentVehicle <> Me.pedTaskFollow.CurrentVehicle Then
                            bResetGroup = True
                            Try
                                ' The ped leaves playerGroup and is made neutral while it boards;
                                ' bResetGroup marks that membership must be restored. Errors from
                                ' the group calls are ignored.
                                playerGroup.RemoveMember(Me.fakePed)
                                Me.fakePed.ChangeRelationship(RelationshipGroup.Player, Relationship.Neutral)
                            Catch
                            End Try
                            Me.fakePed.Task.ClearAll()
                            ' Seats are tried in order: driver, then right front. If neither is
                            ' free, the ped is sent to the right rear seat without checking it.
                            If Me.pedTaskFollow.CurrentVehicle.isSeatFree(VehicleSeat.Driver) Then
                                Me.fakePed.Task.EnterVehicle(Me.pedTaskFollow.CurrentVehicle, VehicleSeat.Driver)
                            ElseIf Me.pedTaskFollow.CurrentVehicle.isSeatFree(VehicleSeat.RightFront) Then
                                Me.fakePed.Task.EnterVehicle(Me.pedTaskFollow.CurrentVehicle, VehicleSeat.RightFront)
                            Else

                                Me.fakePed.Task.EnterVehicle(Me.pedTaskFollow.CurrentVehicle, VehicleSeat.RightRear)
                            End If
                            Me.fakePed.Task.AlwaysKeepTask = True
                            Me.fakePed.WillUseCarsInCombat = True
                            ' Returning here keeps the once-per-second orders below from
                            ' overriding the boarding task on this call.
                            Exit Sub
                        Else
                            If Me.fakePed.isSittingInVehicle Then
                                If Me.bResetGroup Then
                                    Me.bResetGroup = False
                                    Try
                                        ' If playerGroup is missing, or checking it throws, a new
                                        ' group led by the local player replaces it.
                                        If playerGroup Is Nothing Then
                                            playerGroup = New Group(Game.LocalPlayer)
                                        End If
                                    Catch
                                        playerGroup = New Group(Game.LocalPlayer)
                                    End Try
                                    Try

                                        ' The ped is removed and then added again so its
                                        ' membership is rebuilt from scratch; if removal throws, a
                                        ' new group replaces the old one.
                                        playerGroup.RemoveMember(Me.fakePed)
                                    Catch
                                        playerGroup = New Group(Game.LocalPlayer)
                                    End Try
                                    Native.Function.Call("SET_GROUP_SEPARATION_RANGE", playerGroup, 200.0)
                                    Try

                                        playerGroup.AddMember(Me.fakePed, True)
                                    Catch
                                    End Try
                                    Me.fakePed.ChangeRelationship(GTA.RelationshipGroup.Player, GTA.Relationship.Respect)
                                    Native.Function.Call("SET_GROUP_FORMATION", playerGroup, 1)
                                    playerGroup.FormationSpacing = 2.0F
                                End If
                                Try
                                    ' Only one branch runs per call: the cop scan runs when 10
                                    ' seconds have passed, and target tracking runs on calls in
                                    ' between.
                                    If Now.Subtract(Me.timeReloadTaskPrimary).TotalSeconds > 10 Then
                                        Me.timeReloadTaskPrimary = Now
                                        Dim bCheck As Boolean = True
                                        If myNatives.getWantedLevel > 0 Then
                                            For Each p As Ped In World.GetPeds(Me.pedTaskFollow.Position, 50.0F)
                                                ' Targets the first live cop within 50 units of the
                                                ' followed ped, skipping the player and the
                                                ' companion itself. This happens only while the
                                                ' wanted level is above zero.
                                                If ((Not p Is Nothing) AndAlso (p.PedType = PedType.Cop) AndAlso _
                                                (p <> Game.LocalPlayer.Character) AndAlso (p <> Me.fakePed) AndAlso (p.Health > 0)) Then
                                                    Me.fakePed.Task.ShootAt(p, ShootMode.GoToLocationAndShoot, 2000)
                                                    bCheck = False
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    ElseIf Me.tmpTargetPed Is Nothing Then

                                        ' Picks the ped the player is aiming at. Example: a ped 30
                                        ' units from the camera is compared with the point 30
                                        ' units along the camera direction, and it counts if it
                                        ' lies within 5 units of that point.
                                        If Game.LocalPlayer.Character.isShooting Then
                                            For Each p As Ped In World.GetPeds(Game.LocalPlayer.Character.Position, 50.0F)
                                                ' The player, this companion, the three other
                                                ' companions' peds and anyone sharing this
                                                ' companion's vehicle are never chosen.
                                                If ((Not p Is Nothing) AndAlso (p <> Game.LocalPlayer.Character) AndAlso (p <> Me.fakePed) AndAlso (p.Health > 0) AndAlso (p <> NikoInfo.fakePed) AndAlso (p <> LuisInfo.fakePed) AndAlso (p <> JohnnyInfo.fakePed) AndAlso (p.CurrentVehicle <> Me.fakePed.CurrentVehicle)) Then
                                                    Dim dist As Double = p.Position.DistanceTo(Game.CurrentCamera.Position)
                                                    Dim fakePedPos As Vector3 = Game.CurrentCamera.Position + (Game.CurrentCamera.Direction * dist)
                                                    If p.Position.DistanceTo(fakePedPos) < 5.0F Then
                                                        Me.fakePed.Task.ShootAt(p, ShootMode.GoToLocationAndShoot, 2000)
                                                        Me.tmpTargetPed = p
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    ElseIf Not Me.tmpTargetPed Is Nothing Then
                                        ' A dead target is cleared, so the aim scan can pick a new
                                        ' one on a later call.
                                        If (Me.tmpTargetPed.Health) <= 0 Then Me.tmpTargetPed = Nothing
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            ' A companion seated with its followed ped ends the call here, so the
                            ' general follow logic below never moves it.
                            Exit Sub
                        End If
                    End If
                End If
                ' Outside the shared-vehicle case, the ped may drop its current task again.
                Me.fakePed.Task.AlwaysKeepTask = False
                If Me.bRideTask Then
                    Try
                        ' While riding, a drivable ride car that the ped is not in gets the ped
                        ' warped into its driver seat, followed by a one-second wait task. Errors
                        ' are swallowed.
                        If Not Me.carRide Is Nothing AndAlso Native.Function.Call(Of Boolean)("is_veh_driveable", Me.carRide) Then
                            If Me.fakePed.CurrentVehicle <> Me.carRide Then
                                fakePed.Task.ClearAllImmediately()
                                secureWarpToVehicle(Me.fakePed, carRide, VehicleSeat.Driver, False)
                                Me.fakePed.Task.Wait(1000)
                            End If
                        End If
                    Catch
                    End Try
                End If
                ' Everything in this block runs at most once per 1000 ms.
                If Now.Subtract(Me.timeReloadTask).TotalMilliseconds > 1000 Then
                    Me.timeReloadTask = Now

                    If Me.bRideTask AndAlso Not Me.pedTaskRide Is Nothing Then
                        ' The destination is 2 units from the target, on the side facing the
                        ' companion. Example: target at (0,0,0) and companion at (10,0,0) give
                        ' (2,0,0). When both tasks are set, the follow assignment below wins
                        ' because it runs later.
                        Me.FinalDestinationPos = Me.pedTaskRide.Position + (Vector3.Normalize(Me.fakePed.Position - Me.pedTaskRide.Position) * 2)
                    End If
                    If Me.bTaskFollow AndAlso Not Me.pedTaskFollow Is Nothing Then
                        Me.FinalDestinationPos = Me.pedTaskFollow.Position + (Vector3.Normalize(Me.fakePed.Position - Me.pedTaskFollow.Position) * 2)
                    End If
                    If Me.bTaskFollow Then
                        ' Far case, 50 units or more: a ped on foot gets a car, and a ped already
                        ' in a vehicle is sent on a car mission toward the destination.
                        If finalDestDist >= 50.0 Then
                            If Me.fakePed.CurrentVehicle Is Nothing Then
                                Dim destCarPos As New Vector3
                                ' The loop only pauses 100 ms at the first vehicle that is not the
                                ' player's. destCarPos keeps its zero starting value.
                                For Each v As Vehicle In World.GetVehicles(Me.fakePed.Position, 50.0F)
                                    If ((Not v Is Nothing) AndAlso (v <> Game.LocalPlayer.Character.CurrentVehicle)) Then
                                        Game.WaitInCurrentScript(100)
                                        Exit For
                                    End If
                                Next
                                If Me.fakePed.CurrentVehicle Is Nothing Then
                                    ' destCarPos is still the origin here, so unless the companion
                                    ' is within 50 units of it, the spawn point becomes a point
                                    ' from Around(10.0F) near the companion.
                                    If ((destCarPos.DistanceTo(Me.fakePed.Position)) > 50.0) Then
                                        destCarPos = Me.fakePed.Position.Around(10.0F)
                                    End If
                                    ' tmpCar is created only once and reused for later warps.
                                    If Me.tmpCar Is Nothing Then
                                        Me.tmpCar = createVehicleAux(pickARandomCarModel, destCarPos)
                                    End If
                                    Game.WaitInCurrentScript(100)
                                    If Not Me.tmpCar Is Nothing Then
                                        secureWarpToVehicle(Me.fakePed, tmpCar, VehicleSeat.Driver, False)
                                    End If
                                End If
                            Else
                                Native.Function.Call("TASK_CAR_MISSION_COORS_TARGET", Me.fakePed, Me.fakePed.CurrentVehicle, Me.FinalDestinationPos.X, Me.FinalDestinationPos.Y, Me.FinalDestinationPos.Z, 4, 45.0, 2, 15.0, 10)
                            End If

                        ElseIf (finalDestDist < 20.0) Then
                            If finalDestDist > 5.0 Then
                                If Not Me.fakePed.CurrentVehicle Is Nothing AndAlso Me.fakePed.CurrentVehicle.Speed < 2.0F Then
                                    Me.fakePed.Task.LeaveVehicle()
                                End If
                                If Not Me.pedTaskFollow.CurrentVehicle Is Nothing AndAlso Me.pedTaskFollow.isSittingInVehicle Then
                                    If Me.pedTaskFollow.CurrentVehicle.isSeatFree(VehicleSeat.Driver) Then
                                        Me.fakePed.Task.EnterVehicle(Me.pedTaskFollow.CurrentVehicle, VehicleSeat.Driver)
                                    Else
                                        ' When the driver seat is taken, the seat comes from
                                        ' GetFreeSeat().
                                        Me.fakePed.Task.EnterVehicle(Me.pedTaskFollow.CurrentVehicle, Me.pedTaskFollow.CurrentVehicle.GetFreeSeat())
                                    End If
                                Else
                                    ' Goes through taskPedRunTo, so the run order is only renewed
                                    ' when the destination moves more than 5 units.
                                    taskPedRunTo(Me.fakePed, Me.FinalDestinationPos)
                                End If
                            End If
                        Else
                            ' Middle band, from 20 up to 50 units: only a companion already in a
                            ' vehicle is given a car mission. A ped on foot gets no order.
                            If Not Me.fakePed.CurrentVehicle Is Nothing Then
                                Native.Function.Call("TASK_CAR_MISSION_COORS_TARGET", Me.fakePed, Me.fakePed.CurrentVehicle, Me.FinalDestinationPos.X, Me.FinalDestinationPos.Y, Me.FinalDestinationPos.Z, 4, 15.0, 2, 20.0, 10)
                            End If
                        End If
                    End If

                    If Me.bRideTask Then
                        If Not Me.fakePed.CurrentVehicle Is Nothing AndAlso Me.fakePed.CurrentVehicle = Me.carRide Then
                            ' When the companion drives the ride car with the ride ped seated
                            ' inside, the map waypoint becomes the destination. With no waypoint
                            ' and a wanted level above zero, the companion cruises instead and the
                            ' call ends.
                            If Me.fakePed.CurrentVehicle = Me.pedTaskRide.CurrentVehicle AndAlso Me.pedTaskRide.isSittingInVehicle AndAlso Me.fakePed.isSittingInVehicle Then
                                If (Not GTA.Game.GetWaypoint Is Nothing) Then
                                    Me.FinalDestinationPos = Game.GetWaypoint.Position
                                ElseIf myNatives.getWantedLevel > 0 Then
                                    fakePed.Task.CruiseWithVehicle(fakePed.CurrentVehicle, 80.0F, False)
                                    Exit Sub
                                End If
                            Else
                                ' If the ride ped is not aboard, the companion drives to a point 5
                                ' units from that ped, on its own side.
                                Me.FinalDestinationPos = Me.pedTaskRide.Position + (Vector3.Normalize(Me.fakePed.Position - Me.pedTaskRide.Position) * 5)
                            End If
                        End If

                        If Not Me.carRide Is Nothing Then
                            ' An undrivable ride car ends the ride: the ped leaves it and switches
                            ' to following the same ped on foot.
                            If Not Native.Function.Call(Of Boolean)("is_veh_driveable", Me.carRide) Then
                                If Me.fakePed.CurrentVehicle = Me.carRide Then
                                    Me.fakePed.Task.LeaveVehicleImmediately(Me.carRide)
                                End If
                                Me.bRideTask = False
                                Me.bTaskFollow = True
                                Me.pedTaskFollow = Me.pedTaskRide
                                Me.pedTaskRide = Nothing
                                Me.carRide = Nothing
                                Exit Sub
                            End If
                        End If
                        If finalDestDist > 10.0 Then
                            If (Not Me.carRide Is Nothing) AndAlso (Me.fakePed.CurrentVehicle <> Me.carRide) Then
                                secureWarpToVehicle(Me.fakePed, carRide, VehicleSeat.Driver, False)
                            ElseIf (Me.fakePed.CurrentVehicle = Me.carRide) AndAlso (Not carRide Is Nothing) Then
                                ' Recomputed because FinalDestinationPos may have changed above
                                ' since the distance was first taken.
                                finalDestDist = Me.fakePed.Position.DistanceTo2D(Me.FinalDestinationPos)
                                If (finalDestDist > 10.0) Then
                                    If (Not Me.carRide.Model.isHelicopter) Then
                                        ' Cars use one argument set beyond 100 units and another
                                        ' set closer in.
                                        If (finalDestDist > 100.0) Then
                                            Native.Function.Call("TASK_CAR_MISSION_COORS_TARGET", Me.fakePed, Me.fakePed.CurrentVehicle, Me.FinalDestinationPos.X, Me.FinalDestinationPos.Y, Me.FinalDestinationPos.Z, 4, 45.0, 2, 15.0, 10)
                                        Else
                                            Native.Function.Call("TASK_CAR_MISSION_COORS_TARGET", Me.fakePed, Me.fakePed.CurrentVehicle, Me.FinalDestinationPos.X, Me.FinalDestinationPos.Y, Me.FinalDestinationPos.Z, 4, 10.0, 2, 20.0, 10)
                                        End If
                                    Else
                                        Dim v As Vehicle = Me.fakePed.CurrentVehicle
                                        ' finalHeight is a Short, so each Single result is rounded
                                        ' when it is assigned.
                                        Dim finalHeight As Short = v.Position.ToGround.Z + 25.0F
                                        If (finalDestDist > 20.0F) AndAlso Not Me.bLanding Then
                                            ' The heading is flattened so the ground probes go
                                            ' straight out horizontally, 200, 100 and 50 units
                                            ' ahead.
                                            Dim lookingDir As Vector3 = v.Direction
                                            lookingDir.Z = 0
                                            Dim groundPos(2) As Vector3
                                            groundPos(0) = World.GetGroundPosition(v.Position + (lookingDir * 200.0F), GroundType.Closest)
                                            groundPos(1) = World.GetGroundPosition(v.Position + (lookingDir * 100.0F), GroundType.Closest)
                                            groundPos(2) = World.GetGroundPosition(v.Position + (lookingDir * 50.0F), GroundType.Closest)
                                            ' These two steps leave groundPos(2).Z at the highest
                                            ' of the three probes. Example: heights 30, 10, 5 give
                                            ' 30, and 30, 10, 40 give 40.
                                            If (groundPos(0).Z > groundPos(1).Z) Then
                                                groundPos(1) = groundPos(0)
                                            End If
                                            If (groundPos(1).Z > groundPos(2).Z) Then
                                                groundPos(2).Z = groundPos(1).Z
                                            End If
                                            finalHeight = groundPos(2).Z + 25.0F
                                            ' Example: with heliMinZ at 60 and a new need of 40,
                                            ' heliMinZ becomes 59.9, and Math.Ceiling still asks
                                            ' for 60.
                                            If finalHeight > Me.heliMinZ Then
                                                Me.heliMinZ = finalHeight
                                            ElseIf (Me.heliMinZ > finalHeight) Then
                                                Me.heliMinZ -= 0.1
                                            End If
                                            finalHeight = Math.Ceiling(heliMinZ)

                                            Native.Function.Call("TASK_HELI_MISSION", Me.fakePed, v, 0, 0, FinalDestinationPos.X, FinalDestinationPos.Y, FinalDestinationPos.Z, 4, 80.0, 10, -1, -1, CInt(finalHeight))
                                        Else
                                            ' Within 20 units, or once a landing has begun, the
                                            ' speed is halved and the landing task is issued.
                                            ' bLanding then hands control to the assist below.
                                            v.Speed *= 0.5
                                            Me.fakePed.Task.LandHelicopter(v, Me.FinalDestinationPos)
                                            Me.bLanding = True
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Runs on every call, outside the once-per-second gate.
                If Me.bLanding Then
                    If Not Me.fakePed Is Nothing AndAlso Not Me.fakePed.CurrentVehicle Is Nothing Then
                        If Me.fakePed.CurrentVehicle.Model.isHelicopter Then

                            ' A small downward push is added on each call while landing.
                            Me.fakePed.CurrentVehicle.ApplyForce(Vector3.WorldDown * 0.05F)
                            ' More than 5 units away horizontally, the craft gets a horizontal
                            ' push toward the destination. The Z values are zeroed, so the push
                            ' has no vertical part.
                            If Me.fakePed.CurrentVehicle.Position.DistanceTo2D(Me.FinalDestinationPos) > 5.0F Then
                                Dim tmpPos As Vector3 = Me.FinalDestinationPos
                                Dim tmpPos2 As Vector3 = Me.fakePed.CurrentVehicle.Position
                                tmpPos.Z = 0.0F
                                tmpPos2.Z = 0.0F
                                Me.fakePed.CurrentVehicle.ApplyForce(Vector3.Normalize(tmpPos - tmpPos2) * 0.01F)
                                Me.fakePed.Task.LandHelicopter(Me.fakePed.CurrentVehicle, Me.FinalDestinationPos)
                            ElseIf (Me.fakePed.CurrentVehicle.Position.Z - Me.FinalDestinationPos.Z) < 5.0F Then
                                Me.fakePed.Task.LandHelicopter(Me.fakePed.CurrentVehicle, Me.FinalDestinationPos)
                                Me.fakePed.CurrentVehicle.Repair()
                                Me.fakePed.CurrentVehicle.EngineHealth = 1000.0F
                                Me.fakePed.CurrentVehicle.PetrolTankHealth = 1000.0F
                                Me.fakePed.CurrentVehicle.Health = 1000
                                Me.bLanding = False
                            End If
                        Else
                            ' Landing state is dropped when the ped is no longer in a helicopter
                            ' or in any vehicle.
                            Me.bLanding = False
                        End If
                    Else
                        Me.bLanding = False
                    End If

                End If
            Catch
            End Try
        End Sub

    End Class

End Class
