Imports GTA
Imports GTA.Native
Imports System.IO
Imports NAudio.Wave

Partial Public Class V_Style
    Inherits Script

    ''' <summary>
    ''' Builds the wheel from weapons.txt: one icon per slot in use, the slots every 45 degrees on a
    ''' circle of 190 around the centre of the 1680 x 1050 layout, and the parachute icon further out
    ''' at the top. bLoadWeaponTxd stays True if an icon fails to load, so the wheel is not drawn.
    ''' </summary>
    Private Sub loadWeaponWheel()
        bLoadWeaponTxd = True
        WeaponIconList = New List(Of TWeaponIcons)
        Dim slotIcon(7) As TWeaponIcons
        myNatives.LoadWeaponCfg()
        For Each cfg As SomeNativeCalls.TWeaponsCfg In myNatives.weaponsConfig
            If slotIcon(cfg.slot) Is Nothing Then slotIcon(cfg.slot) = newWeaponIcon(202.5 + 45 * cfg.slot, 190)
            slotIcon(cfg.slot).addWeapon(cfg.weaponInt, cfg.sName, sFilesPath & "weapon icons\" & cfg.sFile, cfg.bShowAmmo, cfg.bShowAmmoInClip)
        Next
        Dim parachuteIcon As TWeaponIcons = newWeaponIcon(180, 325)
        parachuteIcon.bParachute = True
        parachuteIcon.addWeapon(Weapon.Parachute, "Parachute", sFilesPath & "weapon icons\parachute.png", False, False)
        bLoadWeaponTxd = False
    End Sub

    ''' <summary>
    ''' An icon at that heading and distance from the centre (reference layout). The drawing places
    ''' it by backg_rotation, which is its heading plus 90 degrees, in radians.
    ''' </summary>
    Private Function newWeaponIcon(ByVal heading As Double, ByVal radius As Double) As TWeaponIcons
        Dim pos As Vector3 = New Vector3(840, 525, 0) + Helper.HeadingToDirection(heading) * radius
        Dim icon As New TWeaponIcons(pos)
        icon.backg_rotation = Helper.DegreeToRadian(icon.heading + 90)
        icon.positionAmmo = pos + New Vector3(-20, 40, 0)
        WeaponIconList.Add(icon)
        Return icon
    End Function

    ''' <summary>
    ''' While the wheel key is held: slow time, camera controls off, the fake cursor follows the mouse
    ''' within 100 pixels of the centre and its heading picks the slot; the variant key cycles the
    ''' selected slot. On release the selected slot's weapon is taken and time restored.
    ''' </summary>
    Private Sub weaponWheelTick()
        If bWeaponWheelKeyDown AndAlso bWasMenuON = False Then
            If bShowWeaponsWheel = False Then
                bShowWeaponsWheel = True
                MouseFake_Pos = screenCenterPos
                For Each icon As TWeaponIcons In WeaponIconList
                    icon.initiateWheel()
                Next
            End If
            Game.TimeScale = 0.2
            Native.Function.Call("SET_GAME_CAMERA_CONTROLS_ACTIVE", 0)
            Dim m As Vector2 = SomeNativeCalls.getMouseMovementPixel()
            MouseFake_Pos = MouseFake_Pos + New Vector3(m.X, m.Y, 0)
            If MouseFake_Pos.DistanceTo(screenCenterPos) > 100 Then MouseFake_Pos = screenCenterPos + Vector3.Normalize(MouseFake_Pos - screenCenterPos) * 100
            weaponSelHeading = Helper.DirectionToHeading(Vector3.Normalize(MouseFake_Pos - screenCenterPos))
            If bWeaponVariantKeyPressed AndAlso Exists(tmpWeaponIcon) Then tmpWeaponIcon.increaseWeaponIndex()
        ElseIf bShowWeaponsWheel Then
            bShowWeaponsWheel = False
            If Exists(tmpWeaponIcon) Then Player.Character.Weapons(CType(tmpWeaponIcon.weaponType(tmpWeaponIcon.actualTypeIndex).type, Weapon)).Select()
            Game.TimeScale = 1
            Native.Function.Call("SET_GAME_CAMERA_CONTROLS_ACTIVE", 1)
        End If
    End Sub

    ''' <summary>
    ''' Copies the player's ammo into every wheel entry and marks the icon that holds his current
    ''' weapon.
    ''' </summary>
    Private Sub multipleGunsTick()
        For Each icon As TWeaponIcons In WeaponIconList
            icon.bActualGunType = False
            For Each wType As TWeaponIcons.TWeaponType In icon.weaponType
                wType.ammo = Player.Character.Weapons(CType(wType.type, Weapon)).Ammo
                wType.ammoInClip = Player.Character.Weapons(CType(wType.type, Weapon)).AmmoInClip
                If Player.Character.Weapons.Current = CType(wType.type, Weapon) Then icon.bActualGunType = True
            Next
        Next
    End Sub

    Partial Private Class SomeNativeCalls
        Public weaponsConfig As New List(Of TWeaponsCfg)

        Public Class TWeaponsCfg
            Public weaponInt As Integer
            Public sName As String
            Public sFile As String
            Public slot As Integer
            Public mModel As Model
            Public bShowAmmo As Boolean
            Public bShowAmmoInClip As Boolean
        End Class

        ''' <summary>
        ''' Reads weapons.txt: one weapon a line, fields separated by commas as its first line says;
        ''' lines starting with # are skipped. The list is refilled on every call.
        ''' </summary>
        Public Sub LoadWeaponCfg()
            weaponsConfig.Clear()
            For Each sLine As String In File.ReadAllLines(sFilesPath & "weapons.txt")
                If sLine.Trim.Length = 0 OrElse sLine.StartsWith("#") Then Continue For
                Dim f() As String = sLine.Split(","c)
                Dim cfg As New TWeaponsCfg
                cfg.weaponInt = CInt(f(0))
                cfg.sName = f(1).Trim
                cfg.sFile = f(2).Trim
                cfg.slot = CInt(f(3))
                cfg.mModel = New Model(f(4).Trim)
                cfg.bShowAmmo = f(5).Trim = "1"
                cfg.bShowAmmoInClip = f(6).Trim = "1"
                weaponsConfig.Add(cfg)
            Next
        End Sub

        ''' <summary>
        ''' One WAV file, read when created. Where NAudio cannot open an output device, output stays
        ''' Nothing and the sound is silent; timePlayed still tells when it last started.
        ''' </summary>
        Public Class NIBSoundPlayer
            Public reader As WaveFileReader
            Public output As WaveOutEvent
            Public timePlayed As DateTime

            Public Sub New(ByVal sFile As String)
                reader = New WaveFileReader(sFile)
                Try
                    output = New WaveOutEvent
                    output.Init(reader)
                Catch
                    output = Nothing
                End Try
            End Sub

            ''' <summary>
            ''' Starts the sound from its beginning; without restart a sound that still plays goes on.
            ''' </summary>
            Public Sub play(ByVal restart As Boolean)
                If restart = False AndAlso Now.Subtract(timePlayed) < reader.TotalTime Then Return
                timePlayed = Now
                Try
                    If output IsNot Nothing Then output.Stop()
                    reader.Position = 0
                    If output IsNot Nothing Then output.Play()
                Catch
                End Try
            End Sub
        End Class

        ''' <summary>
        ''' A sound that starts over each time it ends while it is heard. Each loopTick moves volume
        ''' (0 to 100) by stepSize toward full while isOpen says its wheel or menu is open, toward
        ''' silence otherwise; once silent it stops.
        ''' </summary>
        Public Class NIBSoundLoop
            Inherits NIBSoundPlayer
            Private isOpen As Func(Of Boolean)
            Public volume As Integer = 0

            Public Sub New(ByVal sFile As String, ByVal isOpen As Func(Of Boolean))
                MyBase.New(sFile)
                Me.isOpen = isOpen
            End Sub

            Public Sub loopTick(ByVal stepSize As Integer)
                If isOpen() Then
                    volume = Math.Min(100, volume + stepSize)
                Else
                    volume = Math.Max(0, volume - stepSize)
                End If
                If volume > 0 Then play(False)
                Try
                    If output IsNot Nothing Then
                        output.Volume = volume / 100
                        If volume = 0 Then output.Stop()
                    End If
                Catch
                End Try
            End Sub
        End Class
    End Class

End Class
