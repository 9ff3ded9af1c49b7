Public Class WeaponTests

    ''' <summary>With a Glock, a Desert Eagle and a shotgun, holds the wheel key and points the mouse at the pistols slot.</summary>
    Private Function OpenOnPistols() As V_Style
        Dim s As V_Style = StartScript()
        Player().Weapons.Glock.Ammo = 60
        Player().Weapons.Glock.AmmoInClip = 12
        Player().Weapons.DesertEagle.Ammo = 30
        Player().Weapons.BasicShotgun.Ammo = 8
        Host.Hold("Tab")
        Host.MouseDX = 92 : Host.MouseDY = -38
        Frames(s, 2)
        Return s
    End Function

    <Fact> Public Sub HeldKeySlowsTimeAndDrawsSlotsSelectionNameVariantsAmmoAndParachuteOnlyWhenCarried()
        Dim s As V_Style = OpenOnPistols()
        Assert.True(Game.TimeScale < 1)
        ' Six slot circles are drawn, and the sprite right after circle_actual is the highlighted
        ' weapon's picture at a fixed position and size.
        Assert.Equal(6, Host.LastDraws.Where(Function(l) l.StartsWith("Sprite circle_v2")).Count())
        Dim i As Integer = Host.LastDraws.FindIndex(Function(l) l.StartsWith("Sprite circle_actual"))
        Assert.StartsWith("Sprite glock 1015.54,452.29 256x128", Host.LastDraws(i + 1))
        ' The Glock shows variant 1 of 2 and "12/48": 60 rounds with 12 in the clip give 12 and 60
        ' - 12 = 48. The shotgun shows its 8.
        Assert.True(Drew("Text ""Glock""") AndAlso Drew("""< 1 / 2 >""") AndAlso Drew("""12/48""") AndAlso Drew("Text ""8"""))
        Assert.False(Drew("parachute"))
        Player().Weapons(Weapon.Parachute).Ammo = 1
        ' Resetting timer200ms lets the newly carried parachute be drawn after a single frame.
        SetF(s, "timer200ms", DateTime.MinValue)
        Host.Frame(s)
        Assert.True(Drew("Sprite parachute"))
    End Sub

    <Fact> Public Sub VariantKeyCyclesReleaseSelectsAndReopeningReturnsToTheLastVariantWithAmmo()
        Dim s As V_Style = OpenOnPistols()
        ' One Q press, held for a frame and released for the next, moves to variant 2 of 2.
        Host.Hold("Q") : Host.Frame(s) : Host.Release("Q") : Host.Frame(s)
        Assert.True(Drew("Text ""Desert Eagle""") AndAlso Drew("""< 2 / 2 >"""))
        Host.Release("Tab") : Host.Frame(s)
        ' Releasing Tab selects the shown variant, checked by weapon number, and gives back time
        ' and camera controls.
        Assert.True(Player().Weapons.Current = CType(9, Weapon))
        Assert.Equal(1.0F, Game.TimeScale)
        Assert.Equal("SET_GAME_CAMERA_CONTROLS_ACTIVE(1)", Host.Natives.Last(Function(n) n.StartsWith("SET_GAME_CAMERA")))

        Player().Weapons.Glock.Ammo = 0
        Host.Hold("Tab") : Host.Frame(s)
        ' Q wraps from variant 2 back to the Glock, but the Glock now has no ammo, so reopening
        ' shows the Desert Eagle instead.
        Host.Hold("Q") : Host.Frame(s) : Host.Release("Q") : Host.Frame(s)
        Assert.True(Drew("Text ""Glock"""))
        Host.Release("Tab") : Host.Frame(s)
        Host.Hold("Tab") : Host.Frame(s)
        Assert.True(Drew("Text ""Desert Eagle"""))
    End Sub

    <Fact> Public Sub EntriesFollowThePlayersAmmoAndTheCurrentWeaponsSlot()
        Dim s As V_Style = StartScript()
        Player().Weapons.MP5.Ammo = 90
        Player().Weapons.MP5.AmmoInClip = 30
        Player().Weapons.MP5.Select()
        ' One frame lets the script rebuild its entries from the player's weapons.
        Host.Frame(s)
        Dim mp5 As Object = Nothing, mp5Icon As Object = Nothing
        For Each icon As Object In GetF(s, "WeaponIconList")
            For Each w As Object In GetF(icon, "weaponType")
                ' The entry of type 13 is the MP5's; only its icon may have bActualGunType set.
                If GetF(w, "type") = 13 Then mp5 = w : mp5Icon = icon
            Next
            Assert.Equal(icon Is mp5Icon, CBool(GetF(icon, "bActualGunType")))
        Next
        ' Unlike the wheel text, the entry stores the full 90 rounds beside the clip's 30.
        Assert.Equal("90/30", GetF(mp5, "ammo") & "/" & GetF(mp5, "ammoInClip"))
        Player().Weapons.MP5.AmmoInClip = 5
        Player().Weapons(Weapon.Unarmed).Select()
        Host.Frame(s)
        ' The next frame updates the same entry object in place: clip 5, and the flag cleared once
        ' unarmed.
        Assert.Equal(5S, GetF(mp5, "ammoInClip"))
        Assert.False(GetF(mp5Icon, "bActualGunType"))
    End Sub

    <Fact> Public Sub GunzPutsOnePickupPerConfiguredWeaponInARowInFront()
        Dim s As V_Style = StartScript()
        Host.Console(s, "gunz")
        Assert.Equal(9, Host.Pickups.Count)
        ' The nine pickups sit 1.5 apart along x at y 2, z 0.5: the ninth is at -4.5 + 8 × 1.5 =
        ' 7.5.
        Assert.Equal("w_knife at (-4.50, 2.00, 0.50)", Host.Pickups(0))
        Assert.Equal("w_glock at (-3.00, 2.00, 0.50)", Host.Pickups(1))
        Assert.Equal("w_grenade at (7.50, 2.00, 0.50)", Host.Pickups(8))
        ' A second command adds nine more without removing the first.
        Host.Console(s, "gunz")
        Assert.Equal(18, Host.Pickups.Count)
    End Sub

    <Fact> Public Sub ClickPlaysOnceASlotIsReachedLoopsFadeWithTheirWheelOrMenuAndNothingWithSoundsOff()
        Dim s As V_Style = OpenOnPistols()
        Dim click As Object = GetF(s, "soundWSelClick"), wheelLoop As Object = GetF(s, "soundLoopWSel")
        Assert.Equal(0.1, CDbl(GetF(click, "reader").TotalTime.TotalSeconds), 2)
        ' After the wheel settles on a slot the click has played, the wheel loop is at 100 and the
        ' other loop at 0.
        Frames(s, 7)
        Dim t As DateTime = GetF(click, "timePlayed")
        Assert.NotEqual(DateTime.MinValue, t)
        Assert.Equal("100 0", GetF(wheelLoop, "volume") & " " & GetF(GetF(s, "soundLoop"), "volume"))
        Host.MouseDX = -54 : Host.MouseDY = 130
        ' Reaching another slot plays the click again; staying there for three frames plays none.
        Host.Frame(s)
        Assert.True(GetF(click, "timePlayed") > t)
        t = GetF(click, "timePlayed")
        Frames(s, 3)
        Assert.Equal(t, GetF(click, "timePlayed"))
        Assert.True(Drew("Text ""Shotgun"""))
        Host.Release("Tab")
        ' Eight frames after release the wheel loop has faded to 0.
        Frames(s, 8)
        Assert.Equal(0, GetF(wheelLoop, "volume"))

        ' With sounds off, reopening plays no click and the loop stays silent.
        SetF(s, "bEnableSounds", False)
        Host.Hold("Tab")
        Host.MouseDX = 92 : Host.MouseDY = -38
        Frames(s, 8)
        Assert.True(Drew("Text ""Glock"""))
        Assert.Equal(t, GetF(click, "timePlayed"))
        Assert.Equal(0, GetF(wheelLoop, "volume"))
    End Sub

End Class
