Imports GTA
Imports GTA.Native

Partial Public Class V_Style
    Inherits Script

    Private bPlayerDied As Boolean
    Private timeDied As DateTime
    Private posDied As Vector3

    ''' <summary>
    ''' Once the player's health falls to 0, WASTED shows for 3 s; then, behind a fade, he is back
    ''' alive at the hospital nearest to where he died, with full health and no wanted level.
    ''' </summary>
    Private Sub deathTick()
        If bPlayerDied = False Then
            If Player.Character.Health > 0 Then Return
            bPlayerDied = True
            timeDied = Now
            posDied = Player.Character.Position
            bDrawWastedTxt = True
        ElseIf Now.Subtract(timeDied).TotalSeconds > 3 Then
            Game.FadeScreenOut(500, True)
            Dim hospital As Vector3 = hospitalPoints(0)
            For Each hp As Vector3 In hospitalPoints
                If hp.DistanceTo(posDied) < hospital.DistanceTo(posDied) Then hospital = hp
            Next
            Player.Character.Position = hospital
            Player.Character.Health = playerMaxHealth
            Native.Function.Call("CLEAR_WANTED_LEVEL", Player)
            bDrawWastedTxt = False
            bPlayerDied = False
            Game.FadeScreenIn(500, True)
        End If
    End Sub

    Private Sub arrestTick()
        bDrawBustedTxt = Native.Function.Call(Of Boolean)("IS_PLAYER_BEING_ARRESTED")
    End Sub

End Class
