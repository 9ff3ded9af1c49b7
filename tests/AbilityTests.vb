''' <summary>
''' Exercises the script's special abilities: charge gained from peds that die while the player
''' shoots, each character's ability on the CapsLock key, and the punch and sprint-jump extras. Each
''' test starts a script with StartScript and drives it through Host by holding and releasing named
''' keys and stepping frames. It then reads or forces script fields such as abilityHeadingAux, the
''' charge, with GetF and SetF. Draw checks match text in Host.LastDraws, often a colour written as
''' eight hex digits at the end of a line, so they depend on that draw format.
''' </summary>
Public Class AbilityTests

    ''' <summary>
    ''' The full-screen tint line expected while Niko's ability runs; it is matched whole.
    ''' </summary>
    Private Const Blue As String = "Rect 840,525 1680x1050 4b61b4d6"

    ''' <summary>
    ''' A press spans two frames, one with CapsLock held and one after it is released, so the script
    ''' sees both the key going down and the key coming up.
    ''' </summary>
    Private Sub PressAbilityKey(s As V_Style)
        Host.Hold("CapsLock")
        Host.Frame(s)
        Host.Release("CapsLock")
        Host.Frame(s)
    End Sub

    ' The host's part: the player enters melee throwing a jab.
    Private Sub Melee(s As V_Style)
        ' Leaving melee for one frame and then entering it with the jab playing lets the next
        ' frame see a fresh punch start.
        Player().isInMeleeCombat = False
        Host.Frame(s)
        Player().isInMeleeCombat = True
        Player().Animation.Play(New AnimationSet("melee_unarmed_base"), "jab", 1, AnimationFlags.None)
        Host.Frame(s)
    End Sub

    ''' <summary>
    ''' Setting timer200ms to the earliest date makes the next frame count the 200 ms interval as
    ''' elapsed, without waiting in real time.
    ''' </summary>
    Private Sub Tick200ms(s As V_Style)
        SetF(s, "timer200ms", DateTime.MinValue)
        Host.Frame(s)
    End Sub

    <Fact> Public Sub VictimsOfAShotChargeOnceEachUpTo180AndTheArcAndBarShowIt()
        Dim s As V_Style = StartScript()
        ' This ped is already dead before the player shoots, so it must add no charge.
        Dim early As Ped = World.CreatePed(New Model("m_y_bum"), New Vector3(0, 8, 0))
        early.Health = 0
        Tick200ms(s)
        Dim victim As Ped = World.CreatePed(New Model("m_y_thief"), New Vector3(0, 10, 0))
        ' The victim is alive when shooting starts and dies on a later tick; a further tick checks
        ' that its 10 is counted only once.
        Player().isShooting = True
        Tick200ms(s)
        victim.Health = 0
        Tick200ms(s)
        Tick200ms(s)
        Assert.Equal(10.0, GetF(s, "abilityHeadingAux"))
        Assert.Equal(6, Host.LastDraws.Where(Function(l) l.EndsWith("ffffff00")).Count())

        ' 175 plus another victim's 10 would be 185, so 180 shows the cap.
        SetF(s, "abilityHeadingAux", 175.0)
        World.CreatePed(New Model("m_y_thief"), New Vector3(0, 12, 0)).Health = 0
        Tick200ms(s)
        Assert.Equal(180.0, GetF(s, "abilityHeadingAux"))
        ' At 90 of 180 charge the squared-map bar is expected to fill 23.5 pixels, from x 242 to
        ' 265.5.
        SetF(s, "abilityHeadingAux", 90.0)
        SetF(s, "bSquaredMap", True)
        Frames(s, 2)
        Assert.True(Drew("Line 242,1005-265.5,1005 w10 ffd2ae42"))
    End Sub

    <Fact> Public Sub NikoAimingSlowsTimeWithBlueTintUntilChargeRunsOutOrKeyAgain()
        Dim s As V_Style = StartScript()
        SetF(s, "abilityHeadingAux", 50.0)
        Host.Hold("Aim")
        PressAbilityKey(s)
        Assert.Equal(0.3F, Game.TimeScale)
        Assert.True(Drew(Blue))
        PressAbilityKey(s)
        Assert.Equal(1.0F, Game.TimeScale)

        ' With only 3 charge, twelve frames drain it to 0 and the ability ends by itself, putting
        ' the time scale back to 1; eight more frames pass before the tint is checked as gone.
        SetF(s, "abilityHeadingAux", 3.0)
        PressAbilityKey(s)
        Frames(s, 12)
        Assert.Equal(0.0, GetF(s, "abilityHeadingAux"))
        Assert.Equal(1.0F, Game.TimeScale)
        Frames(s, 8)
        Assert.False(Drew(Blue))
    End Sub

    <Fact> Public Sub LuisSlowsTimeWhileDrivingAndJohnnysRageHalvesHealthLost()
        Dim s As V_Style = StartScript(2)
        SetF(s, "abilityHeadingAux", 50.0)
        ' For Luis, on foot the ability leaves the time scale at 1, and it slows time only once he
        ' is driving.
        PressAbilityKey(s)
        Assert.Equal(1.0F, Game.TimeScale)
        Player().Task.WarpIntoVehicle(World.CreateVehicle(New Model("sultan"), Vector3.Zero), VehicleSeat.Driver)
        Host.Frame(s)
        Assert.Equal(0.3F, Game.TimeScale)
        Assert.True(Drew("4badeab1"))

        s = StartScript(1)
        SetF(s, "abilityHeadingAux", 50.0)
        PressAbilityKey(s)
        ' Dropping Johnny to 100 health gives 150, which fits a start of 200: 100 lost, half of it
        ' given back.
        Player().Health = 100
        Host.Frame(s)
        Assert.Equal(150, Player().Health)
        Assert.True(Drew("4bfda45e"))
    End Sub

    <Fact> Public Sub AbilityKeyDoesNothingWithoutChargeWithAbilitiesOffOrForAnotherCharacter()
        Dim s As V_Style = StartScript()
        Host.Hold("Aim")
        ' First a press with no charge, then one with charge while abilities are off; neither may
        ' draw any rect.
        PressAbilityKey(s)
        SetF(s, "abilityHeadingAux", 50.0)
        SetF(s, "bSpecAbilitiesEnabled", False)
        PressAbilityKey(s)
        Assert.False(Drew("Rect"))
        Host.Reset()
        ' A model that is none of the characters: even with charge and Aim held, the key then does
        ' nothing.
        Native.Function.Call("CHANGE_PLAYER_MODEL", Game.LocalPlayer, "m_y_bum")
        s = New V_Style()
        Host.Frame(s)
        SetF(s, "abilityHeadingAux", 50.0)
        Host.Hold("Aim")
        PressAbilityKey(s)
        Assert.Equal(1.0F, Game.TimeScale)
        Assert.False(Drew("Rect"))
    End Sub

    <Fact> Public Sub DirectPunchStrikesThePedNearestAheadArmedFightOthersFleeCopGivesWanted2()
        Dim s As V_Style = StartScript()
        Dim cop As Ped = World.CreatePed(New Model("m_y_cop"), New Vector3(0, 0.6, 0))
        ' Assuming the player stands at the origin facing +Y, the bum 0.5 behind is nearer than
        ' the cop 0.6 ahead, so the punch target has to depend on facing, not on distance alone.
        Dim behind As Ped = World.CreatePed(New Model("m_y_bum"), New Vector3(0, -0.5, 0))
        Dim armed As Ped = World.CreatePed(New Model("m_y_thief"), New Vector3(3, -3, 0))
        armed.Weapons.Glock.Ammo = 30
        Melee(s)
        Assert.InRange(cop.Health, -9, 50)
        Assert.True(cop.isRagdoll)
        Assert.Equal(100, behind.Health)
        Assert.Equal(2, Game.LocalPlayer.WantedLevel)
        Assert.Equal("FightAgainst player", armed.LastTask)
        Assert.Equal("FleeFromChar player", behind.LastTask)
        ' One punch that lands adds 0.5 charge.
        Assert.Equal(0.5, GetF(s, "abilityHeadingAux"))
    End Sub

    <Fact> Public Sub PunchWithNoTargetDoesNothingAndIsDroppedAfterTwoSecondsOfDashing()
        Dim s As V_Style = StartScript()
        Melee(s)
        ' With nobody in reach, no uppercut native is called and the player gets no push.
        Assert.DoesNotContain(Host.Natives, Function(n) n.Contains("uppercut_r"))
        Assert.Equal(Vector3.Zero, Player().LastForce)

        Dim far As Ped = World.CreatePed(New Model("m_y_bum"), New Vector3(0, 3, 0))
        Dim started As DateTime = Now
        Melee(s)
        ' A ped 3 ahead is never reached; the dash is expected to give up only after at least two
        ' seconds.
        Assert.True(Now.Subtract(started).TotalSeconds >= 2)
        Assert.Equal(100, far.Health)
        Assert.DoesNotContain(Host.Natives, Function(n) n.Contains("uppercut_r"))
    End Sub

    <Fact> Public Sub JumpWhileSprintingGetsOnePushButNotStandingOrInAVehicle()
        Dim s As V_Style = StartScript()
        Host.Hold("Sprint")
        Host.Hold("Jump")
        Host.Frame(s)
        ' Sprint and Jump while standing still give no push at all.
        Assert.Equal(Vector3.Zero, Player().Velocity)
        Host.Release("Jump")
        Host.Frame(s)
        Player().Velocity = New Vector3(0, 6, 0)
        Host.Hold("Jump")
        Frames(s, 3)
        ' Moving at 6 along +Y, three held frames of Jump add one push of 3 forward and 2 up, not
        ' three pushes.
        Assert.True(New Vector3(0, 9, 2) = Player().Velocity)
        Host.Release("Jump")
        Host.Frame(s)
        Player().Task.WarpIntoVehicle(World.CreateVehicle(New Model("sultan"), Vector3.Zero), VehicleSeat.Driver)
        Player().Velocity = New Vector3(0, 6, 0)
        Host.Hold("Jump")
        Host.Frame(s)
        ' Inside a vehicle, the same keys leave the velocity unchanged.
        Assert.Equal(New Vector3(0, 6, 0), Player().Velocity)
    End Sub

End Class
