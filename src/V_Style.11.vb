Imports GTA
Imports GTA.Native

Partial Public Class V_Style
    Inherits Script

    Private Sub deathTick()
        ' issue 7
    End Sub

    Private Sub arrestTick()
        ' issue 7
    End Sub

End Class
