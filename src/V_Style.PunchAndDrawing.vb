' Adds a dash-and-punch melee move, two console commands and the per-frame HUD drawing to the
' script class. meleeAttackTick runs when the player starts melee combat with a punch or jab. It
' picks a ped ahead, sprints to it, and plays a stronger punch that damages, ragdolls and pushes
' the ped. It also stirs up nearby peds and the wanted level. It blocks the script through Wait
' calls until the move ends. GraphicsEventHandler only reads flags, positions and textures set by
' other code of the class, and draws in this order: menus, screen tint, ability arc or squared-map
' bars, weapon wheel, messages, busted/wasted art, then character portraits.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing

Imports System.Runtime.InteropServices

Imports NAudio.Wave

Partial Public Class V_Style
    Inherits Script

    Private actualInfo As TPlayerInfo
    ''' <summary>
    ''' Shared because the shared drawTextWithEffect uses it for its scale coefficients, so it must
    ''' be assigned before that method runs.
    ''' </summary>
    Private Shared myNatives As SomeNativeCalls

    Private bSquaredMap As Boolean

    Private txtWasted As Texture
    Private txtBusted As Texture

    Private bUseTextures As Boolean
    Private texturesCenterX As Short
    Private texturesCenterY As Short
    Private bDrawBustedTxt As Boolean
    Private bDrawWastedTxt As Boolean
    Private bFirstDraw As Boolean
    Private NikoSel As Texture
    Private LuisSel As Texture
    Private JohnnySel As Texture
    Private MPSel As Texture
    Private actual_mp As Texture
    Private actual_Niko As Texture
    Private actual_Luis As Texture
    Private actual_Johnny As Texture
    Private bDrawTextures As Boolean
    Private bDrawChars As Boolean
    Private bDrawNiko As Boolean
    Private bDrawLuis As Boolean
    Private bDrawJohnny As Boolean
    Private bWasMenuON As Boolean

    Private soundWSelClick As SomeNativeCalls.NIBSoundPlayer

    Private animSetCombat As AnimationSet
    Private animSetCombat2 As AnimationSet
    Private animSetCombatRun As AnimationSet
    Private animSetCombatNormal As AnimationSet
    Private sAnimCombat As String
    Private sAnimCombat2 As String

    Private mMenu As Menuz
    Private mMenuInteraction As Menuz
    Private mMenuOptions As Menuz

    Private bEnableSounds As Boolean
    Private bEnableDirectPunchAttack As Boolean
    Private bSpecAbilitiesEnabled As Boolean
    Private bDrawScreenFill As Boolean
    Private bIsNiko As Boolean
    Private bIsLuis As Boolean
    Private bIsJohnny As Boolean
    ''' <summary>
    ''' Holds the melee state from the previous tick. The dash-punch can start only on the tick
    ''' where the player goes from not-in-melee to in-melee.
    ''' </summary>
    Private bPlayerNotInCombat As Boolean
    Private bLoadWeaponTxd As Boolean
    Private txtArrow As Texture
    Private WeaponIconList As List(Of TWeaponIcons)
    ''' <summary>
    ''' The wheel icon hovered in the last drawn frame. The handler compares it with the icon
    ''' hovered now to play the click only when the hover moves to a different icon.
    ''' </summary>
    Private tmpWeaponIcon As TWeaponIcons
    Private txtBackGround_actual As Texture
    Private txtBackGround_Sel As Texture
    ''' <summary>
    ''' Heading of the wheel pointer, compared with each icon's heading and heading_aux to find the
    ''' hovered icon.
    ''' </summary>
    Private weaponSelHeading As Double
    Private bShowWeaponsWheel As Boolean

    Private radarPosition As Vector3
    Private radarSize As Vector2
    Private canControlCharacter As Boolean
    Private bDrawMapBorders As Boolean
    Private bDrawEspecialAbilityBar As Boolean
    Private bDrawHealthBar As Boolean
    Private bDrawArmorBar As Boolean

    Private healthBarEndPos As Double
    Private armorBarEndPos As Double
    Private abilityBarEndPos As Double
    Private healthBarEndPosBackG As Double
    Private armorBarEndPosBackG As Double
    Private abilityBarEndPosBackG As Double
    Private healthBarStartPos As Double
    Private armorBarStartPos As Double
    Private abilityBarStartPos As Double
    Private healthBarBackColor As Color
    Private healthBarColor As Color
    Private barHeight As Double
    ''' <summary>
    ''' Used as the X screen coordinate where the red damage segment of the health bar ends, not as
    ''' an amount of health.
    ''' </summary>
    Private barDamageAmount As Short
    Private barDamageAlpha As Short
    Private healthBarAlpha As Short
    ''' <summary>
    ''' Screen point the wheel arrow points toward; only its direction from screenCenterPos matters.
    ''' </summary>
    Private MouseFake_Pos As Vector3
    Private screenCenterPos As Vector3
    Private bHideAbilityBar As Boolean

    ''' <summary>
    ''' Length of the yellow ability arc in degrees around the radar. It is drawn only when above
    ''' zero and is truncated to Short when drawn.
    ''' </summary>
    Private abilityHeadingAux As Double
    Private playerWithParachute As Boolean
    Private tmpRect As RectangleF
    Private tmpFont As GTA.Font

    Private playerHealth As Integer

    Private Shared NikoInfo As TPlayerInfo
    Private Shared LuisInfo As TPlayerInfo
    Private Shared JohnnyInfo As TPlayerInfo
    Private Shared DisplayMessage As TDisplayMsg

    ''' <summary>
    ''' Shared random source for punch damage. Next(50, 110) excludes the upper bound, so damage
    ''' ranges from 50 to 109.
    ''' </summary>
    Private Shared TRandom As Random

    Private Sub meleeAttackTick()
        If bEnableDirectPunchAttack = False Then
            Exit Sub
        End If
        ' The move is limited to bare hands, the knife and Episodic_19. Any other current weapon
        ' leaves only the state update at the end.
        Dim isMeleeWeapon As Boolean = (Player.Character.Weapons.Current = Weapon.Unarmed) OrElse (Player.Character.Weapons.Current = Weapon.Melee_Knife) OrElse (Player.Character.Weapons.Current = Weapon.Episodic_19)
        If bPlayerNotInCombat Then
            ' Triggers only when the first in-melee tick also shows the punch or jab animation. If
            ' it does not, the flag turns False at the end and nothing fires until the player
            ' leaves melee again.
            If (isMeleeWeapon) AndAlso (Player.Character.isInMeleeCombat) Then
                If (Player.Character.Animation.isPlaying(animSetCombatNormal, "partial_punch_r")) OrElse (Player.Character.Animation.isPlaying(animSetCombatNormal, "jab")) Then
                    Dim finalPos As Vector3
                    Dim i As Ped
                    Dim ped As Ped
                    Dim p As Ped
                    ' Candidates are peds within 4 units of a point 2 units ahead. The one nearest
                    ' a point 4 units ahead wins, so peds further along the facing line are
                    ' preferred.
                    Dim pList() As Ped = World.GetPeds(Player.Character.Position + Player.Character.Direction * 2.0F, 4.0F)
                    Dim distAux As Double

                    finalPos = Player.Character.Position + Player.Character.Direction * 4.0F
                    distAux = 1000.0
                    ped = Nothing
                    For Each i In pList
                        ' Skips the player, peds in a vehicle and dead peds. The same filter is
                        ' reused when the hit lands.
                        If Exists(i) AndAlso i <> Player.Character AndAlso Not Exists(i.CurrentVehicle) AndAlso i.Health > 0 Then
                            If i.Position.DistanceTo(finalPos) < distAux Then
                                distAux = i.Position.DistanceTo(finalPos)
                                ped = i
                            End If
                        End If
                    Next
                    Dim pedRagDoll As Boolean = False
                    If Exists(ped) Then
                        finalPos = ped.Position
                        ' Turns the player to face the target before the dash and cuts the
                        ' target's speed to 30% so it drifts less during the approach.
                        Player.Character.Heading = Helper.DirectionToHeading(Vector3.Normalize(ped.Position - Player.Character.Position))
                        ped.Velocity = ped.Velocity * 0.3F

                        pedRagDoll = (ped.isRagdoll OrElse ped.isGettingUp)
                    End If

                    Dim timeDashStart As DateTime
                    timeDashStart = Now()
                    ' Dash loop: restarts the sprint animation until the player is within 1 unit
                    ' of the target. It gives up on death or after 2000 ms in total, measured from
                    ' timeDashStart.
                    While Player.Character.Position.DistanceTo(finalPos) > 1.0 AndAlso Exists(ped)
                        shouldDrawScreenFillers()
                        myNatives.securePlayAnim(Player.Character, animSetCombatRun, "sprint", 8.0, AnimationFlags.Unknown01)
                        myNatives.setAnimSpeed(Player.Character, animSetCombatRun.Name, "sprint", 1.2)
                        ' Inner step runs the sprint until 0.8 of the animation or arrival,
                        ' re-aiming every 5 ms. shouldDrawScreenFillers is called on each step
                        ' while the script is blocked here.
                        While Player.Character.Animation.isPlaying(animSetCombatRun, "sprint") AndAlso Player.Character.Animation.GetCurrentAnimationTime(animSetCombatRun, "sprint") < 0.8 AndAlso Player.Character.Position.DistanceTo(finalPos) > 1.0
                            Wait(5)
                            If Exists(ped) Then
                                finalPos = ped.Position
                                If Player.Character.Position.DistanceTo(ped.Position) > 1.0 OrElse Not ped.isRagdoll Then
                                    If Player.Character.Position.DistanceTo(ped.Position) > 1.5 Then
                                        ' Aims at where the ped will be about a quarter second
                                        ' ahead (position plus velocity times 0.25). Re-aiming
                                        ' stops inside 1.5 units to avoid spinning around the
                                        ' target.
                                        Player.Character.Heading = Helper.DirectionToHeading(Vector3.Normalize(ped.Position + ped.Velocity * 0.25F - Player.Character.Position))
                                    End If
                                End If
                            End If
                            shouldDrawScreenFillers()
                            If Player.Character.Health <= 0 Then
                                Exit While
                            End If
                        End While
                        If Player.Character.Health <= 0 Then
                            Exit While
                        End If
                        If Now.Subtract(timeDashStart).TotalMilliseconds > 2000 Then
                            Exit While
                        End If
                        shouldDrawScreenFillers()
                        Wait(5)
                    End While
                    If Exists(ped) Then
                        ' Both velocities are cleared so neither body keeps sliding from the
                        ' sprint or the earlier slowdown.
                        ped.Velocity = Vector3.Zero
                    End If
                    Player.Character.Velocity = Vector3.Zero
                    ' A dash that ran out of time ends the move without a punch.
                    ' bPlayerNotInCombat is then not updated on this tick.
                    If Now.Subtract(timeDashStart).TotalMilliseconds > 2000 Then
                        Exit Sub
                    End If
                    If Player.Character.Health >= 0 AndAlso distAux < 1000.0 Then
                        If Exists(ped) = False Then
                            ' The ped vanished during the dash, so the punch is aimed at a point 4
                            ' units ahead instead.
                            finalPos = Player.Character.Position + Player.Character.Direction * 4.0F
                        End If
                        ' Pulls the player toward the aim point; the force grows with the
                        ' remaining distance.
                        Player.Character.ApplyForce(finalPos - Player.Character.Position)

                        Dim bPunchLanded As Boolean
                        Dim animSetCombatX As AnimationSet
                        Dim sAnimCombatX As String
                        animSetCombatX = animSetCombat
                        sAnimCombatX = sAnimCombat
                        ' Chooses between the standing punch (sAnimCombat) and the grounded-target
                        ' attack (sAnimCombat2). Only the standing punch is sped up to 1.5 from
                        ' the start.
                        If (pedRagDoll) Then
                            animSetCombatX = animSetCombat2
                            sAnimCombatX = sAnimCombat2
                        End If
                        myNatives.securePlayAnim(Player.Character, animSetCombatX, sAnimCombatX, 8.0, AnimationFlags.Unknown01)

                        If (pedRagDoll = False) Then
                            myNatives.setAnimSpeed(Player.Character, animSetCombatX.Name, sAnimCombatX, 1.5)
                        End If

                        If Exists(ped) Then
                            ped.Velocity = ped.Velocity * 0.3F
                            If ped.isRagdoll = False Then
                                ped.PreventRagdoll = True
                            End If
                        End If
                        bPunchLanded = False
                        ' Runs the first half of the punch animation in 5 ms steps. The player
                        ' keeps tracking and being pulled toward the target.
                        While (Player.Character.Animation.isPlaying(animSetCombatX, sAnimCombatX) AndAlso Player.Character.Animation.GetCurrentAnimationTime(animSetCombatX, sAnimCombatX) < 0.5)
                            Wait(5)
                            shouldDrawScreenFillers()
                            ' Past 0.4 the speed is forced to 1.5, which also speeds up the
                            ' grounded attack that started at its default speed.
                            If Player.Character.Animation.GetCurrentAnimationTime(animSetCombatX, sAnimCombatX) > 0.4 Then
                                myNatives.setAnimSpeed(Player.Character, animSetCombatX.Name, sAnimCombatX, 1.5)
                            End If
                            If Exists(ped) Then
                                finalPos = ped.Position
                                ' Steering and pull stop only when the ped is both within 1 unit
                                ' and ragdolled. This avoids pushing into a body that is already
                                ' down next to the player.
                                If Player.Character.Position.DistanceTo(ped.Position) > 1.0 OrElse Not ped.isRagdoll Then
                                    If Player.Character.Position.DistanceTo(ped.Position) > 2.0 Then
                                        Player.Character.Heading = Helper.DirectionToHeading(Vector3.Normalize(ped.Position - Player.Character.Position))
                                    End If
                                    Player.Character.ApplyForce(finalPos - Player.Character.Position)
                                End If
                            End If
                            ' Hits can land only after 0.3 of the punch animation. The bPunchLanded
                            ' flag limits each punch to damaging at most one ped.
                            If Player.Character.Animation.GetCurrentAnimationTime(animSetCombatX, sAnimCombatX) > 0.3 Then
                                Player.Character.Heading = Helper.DirectionToHeading(Vector3.Normalize(finalPos - Player.Character.Position))
                                If bPunchLanded = False Then
                                    ' Hit test: peds within 1.2 units of the point 1 unit ahead.
                                    ' Standing punches also need the ped within 0.75 of the
                                    ' player; grounded attacks accept any ped in that sphere.
                                    For Each i In World.GetPeds(Player.Character.Position + Player.Character.Direction, 1.2)
                                        If Exists(i) AndAlso i <> Player.Character AndAlso Not Exists(i.CurrentVehicle) AndAlso i.Health > 0 Then
                                            If (sAnimCombatX = sAnimCombat2) OrElse i.Position.DistanceTo(Player.Character.Position) <= 0.75 Then
                                                Native.Function.Call("damage_char", i, TRandom.Next(50, 110), 0)
                                                ' The 100 ms pause between damage and ragdoll lets
                                                ' the damage apply before the BeingShot behaviour
                                                ' (2000 ms) and the forward push start.
                                                waitEx(100)
                                                i.PreventRagdoll = False
                                                i.Euphoria.BeingShot.Start(2000)
                                                i.ApplyForce(Player.Character.Direction * 3.0F, Vector3.WorldNorth * 0.5F)
                                                SomeNativeCalls.playSoundFromPed("anim_melee_punch_to_face", Player.Character, -1)
                                                bPunchLanded = True
                                                ' Each landed hit adds 0.5 to the special ability
                                                ' through increaseAbility.
                                                increaseAbility(0.5)
                                                ' Reaction of peds within 10 units that are not
                                                ' needed for a mission. Non-cops holding Glock,
                                                ' DesertEagle or BasicShotgun ammo fight the player,
                                                ' other non-cops flee. Each cop found raises the
                                                ' wanted level by one if it is zero at that check.
                                                For Each p In World.GetPeds(Player.Character.Position, 10.0)
                                                    If Exists(p) AndAlso p <> Player.Character AndAlso p.isRequiredForMission = False Then
                                                        If p.PedType <> PedType.Cop Then
                                                            If p.Weapons.Glock.Ammo > 0 OrElse p.Weapons.DesertEagle.Ammo > 0 OrElse p.Weapons.BasicShotgun.Ammo > 0 Then
                                                                p.Task.FightAgainst(Player.Character)
                                                            Else
                                                                p.Task.FleeFromChar(Player.Character)
                                                            End If
                                                        ElseIf myNatives.getWantedLevel() = 0 Then
                                                            Native.Function.Call("ALTER_WANTED_LEVEL", Player, 1)
                                                            Native.Function.Call("APPLY_WANTED_LEVEL_CHANGE_NOW", Player)
                                                        End If
                                                    End If
                                                Next
                                                ' Hitting a cop directly calls changeWantedLevel(2,
                                                ' True). Any exception there is swallowed so the
                                                ' punch still finishes.
                                                Try
                                                    If i.PedType = PedType.Cop Then
                                                        myNatives.changeWantedLevel(2, True)
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                                ' Leaves the search after the first hit. Together
                                                ' with bPunchLanded this keeps one punch to a single
                                                ' damaged ped.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            If Player.Character.Health <= 0 Then
                                Exit While
                            End If
                        End While
                        If Exists(ped) Then
                            ped.PreventRagdoll = False
                        End If
                        ' After the punch, peds within 10 units are scared. The animation then
                        ' plays at 0.3 speed for 200 ms and returns to normal, giving a short
                        ' slow-motion follow-through.
                        myNatives.scarePeds(Player.Character.Position, 10, 1)
                        myNatives.setAnimSpeed(Player.Character, animSetCombatX.Name, sAnimCombatX, 0.3)
                        waitEx(200)
                        myNatives.setAnimSpeed(Player.Character, animSetCombatX.Name, sAnimCombatX, 1.0)
                    End If
                End If
            End If
        End If
        ' Records the melee state for the next tick. This edge test keeps the move from firing
        ' again while the player stays in melee.
        bPlayerNotInCombat = (Player.Character.isInMeleeCombat = False)
    End Sub


    ''' <summary>
    ''' Console command handler: "mcs" hides the interaction and options menus and shows the main
    ''' menu. "gunz" spawns one pickup per weapon config entry.
    ''' </summary>
    Private Sub console_CMD(ByVal sender As Object, ByVal e As GTA.ConsoleEventArgs)
        If e.Command = "mcs" Then
            mMenuInteraction.Hide()
            mMenuOptions.Hide()
            mMenu.Show()
        ElseIf e.Command = "gunz" Then
            Dim p As Native.Pointer
            Dim totalIndex As Double
            myNatives.LoadWeaponCfg()
            p = New Native.Pointer(GetType(Integer))

            ' Pickups are laid in a row across the player's front, 2 units ahead, 1.5 apart and
            ' starting half the entry count to the left. Example: 4 entries give right offsets -2,
            ' -0.5, 1 and 2.5.
            totalIndex = myNatives.weaponsConfig.Count * -0.5

            ' Every pickup gets the same rotation, derived from the player's facing, so the row is
            ' aligned with the player.
            Dim newHeading As Vector3 = Helper.DirectionToRotation(Player.Character.Direction, 0.0F)
            For Each weapon As SomeNativeCalls.TWeaponsCfg In myNatives.weaponsConfig
                Dim pos2 As Vector3
                Dim pos As Vector3
                pos2 = Player.Character.GetOffsetPosition(Vector3.RelativeRight * CSng(totalIndex) + Vector3.RelativeFront * 2.0F)
                ' Each spot is snapped to the ground and raised 0.5 so the pickup is not placed
                ' inside the terrain.
                pos = pos2.ToGround() + Vector3.WorldUp * 0.5F
                totalIndex += 1.5
                ' The pointer p receives the pickup result on every call and is overwritten by
                ' each later one.
                Native.Function.Call("CREATE_PICKUP_ROTATE", weapon.mModel, 15, 100, pos.X, pos.Y, pos.Z, newHeading.X, newHeading.Y, newHeading.Z, p)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Scale factor that falls as the frame rate rises, with FPS capped at 50. At 50 FPS it returns
    ''' (25/50)*10 = 5, at 25 FPS it returns 10. With Double arithmetic an FPS of 0 gives positive
    ''' infinity instead of an error.
    ''' </summary>
    Private Function intervalFix()
        Dim aux As Double = Game.FPS
        If aux > 50 Then
            aux = 50
        End If

        Return (25.0 / aux) * 10.0
    End Function

    ''' <summary>
    ''' Inverse of intervalFix with the same cap: 50 FPS returns (50/25)*10 = 20, 25 FPS returns 10,
    ''' and 0 FPS returns 0.
    ''' </summary>
    Private Function WaitIntervalFix()
        Dim aux As Double = Game.FPS
        If aux > 50 Then
            aux = 50
        End If

        Return (aux / 25.0) * 10.0
    End Function

    ''' <summary>
    ''' Draws a sprite given in reference coordinates scaled by the coefficients. With square set,
    ''' the height is h times the width coefficient, so the sprite keeps its aspect on any screen.
    ''' Otherwise the height is w times the height coefficient and h does not enter.
    ''' </summary>
    Private Sub drawSpriteAux(ByVal e As GraphicsEventArgs, ByVal tex As Texture, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal rot As Double, ByVal col As Color, Optional ByVal square As Boolean = False)
        If square Then
            e.Graphics.DrawSprite(tex, x * myNatives.getWidthCoef(), y * myNatives.getHeightCoef(), w * myNatives.getWidthCoef(), h * myNatives.getWidthCoef(), rot, col)
        Else
            e.Graphics.DrawSprite(tex, x * myNatives.getWidthCoef(), y * myNatives.getHeightCoef(), w * myNatives.getWidthCoef(), w * myNatives.getHeightCoef(), rot, col)
        End If
    End Sub

    ''' <summary>
    ''' Frames the radar rectangle; sizeCoef scales radarSize around radarPosition. The top line is
    ''' moved 2 px down and drawn at half thickness. The bottom line is 4 times as thick and 2 px
    ''' wider on each side. The right line is moved 1 px left.
    ''' </summary>
    Private Sub drawSquaredBorders(ByVal g As GTA.Graphics, ByVal sizeCoef As Double, ByVal height As Double, ByVal col As Color)
        Dim tmpSize As Vector2

        tmpSize = radarSize
        tmpSize.X *= sizeCoef
        tmpSize.Y *= sizeCoef

        g.DrawLine(radarPosition.X - tmpSize.X * 0.5, radarPosition.Y - tmpSize.Y * 0.5 + 2.0, radarPosition.X + tmpSize.X * 0.5, radarPosition.Y - tmpSize.Y * 0.5 + 2.0, height * 0.5, col)
        g.DrawLine(radarPosition.X - tmpSize.X * 0.5 - 2.0, radarPosition.Y + tmpSize.Y * 0.5, radarPosition.X + tmpSize.X * 0.5 + 2.0, radarPosition.Y + tmpSize.Y * 0.5, height * 2.0, col)
        g.DrawLine(radarPosition.X - tmpSize.X * 0.5, radarPosition.Y - tmpSize.Y * 0.5, radarPosition.X - tmpSize.X * 0.5, radarPosition.Y + tmpSize.Y * 0.5, height * 0.5, col)
        g.DrawLine(radarPosition.X + tmpSize.X * 0.5 - 1.0, radarPosition.Y - tmpSize.Y * 0.5, radarPosition.X + tmpSize.X * 0.5 - 1.0, radarPosition.Y + tmpSize.Y * 0.5, height * 0.5, col)
    End Sub

    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs)
        Dim pos1 As Vector3
        Dim pos4 As Vector3
        Dim pOffset As Vector3
        Dim angA As Short
        Dim angAux As Short

        ' Menus are ticked every frame before any other drawing, so the later HUD elements are
        ' drawn after them.
        mMenu.Tick(e.Graphics)
        mMenuInteraction.Tick(e.Graphics)
        mMenuOptions.Tick(e.Graphics)

        ' Full-screen tint drawn centered on screenCenterPos at alpha 75. The color follows
        ' bIsNiko, bIsJohnny or bIsLuis, in that priority, and the fallback reuses the bIsNiko
        ' color.
        If bDrawScreenFill Then
            drawSmoothEffect()
            If bIsNiko Then
                e.Graphics.DrawRectangle(screenCenterPos.X, screenCenterPos.Y, Game.Resolution.Width, Game.Resolution.Height, Color.FromArgb(75, 97, 180, 214))
            ElseIf bIsJohnny Then
                e.Graphics.DrawRectangle(screenCenterPos.X, screenCenterPos.Y, Game.Resolution.Width, Game.Resolution.Height, Color.FromArgb(75, 253, 164, 94))
            ElseIf bIsLuis Then
                e.Graphics.DrawRectangle(screenCenterPos.X, screenCenterPos.Y, Game.Resolution.Width, Game.Resolution.Height, Color.FromArgb(75, 173, 234, 177))
            Else
                e.Graphics.DrawRectangle(screenCenterPos.X, screenCenterPos.Y, Game.Resolution.Width, Game.Resolution.Height, Color.FromArgb(75, 97, 180, 214))
            End If
        End If

        ' Round-map ability arc, hidden while the wheel or menu is up, when control is lost, when
        ' the bar is hidden, when the map is squared, or when playerHealth is negative.
        If playerHealth >= 0 AndAlso bSpecAbilitiesEnabled AndAlso abilityHeadingAux > 0 AndAlso bShowWeaponsWheel = False AndAlso bWasMenuON = False AndAlso bHideAbilityBar = False AndAlso canControlCharacter AndAlso (bSquaredMap = False) Then
            angA = -2
            angAux = CShort(abilityHeadingAux)
            ' Gray track from 0 to 180 degrees in 2-degree steps, 91 short radial lines between
            ' radius 99 and 102, scaled by the width coefficient. The clamp keeps the last step at
            ' exactly 180.
            While angA < 180
                angA += 2
                If angA > 180 Then
                    angA = 180
                End If
                pOffset = Helper.HeadingToDirection(angA)
                pos1 = radarPosition + pOffset * 99.0F * CSng(myNatives.getWidthCoef())
                pos4 = radarPosition + pOffset * 102.0F * CSng(myNatives.getWidthCoef())
                e.Graphics.DrawLine(pos1.X, pos1.Y, pos4.X, pos4.Y, _
                    5.0 * myNatives.getWidthCoef(), Color.FromArgb(255, 50, 50, 50))
            End While

            angA = -2
            ' Yellow fill over the same ring from 0 up to angAux. Example: abilityHeadingAux 90
            ' draws 46 lines (0, 2, ..., 90). An odd value such as 91 ends with a clamped line at
            ' 91.
            While angA < angAux
                angA += 2
                If angA > angAux Then
                    angA = angAux
                End If
                pOffset = Helper.HeadingToDirection(angA)
                pos1 = radarPosition + pOffset * 99.0F * CSng(myNatives.getWidthCoef())
                pos4 = radarPosition + pOffset * 102.0F * CSng(myNatives.getWidthCoef())
                e.Graphics.DrawLine(pos1.X, pos1.Y, pos4.X, pos4.Y, _
                    5.0 * myNatives.getWidthCoef(), Color.Yellow)
            End While
        End If

        ' Squared-map bars, all drawn along the bottom edge of the radar (radarPosition.Y plus
        ' half radarSize.Y). Each pairs a background line with a foreground line whose end X is
        ' computed elsewhere.
        If bSquaredMap AndAlso playerHealth >= 0 AndAlso bShowWeaponsWheel = False AndAlso bWasMenuON = False AndAlso canControlCharacter Then
            If bDrawMapBorders Then
                drawSquaredBorders(e.Graphics, 1.0, barHeight, Color.FromArgb(200, 0, 0, 0))
            End If

            If bDrawHealthBar Then
                e.Graphics.DrawLine(healthBarStartPos, radarPosition.Y + radarSize.Y * 0.5, healthBarEndPosBackG, radarPosition.Y + radarSize.Y * 0.5, barHeight, healthBarBackColor)
                ' The health foreground is skipped at zero alpha, but healthBarColor itself
                ' carries the color drawn.
                If healthBarAlpha > 0 Then
                    e.Graphics.DrawLine(healthBarStartPos, radarPosition.Y + radarSize.Y * 0.5, healthBarEndPos, radarPosition.Y + radarSize.Y * 0.5, barHeight, healthBarColor)
                End If
                If barDamageAlpha > 0 Then
                    ' Damage flash from the current health end to barDamageAmount, in red with the
                    ' fading alpha barDamageAlpha.
                    e.Graphics.DrawLine(healthBarEndPos, radarPosition.Y + radarSize.Y * 0.5, barDamageAmount, radarPosition.Y + radarSize.Y * 0.5, barHeight, Color.FromArgb(barDamageAlpha, 208, 70, 62))
                End If
            End If

            If bDrawArmorBar Then
                e.Graphics.DrawLine(armorBarStartPos, radarPosition.Y + radarSize.Y * 0.5, armorBarEndPosBackG, radarPosition.Y + radarSize.Y * 0.5, barHeight, Color.FromArgb(255, 21, 56, 73))
                e.Graphics.DrawLine(armorBarStartPos, radarPosition.Y + radarSize.Y * 0.5, armorBarEndPos, radarPosition.Y + radarSize.Y * 0.5, barHeight, Color.FromArgb(255, 79, 154, 201))
            End If

            If bDrawEspecialAbilityBar Then
                e.Graphics.DrawLine(abilityBarStartPos, radarPosition.Y + radarSize.Y * 0.5, abilityBarEndPosBackG, radarPosition.Y + radarSize.Y * 0.5, barHeight, Color.FromArgb(255, 127, 98, 32))
                e.Graphics.DrawLine(abilityBarStartPos, radarPosition.Y + radarSize.Y * 0.5, abilityBarEndPos, radarPosition.Y + radarSize.Y * 0.5, barHeight, Color.FromArgb(255, 210, 174, 66))
            End If
        End If

        ' The wheel is drawn only after the weapon texture dictionary flag clears and while the
        ' wheel is open.
        If bLoadWeaponTxd = False AndAlso bShowWeaponsWheel Then
            Dim pos2 As Vector3
            Dim pos3 As Vector3
            Dim mDir As Vector3
            Dim iconB As TWeaponIcons

            For Each iconB In WeaponIconList
                ' Parachute icons sit on an outer ring (radius 325) and show only when
                ' playerWithParachute is set. They have no background, hover state or ammo text.
                If iconB.bParachute Then
                    If playerWithParachute Then
                        pos3 = screenCenterPos + Helper.HeadingToDirection(Helper.RadianToDegree(iconB.backg_rotation) - 90.0F) * 325.0F * CSng(myNatives.getWidthCoef())
                        e.Graphics.DrawSprite(iconB.weaponType(iconB.actualTypeIndex).txt, pos3.X, pos3.Y, 256 * myNatives.getWidthCoef() * 0.8, 128 * myNatives.getHeightCoef() * 0.8, 0.0F, Color.FromArgb(255, 150, 150, 150))
                    End If
                Else
                    ' Ordinary icons sit at radius 190, with the selection frame 2 units further
                    ' in at 188. The ring angle comes from backg_rotation in radians, shifted by
                    ' -90 degrees.
                    pos3 = screenCenterPos + Helper.HeadingToDirection(Helper.RadianToDegree(iconB.backg_rotation) - 90.0F) * 190.0F * CSng(myNatives.getWidthCoef())
                    pos2 = screenCenterPos + Helper.HeadingToDirection(Helper.RadianToDegree(iconB.backg_rotation) - 90.0F) * 188.0F * CSng(myNatives.getWidthCoef())

                    e.Graphics.DrawSprite(iconB.txtBackGround, pos3.X, pos3.Y, 144 * myNatives.getWidthCoef(), 219 * myNatives.getWidthCoef(), iconB.backg_rotation, Color.FromArgb(255, 255, 255, 255))

                    ' An icon is hovered when the pointer heading is within min_diff of its
                    ' heading, or of heading_aux when that is set (greater than -1). This gives an
                    ' icon a second angle to match.
                    If (System.Math.Abs(weaponSelHeading - iconB.heading) < iconB.min_diff) OrElse (iconB.heading_aux > -1.0 AndAlso System.Math.Abs(weaponSelHeading - iconB.heading_aux) < iconB.min_diff) Then
                        If iconB.bActualGunType Then
                            e.Graphics.DrawSprite(txtBackGround_Sel, pos2.X, pos2.Y, 144 * myNatives.getWidthCoef(), 219 * myNatives.getWidthCoef(), iconB.backg_rotation, Color.FromArgb(255, 255, 255, 255))
                        End If
                        e.Graphics.DrawSprite(txtBackGround_actual, pos3.X, pos3.Y, 144 * myNatives.getWidthCoef(), 219 * myNatives.getWidthCoef(), iconB.backg_rotation)

                        e.Graphics.DrawSprite(iconB.weaponType(iconB.actualTypeIndex).txt, pos3.X, pos3.Y, 256 * myNatives.getWidthCoef(), 128 * myNatives.getHeightCoef(), 0.0F)

                        ' Clicks only when the hovered icon differs from the one stored last
                        ' frame. Holding the pointer on one icon therefore plays the sound once.
                        If bEnableSounds AndAlso (iconB.Equals(tmpWeaponIcon) = False) Then
                            soundWSelClick.play(True)
                        End If
                        tmpWeaponIcon = iconB
                    Else
                        If iconB.bActualGunType Then
                            e.Graphics.DrawSprite(txtBackGround_Sel, pos2.X, pos2.Y, 144 * myNatives.getWidthCoef(), 219 * myNatives.getWidthCoef(), iconB.backg_rotation, Color.FromArgb(255, 255, 255, 255))
                        End If
                        ' Non-hovered icons are drawn smaller (200x100 against 256x128) and
                        ' grayed.
                        e.Graphics.DrawSprite(iconB.weaponType(iconB.actualTypeIndex).txt, pos3.X, pos3.Y, 200 * myNatives.getWidthCoef(), 100 * myNatives.getHeightCoef(), 0.0F, Color.FromArgb(255, 200, 200, 200))
                    End If

                    ' With clip display, ammo shows as clip/rest. Example: ammo 120 and ammoInClip
                    ' 30 gives "30/90". Without it, only the total is shown.
                    If iconB.weaponType(iconB.actualTypeIndex).bShowAmmo AndAlso iconB.weaponType(iconB.actualTypeIndex).bShowAmmoInClip Then
                        e.Graphics.DrawText(iconB.weaponType(iconB.actualTypeIndex).ammoInClip & "/" & (iconB.weaponType(iconB.actualTypeIndex).ammo - iconB.weaponType(iconB.actualTypeIndex).ammoInClip), iconB.positionAmmo.X * myNatives.getWidthCoef(), iconB.positionAmmo.Y * myNatives.getHeightCoef(), Color.White, tmpFont)
                    ElseIf iconB.weaponType(iconB.actualTypeIndex).bShowAmmo Then
                        e.Graphics.DrawText("" & iconB.weaponType(iconB.actualTypeIndex).ammo, iconB.positionAmmo.X * myNatives.getWidthCoef(), iconB.positionAmmo.Y * myNatives.getHeightCoef(), Color.White, tmpFont)
                    End If

                    ' The hovered icon's name is centered in a 100x100 box above screen center.
                    ' When the slot has more than one weapon type, a 1-based counter such as "< 2
                    ' / 3 >" is shown 50 px lower.
                    If Exists(tmpWeaponIcon) AndAlso iconB.Equals(tmpWeaponIcon) Then
                        tmpRect.X = (screenCenterPos.X - 50)
                        tmpRect.Y = (screenCenterPos.Y - 100)
                        tmpRect.Width = 100.0F
                        tmpRect.Height = 100.0F
                        e.Graphics.DrawText(iconB.weaponType(iconB.actualTypeIndex).name, tmpRect, TextAlignment.Center Or TextAlignment.VerticalCenter Or TextAlignment.WordBreak, Color.White, tmpFont)

                        If iconB.weaponType.Count > 1 Then
                            tmpRect.Y = (screenCenterPos.Y - 50)
                            e.Graphics.DrawText("< " & (iconB.actualTypeIndex + 1) & " / " & iconB.weaponType.Count & " >", tmpRect, TextAlignment.Center Or TextAlignment.VerticalCenter Or TextAlignment.WordBreak, Color.White, tmpFont)
                        End If
                    End If
                End If
            Next

            ' Arrow placed 130 units from the center toward MouseFake_Pos and rotated to that
            ' direction's heading. The same position as screenCenterPos gives a zero vector to
            ' normalize.
            mDir = Vector3.Normalize(MouseFake_Pos - screenCenterPos)
            pos3 = screenCenterPos + mDir * 130.0F * CSng(myNatives.getHeightCoef())
            e.Graphics.DrawSprite(txtArrow, pos3.X, pos3.Y - 10.0 * myNatives.getHeightCoef(), 32.0 * myNatives.getWidthCoef(), 32.0 * myNatives.getHeightCoef(), Helper.DegreeToRadian(Helper.DirectionToHeading(mDir)), Color.White)
        End If

        DisplayMessage.Tick(e)

        ' Busted and wasted art share one center point, and both are drawn if both flags are set.
        If bUseTextures Then
            If bFirstDraw Then
                bFirstDraw = False
            End If

            If bDrawBustedTxt Then
                e.Graphics.DrawSprite(txtBusted, texturesCenterX, texturesCenterY, 700 * myNatives.getWidthCoef(), 250 * myNatives.getHeightCoef(), 0.0F)
            End If

            If bDrawWastedTxt Then
                e.Graphics.DrawSprite(txtWasted, texturesCenterX, texturesCenterY, 700 * myNatives.getWidthCoef(), 250 * myNatives.getHeightCoef(), 0.0F)
            End If
        End If

        ' Portrait stack at the same reference spot: the selection frame chosen by bDrawNiko,
        ' bDrawLuis or bDrawJohnny (multiplayer fallback), then the current-character overlay. An
        ' actualInfo matching none of the three shared infos draws no overlay.
        If bDrawTextures AndAlso bDrawChars Then
            If bDrawNiko Then
                drawSpriteAux(e, NikoSel, 1600 - 80, 900, 235, 235, 0, Color.White, True)
            ElseIf bDrawLuis Then
                drawSpriteAux(e, LuisSel, 1600 - 80, 900, 235, 235, 0, Color.White, True)
            ElseIf bDrawJohnny Then
                drawSpriteAux(e, JohnnySel, 1600 - 80, 900, 235, 235, 0, Color.White, True)
            Else
                drawSpriteAux(e, MPSel, 1600 - 80, 900, 235, 235, 0, Color.White, True)
            End If

            If actualInfo IsNot Nothing Then
                If actualInfo.Equals(NikoInfo) Then
                    drawSpriteAux(e, actual_Niko, 1600 - 80, 900, 235, 235, 0, Color.White, True)
                ElseIf actualInfo.Equals(LuisInfo) Then
                    drawSpriteAux(e, actual_Luis, 1600 - 80, 900, 235, 235, 0, Color.White, True)
                ElseIf actualInfo.Equals(JohnnyInfo) Then
                    drawSpriteAux(e, actual_Johnny, 1600 - 80, 900, 235, 235, 0, Color.White, True)
                End If
            Else
                drawSpriteAux(e, actual_mp, 1600 - 80, 900, 235, 235, 0, Color.White, True)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shared caption helper. It draws a translucent black band, centered at reference X 840 and
    ''' 1680 wide, under the text line, 11 units below y. The text is drawn twice: blue offset by 2
    ''' as a shadow, then white on top.
    ''' </summary>
    Public Shared Sub drawTextWithEffect(ByVal e As GraphicsEventArgs, ByVal text As String, ByVal x As Double, ByVal y As Double)
        e.Graphics.DrawRectangle(840 * myNatives.getWidthCoef(), (y + 11) * myNatives.getHeightCoef(), 1680 * myNatives.getWidthCoef(), 29 * myNatives.getHeightCoef(), Color.FromArgb(100, 0, 0, 0))
        e.Graphics.DrawText(text, (x + 2) * myNatives.getWidthCoef(), (y + 2) * myNatives.getHeightCoef(), Color.Blue)
        e.Graphics.DrawText(text, x * myNatives.getWidthCoef(), y * myNatives.getHeightCoef(), Color.White)
    End Sub

    ''' <summary>
    ''' Waits by wall-clock time in 5 ms script waits, so the game keeps running while the calling
    ''' routine pauses. time is a Short, so one call covers at most 32767 ms.
    ''' </summary>
    Private Sub waitEx(ByVal time As Short)
        Dim n As DateTime
        Dim ts As TimeSpan
        n = Now
        ts = Now.Subtract(n)
        Do While (ts.TotalMilliseconds < time)
            Wait(5)
            ts = Now.Subtract(n)
        Loop
    End Sub
End Class
