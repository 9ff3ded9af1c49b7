Imports GTA
Imports GTA.Native
Imports System.IO
Imports NAudio.Wave

Partial Public Class V_Style
    Inherits Script

    Private Sub loadWeaponWheel()
        ' issue 5
    End Sub

    Private Sub weaponWheelTick()
        ' issue 5
    End Sub

    Private Sub multipleGunsTick()
        ' issue 5
    End Sub

    Partial Private Class SomeNativeCalls
        Public weaponsConfig As New List(Of TWeaponsCfg)

        Public Class TWeaponsCfg
            Public mModel As Model
        End Class

        Public Sub LoadWeaponCfg()
            ' issue 5
        End Sub

        Public Class NIBSoundPlayer
            Public Sub New(ByVal sFile As String)
                ' issue 5
            End Sub

            Public Sub play(ByVal restart As Boolean)
                ' issue 5
            End Sub
        End Class

        Public Class NIBSoundLoop
            Public Sub New(ByVal sFile As String, ByVal isOpen As Func(Of Boolean))
                ' issue 5
            End Sub

            Public Sub loopTick(ByVal stepSize As Integer)
                ' issue 5
            End Sub
        End Class
    End Class

End Class
