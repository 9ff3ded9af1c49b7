' Spawns or reuses peds and vehicles near a position, and turns a companion character into either
' a follower or a driver for the player. createPedAux and createVehicleAux first look nearby for a
' matching live entity and create a new one only when none is found, then move the result onto the
' requested position. pickARandomCarModel fills a shared model list on its first use and picks
' from it. TPlayerInfo's setTaskFollow and setTaskRide begin the same way: if fakePed is more than
' 50 units from the player, it is released and replaced through createPedAux with a new blip, then
' healed. setTaskFollow places it near the target when needed and makes it run to the player,
' while setTaskRide always fades out, warps it and seats it in a helicopter, car or bike. Both
' finish by re-adding fakePed to the player's group and setting the flag pair that marks which
' task is active.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports GTA
Imports GTA.Native

Partial Public Class V_Style
    Inherits Script

    ''' <summary>
    ''' Shared by every caller and filled only by pickARandomCarModel, and only while it is empty.
    ''' </summary>
    Private Shared randomCarModelList As List(Of Model)

    ''' <summary>
    ''' Reuses a living ped with the same model hash within 30 units of pos, or failing that within
    ''' 30 units of the camera, never the player's own character; a reused ped is set to 100 health
    ''' and has its tasks cleared. A new ped is created only when both searches fail. Returns
    ''' Nothing if creation also fails.
    ''' </summary>
    Public Shared Function createPedAux(ByVal mModel As Model, ByVal pos As Vector3) As Ped
        Dim result As Ped = Nothing
        Try
            ' Collisions are triggered at pos before any search or spawn; a failure here is
            ' ignored and does not stop the lookup.
            World.TriggerCollisionsAt(pos)
        Catch
        End Try
        Dim nearPed, camPed As Ped
        For Each nearPed In World.GetPeds(pos, 30.0F)
            ' A ped that throws while its model, health or identity is read is skipped, and the
            ' search goes on with the next one.
            Try
                If nearPed IsNot Nothing Then
                    If nearPed.Model.Hash = mModel.Hash AndAlso nearPed.Health > 0 AndAlso nearPed <> Game.LocalPlayer.Character Then
                        nearPed.Health = 100
                        nearPed.Task.ClearAllImmediately()
                        result = nearPed
                        Exit For
                    End If
                End If
            Catch
            End Try
        Next
        If result Is Nothing Then
            ' The second pass searches around the camera rather than around pos, so a matching ped
            ' that is on screen but far from pos can still be reused.
            For Each camPed In World.GetPeds(Game.CurrentCamera.Position, 30.0F)
                Try
                    If camPed IsNot Nothing Then
                        If camPed.Model.Hash = mModel.Hash AndAlso camPed.Health > 0 AndAlso camPed <> Game.LocalPlayer.Character Then
                            camPed.Health = 100
                            camPed.Task.ClearAllImmediately()
                            result = camPed
                            Exit For
                        End If
                    End If
                Catch
                End Try
            Next
        End If
        If result Is Nothing Then
            ' The new ped spawns at the ground-snapped spot, but the assignment below then moves
            ' it to pos exactly.
            result = World.CreatePed(mModel, SomeNativeCalls.getGroundPos(pos, False))
        End If
        If result IsNot Nothing Then
            ' Every result, reused or new, ends up at pos. A reused ped is moved there from up to
            ' 30 units away.
            result.Position = pos
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reuses the first driveable vehicle of the model within 50 units, other than the player's
    ''' own, otherwise creates one.
    ''' Either way the vehicle is marked required for mission and moved to pos. A vehicle that
    ''' throws while being checked is skipped.
    ''' </summary>
    Public Shared Function createVehicleAux(ByVal mModel As Model, ByVal pos As Vector3) As Vehicle
        Dim result As Vehicle = Nothing
        Try
            World.TriggerCollisionsAt(pos)
        Catch
        End Try
        Dim nearCar As Vehicle
        Dim nearPed As Ped
        For Each nearCar In World.GetVehicles(pos, 50.0F, mModel)
            Try
                ' The vehicle the player is sitting in is never taken, even if it has the
                ' requested model.
                If nearCar IsNot Nothing AndAlso nearCar <> Game.LocalPlayer.Character.CurrentVehicle Then
                    If GTA.Native.Function.Call(Of Boolean)("is_veh_driveable", nearCar) Then
                        result = nearCar
                        nearCar.isRequiredForMission = True
                        ' Once a car is chosen, the tasks of each ped within 5 units that sits in
                        ' it are cleared immediately, unless that ped is the player, is controlled
                        ' by a player, or is required for mission.
                        For Each nearPed In World.GetPeds(nearCar.Position, 5.0F)
                            If nearPed IsNot Nothing AndAlso nearPed <> Game.LocalPlayer.Character AndAlso nearPed.GetControllingPlayer() Is Nothing AndAlso Not nearPed.isRequiredForMission AndAlso nearPed.CurrentVehicle = nearCar Then
                                nearPed.Task.ClearAllImmediately()
                            End If
                        Next
                        Exit For
                    End If
                End If
            Catch
            End Try
        Next
        If result Is Nothing Then
            ' Only a newly created vehicle is flagged here; a reused one was flagged when it was
            ' picked.
            result = World.CreateVehicle(mModel, pos)
            If result IsNot Nothing Then
                result.isRequiredForMission = True
            End If
        End If
        If result IsNot Nothing Then
            result.Position = pos
        End If
        Return result
    End Function

    ''' <summary>
    ''' On the first call with an empty list, 21 models are added; later calls reuse that same list.
    ''' Each call returns the entry at the index from TRandom.Next(0, Count).
    ''' </summary>
    Public Shared Function pickARandomCarModel() As Model
        If randomCarModelList.Count = 0 Then
            randomCarModelList.Add(New Model("admiral"))
            randomCarModelList.Add(New Model("blista"))
            randomCarModelList.Add(New Model("bobcat"))
            randomCarModelList.Add(New Model("buccaneer"))
            randomCarModelList.Add(New Model("burrito2"))
            randomCarModelList.Add(New Model("vigero"))
            randomCarModelList.Add(New Model("vincent"))
            randomCarModelList.Add(New Model("virgo"))
            randomCarModelList.Add(New Model("washington"))
            randomCarModelList.Add(New Model("willard"))
            randomCarModelList.Add(New Model("sultan"))
            randomCarModelList.Add(New Model("stratum"))
            randomCarModelList.Add(New Model("stalion"))
            randomCarModelList.Add(New Model("solair"))
            randomCarModelList.Add(New Model("schafter"))
            randomCarModelList.Add(New Model("sabre"))
            randomCarModelList.Add(New Model("sabregt"))
            randomCarModelList.Add(New Model("ruiner"))
            randomCarModelList.Add(New Model("rebla"))
            randomCarModelList.Add(New Model("rancher"))
            randomCarModelList.Add(New Model("primo"))
        End If
        Return randomCarModelList(TRandom.Next(0, randomCarModelList.Count))
    End Function

    Partial Private Class TPlayerInfo
        Public p As Ped
        ''' <summary>
        ''' The ped that both task methods move, heal and give orders to. It is replaced, together
        ''' with its blip, when it is more than 50 units from the player.
        ''' </summary>
        Public fakePed As Ped
        Public heading As Double
        Public mModel As Model
        Public sModel As String

        Public playerPos As Vector3

        Public pl_mvar0, pl_mvar1, pl_mvar2, pl_mvar3, pl_mvar4, pl_mvar5, pl_mvar6, pl_mvar7, pl_mvar8, pl_mvar9 As Short
        Public pl_tvar0, pl_tvar1, pl_tvar2, pl_tvar3, pl_tvar4, pl_tvar5, pl_tvar6, pl_tvar7, pl_tvar8, pl_tvar9 As Short

        Public car As Vehicle
        Public current_weapon As Weapon
        Public tVehicleSeat As VehicleSeat
        Public health, armor As Short
        Public radio As GTA.RadioStation
        ''' <summary>
        ''' Blip attached to fakePed; it is created again whenever fakePed is replaced.
        ''' </summary>
        Public b As Blip
        Public timeAway As DateTime
        ''' <summary>
        ''' bTaskFollow and bRideTask are set as a pair. Only one is True after either task method
        ''' finishes, and pedTaskFollow or pedTaskRide holds that task's target while the other is
        ''' Nothing.
        ''' </summary>
        Public bTaskFollow As Boolean
        Public pedTaskFollow As Ped
        Public bRideTask As Boolean
        Public pedTaskRide As Ped

        Public timeReloadTask As DateTime
        Public timeReloadTaskPrimary As DateTime
        ''' <summary>
        ''' Vehicle that setTaskRide seats fakePed in; it is reset to Nothing on every call before a
        ''' vehicle is chosen.
        ''' </summary>
        Private carRide As Vehicle
        ''' <summary>
        ''' Stamped each time the blip is set to flash, in both task methods.
        ''' </summary>
        Private timeResetBlipFlash As DateTime
        Private timeResetRagdoll As DateTime
        Private timeRagdollState As DateTime
        ''' <summary>
        ''' Set to the target's position only by setTaskFollow.
        ''' </summary>
        Public FinalDestinationPos As Vector3
        Private tmpTargetPed As Ped
        Private tmpCar As Vehicle
        Private runToLastPos As Vector3
        ''' <summary>
        ''' Makes fakePed follow the player's group and records p as the follow target. It returns
        ''' early, leaving the task flags unchanged, if a replacement ped cannot be created or if
        ''' fakePed is dead.
        ''' </summary>
        Public Sub setTaskFollow(ByVal p As Ped)
            Dim bJustCreatedFakePed As Boolean = False

            ' Both are reset on every call, before any early return.
            bPauseTasks = False
            tmpCar = Nothing

            ' A companion more than 50 units away is discarded: its blip is deleted, it is moved
            ' near the world origin and released. Its replacement comes from 30 units behind the
            ' camera; for example, a camera at (100,0,20) facing +X gives (70,0,20) before ground
            ' snapping.
            If fakePed.Position.DistanceTo(Game.LocalPlayer.Character.Position) > 50.0F Then
                Try : b.Delete() : Catch : End Try
                Try : fakePed.Task.ClearAllImmediately() : fakePed.Position = Vector3.Zero.Around(10) : Catch : End Try

                myNatives.NoLongerNeededSafely(fakePed)
                fakePed = Nothing
                If fakePed Is Nothing Then
                    fakePed = createPedAux(mModel, SomeNativeCalls.getGroundPos(Game.CurrentCamera.Position - Game.CurrentCamera.Direction * 30, False))
                End If
                If fakePed Is Nothing Then
                    SomeNativeCalls.debugMsg("Error creating character.", 5000)
                    Return
                Else
                    b = fakePed.AttachBlip
                    b.Name = charName
                    ' The blip colour is chosen by comparing the model hash with the three known
                    ' characters.
                    If mModel.Hash = Niko.Hash Then
                        b.Color = CType(13, BlipColor)
                    ElseIf mModel.Hash = Luis.Hash Then
                        LuisInfo.b.Color = CType(8, BlipColor)
                    ElseIf mModel.Hash = Johnny.Hash Then
                        JohnnyInfo.b.Color = CType(11, BlipColor)
                    End If
                    b.Scale = 0.9F
                    ' The blip stays hidden until the task is fully set up, and is then shown on
                    ' the map only.
                    b.Display = BlipDisplay.Hidden
                    bJustCreatedFakePed = True
                End If
            End If

            ' A dead companion ends the call here, before any healing or change to the task state.
            If fakePed.Health <= 0 Then
                msg(charName & " can't help you now", 2000)
                Return
            End If
            ' Health is set to 500 with 100 armor on every call, not only for a new ped.
            fakePed.MaxHealth = 500
            fakePed.Health = 500
            fakePed.Armor = 100
            ' A ped held in OH.peds is released from it, then placed on a pavement position near
            ' the first spawn point, unfrozen and made visible.
            If OH.peds.Contains(fakePed) Then
                OH.releasePed(fakePed, True, True)
                fakePed.Position = SomeNativeCalls.getPavementPos(spawnPoint(0).pos, 50.0)
                fakePed.FreezePosition = False
                fakePed.Task.ClearAllImmediately()
                fakePed.Visible = True
            End If
            fakePed.Task.ClearAll()
            FinalDestinationPos = p.Position
            bTaskFollow = True
            bRideTask = False
            pedTaskFollow = p
            pedTaskRide = Nothing
            Dim b_FadeOut As Boolean
            ' The screen fades when fakePed is more than 150 units from p or was just created. For
            ' example, a ped 200 units away is teleported to a street position near p, while one
            ' 100 units away that was not just created simply runs there.
            If fakePed.Position.DistanceTo(p.Position) > 150.0F OrElse bJustCreatedFakePed Then b_FadeOut = True Else b_FadeOut = False
            If b_FadeOut Then
                msg(charName & ": Ok, wait a sec...", 2000)
                ' The screen goes black one second after the message and stays black three more
                ' seconds before the ped is moved.
                Game.WaitInCurrentScript(1000)
                Game.FadeScreenOut(1, True)
                Game.WaitInCurrentScript(3000)
            Else
                msg(charName & ": Ok, let's go...", 2000)
            End If

            ' If the street lookup throws, the screen is faded back in before returning, and the
            ' follow flags set above remain in place.
            Try
                If b_FadeOut Then fakePed.Position = SomeNativeCalls.getStreetPos(p.Position.Around(10), 50)
            Catch
                Game.FadeScreenIn(1, True)
                msg("Error", 2000)
                Return
            End Try
            If b_FadeOut Then Game.FadeScreenIn(1, True)
            b.Display = GTA.BlipDisplay.MapOnly
            GTA.Native.Function.Call("FLASH_BLIP", b, True)
            timeResetBlipFlash = Now
            Try
                ' The group is created again if it is missing or if reading it throws. Removing
                ' fakePed before adding it makes it a member only once, and a throwing
                ' RemoveMember also replaces the group.
                If playerGroup Is Nothing Then
                    playerGroup = New GTA.Group(Game.LocalPlayer)
                End If
            Catch
                playerGroup = New GTA.Group(Game.LocalPlayer)
            End Try
            Try : playerGroup.RemoveMember(fakePed) : Catch : playerGroup = New GTA.Group(Game.LocalPlayer) : End Try
            GTA.Native.Function.Call("SET_GROUP_SEPARATION_RANGE", playerGroup, 200.0)
            Try : playerGroup.AddMember(fakePed, True) : Catch : End Try
            fakePed.ChangeRelationship(RelationshipGroup.Player, Relationship.Respect)
            GTA.Native.Function.Call("SET_GROUP_FORMATION", playerGroup, 1)  'Formación alineado (1)
            playerGroup.FormationSpacing = 2.0F
            ' Combat and pathing settings are applied again on every call, so a replaced ped gets
            ' the same setup.
            fakePed.Weapons.Uzi.Ammo = 200
            fakePed.Accuracy = 100
            fakePed.DuckWhenAimedAtByGroupMember = True
            GTA.Native.Function.Call("SET_PED_PATH_MAY_DROP_FROM_HEIGHT", fakePed, True)
            GTA.Native.Function.Call("SET_PED_PATH_MAY_USE_CLIMBOVERS", fakePed, True)
            GTA.Native.Function.Call("SET_PED_PATH_MAY_USE_LADDERS", fakePed, True)
            GTA.Native.Function.Call("SET_PLAYER_GROUP_TO_FOLLOW_ALWAYS", Game.LocalPlayer, True)
            GTA.Native.Function.Call("SET_GROUP_CHAR_DUCKS_WHEN_AIMED_AT", fakePed, True)
            fakePed.Visible = True
            ' The run target is the player's position at this moment; it is not updated later in
            ' this method.
            fakePed.Task.RunTo(Game.LocalPlayer.Character.Position)

        End Sub
        ''' <summary>
        ''' Puts fakePed in a driveable helicopter, car or bike near p and records p as the ride
        ''' target. It uses the same replacement, death check and healing as setTaskFollow, but it
        ''' always fades the screen.
        ''' </summary>
        Public Sub setTaskRide(ByVal pbFindHeli As Boolean, ByVal pbFindCar As Boolean, ByVal pbFindBike As Boolean, ByVal p As GTA.Ped)
            Dim bJustCreatedFakePed As Boolean = False

            bPauseTasks = False
            tmpCar = Nothing

            ' Unlike setTaskFollow, the replacement position is passed to createPedAux without
            ' ground snapping; createPedAux only snaps it if it has to create a new ped.
            If fakePed.Position.DistanceTo(Game.LocalPlayer.Character.Position) > 50.0F Then
                Try
                    b.Delete()
                Catch
                End Try
                Try
                    fakePed.Task.ClearAllImmediately()
                    fakePed.Position = Vector3.Zero.Around(10)
                Catch
                End Try

                myNatives.NoLongerNeededSafely(fakePed)
                fakePed = Nothing
                Game.WaitInCurrentScript(50)
                If fakePed Is Nothing Then
                    fakePed = createPedAux(mModel, Game.CurrentCamera.Position - Game.CurrentCamera.Direction * 30)
                End If
                If fakePed Is Nothing Then
                    SomeNativeCalls.debugMsg("Error creating character.", 5000)
                    Return
                Else
                    b = fakePed.AttachBlip
                    b.Name = charName
                    If mModel.Hash = Niko.Hash Then
                        b.Color = CType(13, BlipColor)
                    ElseIf mModel.Hash = Luis.Hash Then
                        LuisInfo.b.Color = CType(8, BlipColor)
                    ElseIf mModel.Hash = Johnny.Hash Then
                        JohnnyInfo.b.Color = CType(11, BlipColor)
                    End If
                    b.Scale = 0.9F
                    b.Display = BlipDisplay.Hidden
                    bJustCreatedFakePed = True
                End If
            End If

            If fakePed.Health <= 0 Then
                msg(charName & " can't help you now", 2000)
                Return
            End If
            fakePed.MaxHealth = 500
            fakePed.Health = 500
            fakePed.Armor = 100
            ' Here the released ped is only moved. It is made visible at the end of the method,
            ' and its tasks are cleared just below.
            If OH.peds.Contains(fakePed) Then
                OH.releasePed(fakePed, True, True)
                fakePed.Position = SomeNativeCalls.getPavementPos(spawnPoint(0).pos, 50.0)
            End If
            carRide = Nothing
            fakePed.Task.ClearAll()
            msg(charName & ": Ok, wait a sec...", 2000)
            Game.WaitInCurrentScript(1000)
            Game.FadeScreenOut(1, True)
            Try
                ' fakePed is placed on a street position found near a point within 100 units of p,
                ' while the screen is black.
                fakePed.Position = SomeNativeCalls.getStreetPos(p.Position.Around(100), 50)
            Catch
                Game.FadeScreenIn(1, True)
                msg("Error", 2000)
                Return
            End Try
            Game.WaitInCurrentScript(3000)

            ' The branches are checked in order helicopter, car, bike, so when several flags are
            ' True only the first applies. A ped already in a driveable vehicle of the requested
            ' kind keeps it.
            bFindHeli = pbFindHeli
            bFindCar = pbFindCar
            bFindBike = pbFindBike
            If bFindHeli Then
                If fakePed.CurrentVehicle IsNot Nothing AndAlso fakePed.CurrentVehicle.Model.isHelicopter AndAlso GTA.Native.Function.Call(Of Boolean)("is_veh_driveable", fakePed.CurrentVehicle) Then
                    'Do nothing
                Else
                    If carRide Is Nothing Then
                        Dim carRidePos As Vector3 = SomeNativeCalls.getStreetPos(fakePed.Position.Around(15), 50)
                        ' The helicopter spawns 50 units above the ground; for example, ground at
                        ' Z 10 puts it at Z 60.
                        carRidePos.Z = World.GetGroundPosition(carRidePos.ToGround(), GroundType.Closest).Z + 50
                        World.TriggerCollisionsAt(carRidePos)
                        carRide = World.CreateVehicle("maverick", carRidePos)
                        Game.WaitInCurrentScript(100)
                        If carRide IsNot Nothing Then
                            carRide.isRequiredForMission = True
                            fakePed.Task.ClearAllImmediately()
                            secureWarpToVehicle(fakePed, carRide, VehicleSeat.Driver, False)
                            fakePed.Task.Wait(1000)
                            Dim timeWaitStart As DateTime = Now
                            ' For three seconds the helicopter's speed is held at 0, and fakePed
                            ' is warped back into the driver seat whenever it is not in the
                            ' vehicle.
                            While Now.Subtract(timeWaitStart).TotalMilliseconds < 3000
                                carRide.Speed = 0
                                SomeNativeCalls.waitEx(10)
                                If fakePed.CurrentVehicle <> carRide Then
                                    fakePed.Task.ClearAllImmediately()
                                    secureWarpToVehicle(fakePed, carRide, VehicleSeat.Driver, False)
                                    fakePed.Task.Wait(1000)
                                End If
                            End While
                        End If
                    End If
                End If
            ElseIf bFindCar Then
                If fakePed.CurrentVehicle IsNot Nothing AndAlso fakePed.CurrentVehicle.Model.isCar AndAlso GTA.Native.Function.Call(Of Boolean)("is_veh_driveable", fakePed.CurrentVehicle) Then
                    'Do nothing
                Else
                    If carRide Is Nothing Then
                        Dim carRidePos As Vector3 = SomeNativeCalls.getStreetPos(fakePed.Position.Around(10), 50)
                        Dim z As Single = World.GetGroundPosition(carRidePos, GroundType.NextBelowCurrent).Z
                        carRidePos.Z = z + 2
                        ' If the street-based spot lies more than 100 units from the ped, a ground
                        ' position within 10 units of the ped is used instead. createVehicleAux
                        ' may then reuse a same-model vehicle within 50 units.
                        If carRidePos.DistanceTo(fakePed.Position) > 100 Then carRidePos = SomeNativeCalls.getGroundPos(fakePed.Position.Around(10), False)
                        World.TriggerCollisionsAt(carRidePos)
                        carRide = createVehicleAux(pickARandomCarModel, carRidePos)
                        Game.WaitInCurrentScript(100)
                        If carRide IsNot Nothing Then
                            carRide.isRequiredForMission = True
                            secureWarpToVehicle(fakePed, carRide, VehicleSeat.Driver, False)
                        End If
                    End If
                End If
            ElseIf bFindBike Then
                If fakePed.CurrentVehicle IsNot Nothing AndAlso fakePed.CurrentVehicle.Model.isBike AndAlso GTA.Native.Function.Call(Of Boolean)("is_veh_driveable", fakePed.CurrentVehicle) Then
                    'Do nothing
                Else
                    If carRide Is Nothing Then
                        Dim carRidePos As Vector3 = SomeNativeCalls.getStreetPos(fakePed.Position.Around(10), 50)
                        Dim z As Single = World.GetGroundPosition(carRidePos, GroundType.NextBelowCurrent).Z
                        carRidePos.Z = z + 2
                        If carRidePos.DistanceTo(fakePed.Position) > 100 Then carRidePos = SomeNativeCalls.getGroundPos(fakePed.Position.Around(10), False)
                        World.TriggerCollisionsAt(carRidePos)
                        ' Same placement as the car branch, but always with the nrg900 model.
                        carRide = createVehicleAux(New Model("nrg900"), carRidePos)
                        Game.WaitInCurrentScript(100)
                        If carRide IsNot Nothing Then
                            carRide.isRequiredForMission = True
                            secureWarpToVehicle(fakePed, carRide, VehicleSeat.Driver, False)
                        End If
                    End If
                End If
            End If
            ' The screen fades back in on every path past the street lookup, including when no
            ' vehicle was found or created.
            Game.FadeScreenIn(1, True)
            b.Display = GTA.BlipDisplay.MapOnly
            GTA.Native.Function.Call("FLASH_BLIP", b, True)
            timeResetBlipFlash = Now

            ' The ride flags are set only after the vehicle step, which switches the companion
            ' from following to riding.
            bTaskFollow = False
            bRideTask = True
            pedTaskFollow = Nothing
            pedTaskRide = p
            Try
                If playerGroup Is Nothing Then
                    playerGroup = New GTA.Group(Game.LocalPlayer)
                End If
            Catch
                playerGroup = New GTA.Group(Game.LocalPlayer)
            End Try
            Try : playerGroup.RemoveMember(fakePed) : Catch : playerGroup = New GTA.Group(Game.LocalPlayer) : End Try
            GTA.Native.Function.Call("SET_GROUP_SEPARATION_RANGE", playerGroup, 200.0)
            Try : playerGroup.AddMember(fakePed, True) : Catch : End Try
            fakePed.ChangeRelationship(RelationshipGroup.Player, Relationship.Respect)
            GTA.Native.Function.Call("SET_GROUP_FORMATION", playerGroup, 1)  'Formación alineado (1)
            playerGroup.FormationSpacing = 2.0F
            fakePed.Weapons.Uzi.Ammo = 200
            fakePed.Accuracy = 100
            fakePed.DuckWhenAimedAtByGroupMember = True
            GTA.Native.Function.Call("SET_PED_PATH_MAY_DROP_FROM_HEIGHT", fakePed, True)
            GTA.Native.Function.Call("SET_PED_PATH_MAY_USE_CLIMBOVERS", fakePed, True)
            GTA.Native.Function.Call("SET_PED_PATH_MAY_USE_LADDERS", fakePed, True)
            GTA.Native.Function.Call("SET_PLAYER_GROUP_TO_FOLLOW_ALWAYS", Game.LocalPlayer, True)
            GTA.Native.Function.Call("SET_GROUP_CHAR_DUCKS_WHEN_AIMED_AT", fakePed, True)
            fakePed.Visible = True
        End Sub
    End Class
End Class
