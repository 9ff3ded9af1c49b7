''' <summary>
''' Checks the death and arrest screens: after dying the wasted sprite shows, then the player is put
''' at the nearest of the script's hospitalPoints with 200 health and no wanted level; busted is
''' drawn only while Host.Arrested is set.
''' </summary>
Public Class DeathTests

    <Fact> Public Sub WastedThenBackAtTheNearestHospitalWithFullHealthAndNoWantedLevel()
        ' Two death spots, so the nearest-hospital choice is checked at two places.
        For Each died As Vector3 In {New Vector3(-140, -120, 0), New Vector3(100, 160, 0)}
            Dim s As V_Style = StartScript()
            Dim hospitals As List(Of Vector3) = GetF(GetType(V_Style), "hospitalPoints")
            Player().Position = died
            Game.LocalPlayer.WantedLevel = 3
            Player().Health = 0
            Frames(s, 2)
            Assert.True(Drew("Sprite wasted"))
            Dim started As DateTime = Now
            ' Real clock time is waited, because the respawn delay is timed, not counted in
            ' frames.
            While Now.Subtract(started).TotalSeconds < 3.5
                Host.Frame(s)
            End While
            Assert.False(Drew("Sprite wasted"))
            Assert.Equal(hospitals.OrderBy(Function(h) h.DistanceTo(died)).First(), Player().Position)
            Assert.Equal(200, Player().Health)
            Assert.Equal(0, Game.LocalPlayer.WantedLevel)
        Next
    End Sub

    <Fact> Public Sub BustedIsDrawnWhileTheGameReportsAnArrest()
        Dim s As V_Style = StartScript()
        Host.Arrested = True
        SetF(s, "timer200ms", DateTime.MinValue)
        Host.Frame(s)
        Assert.True(Drew("Sprite busted"))
        Host.Arrested = False
        SetF(s, "timer200ms", DateTime.MinValue)
        Host.Frame(s)
        Assert.False(Drew("Sprite busted"))
    End Sub

End Class
