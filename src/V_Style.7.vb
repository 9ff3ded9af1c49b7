Imports GTA
Imports GTA.Native
Imports System.Drawing

Partial Public Class V_Style
    Inherits Script

    Private Sub checkMouseMoveForCharSelection()
        ' issue 3
    End Sub

    Private Sub drawScreenFillers(ByVal a As Boolean, ByVal b As Boolean)
        ' issue 3
    End Sub

    Private Sub changeTimecycle()
        ' issue 3
    End Sub

    Private Sub clearTimecycle()
        ' issue 3
    End Sub

    Private Sub switchChar(ByVal toNiko As Boolean, ByVal toLuis As Boolean, ByVal toJohnny As Boolean, ByVal toNormal As Boolean, ByVal flag As Boolean)
        ' issue 3
    End Sub

    Private Function checkCamera(ByVal cam As Camera) As Boolean
        ' issue 3
    End Function

End Class
