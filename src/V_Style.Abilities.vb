Imports GTA
Imports GTA.Native

Partial Public Class V_Style
    Inherits Script

    ' Each character's ability is toggled on its own; the charge (abilityHeadingAux) is shared.
    Private bNikoAbilityOn, bLuisAbilityOn, bJohnnyAbilityOn As Boolean
    Private bAbilitySlowMotion As Boolean
    Private johnnyLastHealth As Integer
    Private victimsList As New List(Of Ped)
    Private bJumpWasDown As Boolean

    ''' <summary>
    ''' The charge stays within 0 to 180 (a full arc); a negative amount drains it.
    ''' </summary>
    Private Sub increaseAbility(ByVal amount As Double)
        abilityHeadingAux = abilityHeadingAux + amount
        If abilityHeadingAux > 180 Then abilityHeadingAux = 180
        If abilityHeadingAux < 0 Then abilityHeadingAux = 0
    End Sub

    ''' <summary>
    ''' The part the three abilities share. The ability key turns it on or off while charge is left;
    ''' it goes off when the charge runs out or abilities are off. While on and in use (bUse) it
    ''' drains 0.3 a frame and keeps the screen tint. Returns whether it is in use this frame.
    ''' </summary>
    Private Function abilityInUse(ByRef bOn As Boolean, ByVal bUse As Boolean) As Boolean
        If bAbilityKeyPressed AndAlso abilityHeadingAux > 0 Then bOn = Not bOn
        If bSpecAbilitiesEnabled = False OrElse abilityHeadingAux <= 0 Then bOn = False
        If bOn AndAlso bUse Then
            increaseAbility(-0.3)
            bDrawScreenFill = True
            timeKeepDrawScreenFill = Now
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Slows time while bSlow; time is given back once, when the ability stops, so other slow
    ''' time (weapon wheel, switch) is left alone.
    ''' </summary>
    Private Sub abilitySlowMotion(ByVal bSlow As Boolean)
        If bSlow Then
            Game.TimeScale = 0.3
            bAbilitySlowMotion = True
        ElseIf bAbilitySlowMotion Then
            Game.TimeScale = 1
            bAbilitySlowMotion = False
        End If
    End Sub

    ' Niko: slow motion while aiming.
    Private Sub MichaelAbilityTick()
        If bIsNiko Then abilitySlowMotion(abilityInUse(bNikoAbilityOn, bAiming))
    End Sub

    ' Luis: slow motion while driving.
    Private Sub FranklinAbilityTick()
        If bIsLuis Then abilitySlowMotion(abilityInUse(bLuisAbilityOn, myNatives.getPedSeat(Player.Character) = VehicleSeat.Driver))
    End Sub

    ''' <summary>
    ''' Johnny's rage: while on, half of the health lost since the last frame is given back.
    ''' </summary>
    Private Sub TrevorAbilityTick()
        If bIsJohnny = False Then Return
        Dim h As Integer = Player.Character.Health
        If abilityInUse(bJohnnyAbilityOn, True) AndAlso h < johnnyLastHealth Then
            h = h + (johnnyLastHealth - h) \ 2
            Player.Character.Health = h
        End If
        johnnyLastHealth = h
    End Sub

    ''' <summary>
    ''' Every 200 ms: each ped within 50 that is dead is noted once; those found within 2 s of the
    ''' player's last shot are his victims and add 10 charge each.
    ''' </summary>
    Private Sub victimsTick()
        victimsList.RemoveAll(Function(p) Not Exists(p))
        For Each p As Ped In World.GetPeds(Player.Character.Position, 50.0F)
            If Exists(p) AndAlso p <> Player.Character AndAlso p.Health <= 0 AndAlso victimsList.Contains(p) = False Then
                victimsList.Add(p)
                If Now.Subtract(timeSinceLastShot).TotalMilliseconds < 2000 Then increaseAbility(10)
            End If
        Next
    End Sub

    ' A faint dark layer under the ability tint.
    Private Sub drawSmoothEffect()
        Native.Function.Call("DRAW_RECT", 0.5, 0.5, 1.0, 1.0, 0, 0, 0, 40)
    End Sub

    ' The punch loops block the frame, so they draw the backdrop themselves when it is asked for.
    Private Sub shouldDrawScreenFillers()
        If bScreenFill Then drawScreenFillers(False, False)
    End Sub

    ''' <summary>
    ''' A jump pressed while sprinting on foot and moving faster than 1 gets one push forward and up.
    ''' </summary>
    Private Sub jumpTrickTick()
        Dim bJump As Boolean = Game.isGameKeyPressed(GameKey.Jump)
        If bJump AndAlso bJumpWasDown = False AndAlso Game.isGameKeyPressed(GameKey.Sprint) AndAlso Exists(Player.Character.CurrentVehicle) = False AndAlso Player.Character.Velocity.Length() > 1 Then
            Player.Character.ApplyForce(Player.Character.Direction * 3.0F + Vector3.WorldUp * 2.0F)
        End If
        bJumpWasDown = bJump
    End Sub

    Partial Private Class SomeNativeCalls
        ' Requests the set and waits until it is loaded before playing.
        Public Sub securePlayAnim(ByVal p As Ped, ByVal animSet As AnimationSet, ByVal animName As String, ByVal speed As Single, ByVal flags As AnimationFlags)
            [Function].Call("REQUEST_ANIMS", animSet.Name)
            While [Function].Call(Of Boolean)("HAVE_ANIMS_LOADED", animSet.Name) = False
                waitEx(5)
            End While
            p.Animation.Play(animSet, animName, speed, flags)
        End Sub

        Public Sub setAnimSpeed(ByVal p As Ped, ByVal animSetName As String, ByVal animName As String, ByVal speed As Single)
            [Function].Call("SET_CHAR_ANIM_SPEED", p, animSetName, animName, speed)
        End Sub

        ''' <summary>
        ''' Peds on foot within radius of pos flee the player; cops and peds with a pistol, Desert
        ''' Eagle or shotgun (who fight back) keep their task. Mode 1 (flee) is the only one used.
        ''' </summary>
        Public Sub scarePeds(ByVal pos As Vector3, ByVal radius As Single, ByVal mode As Integer)
            Dim pl As Ped = Game.LocalPlayer.Character
            For Each p As Ped In World.GetPeds(pos, radius)
                If Exists(p) AndAlso p <> pl AndAlso p.Health > 0 AndAlso Exists(p.CurrentVehicle) = False AndAlso p.PedType <> PedType.Cop Then
                    If p.Weapons.Glock.Ammo <= 0 AndAlso p.Weapons.DesertEagle.Ammo <= 0 AndAlso p.Weapons.BasicShotgun.Ammo <= 0 Then
                        p.Task.FleeFromChar(pl)
                    End If
                End If
            Next
        End Sub
    End Class

End Class
