Imports GTA
Imports GTA.Native
Imports System.Drawing

Partial Public Class V_Style
    Inherits Script

    Private Sub increaseAbility(ByVal amount As Double)
        ' issue 6
    End Sub

    Private Sub MichaelAbilityTick()
        ' issue 6
    End Sub

    Private Sub FranklinAbilityTick()
        ' issue 6
    End Sub

    Private Sub TrevorAbilityTick()
        ' issue 6
    End Sub

    Private Sub victimsTick()
        ' issue 6
    End Sub

    Private Sub drawSmoothEffect()
        ' issue 6
    End Sub

    Private Sub shouldDrawScreenFillers()
        ' issue 6
    End Sub

    Private Sub jumpTrickTick()
        ' issue 6
    End Sub

    Partial Private Class SomeNativeCalls
        Public Sub securePlayAnim(ByVal p As Ped, ByVal animSet As AnimationSet, ByVal animName As String, ByVal speed As Single, ByVal flags As AnimationFlags)
            ' issue 6
        End Sub

        Public Sub setAnimSpeed(ByVal p As Ped, ByVal animSetName As String, ByVal animName As String, ByVal speed As Single)
            ' issue 6
        End Sub

        Public Sub scarePeds(ByVal pos As Vector3, ByVal radius As Single, ByVal mode As Integer)
            ' issue 6
        End Sub
    End Class

End Class
