Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO

''' <summary>
''' Pad controls; each value is the game's control number, so Game.isGameKeyPressed takes them.
''' </summary>
Public Enum XboxDpad
    DPadUp = 1
    DPadDown = 2
    DPadLeft = 3
    DPadRight = 4
End Enum

Public Enum XboxAnalog
    ButtonLTrigger = 9
End Enum

Public Enum XboxButton
    LB = 24
    RB = 25
    Back = 26
    RightStick = 29
End Enum

Partial Public Class V_Style
    Inherits Script

    ''' <summary>
    ''' Every texture and sound is read from this folder by plain concatenation (loadTexture, the
    ''' sound players, TWeaponIcons), so the trailing backslash is needed; the leading ".\" makes
    ''' the path relative to the process's working directory.
    ''' </summary>
    Private Const sFilesPath As String = ".\scripts\branelor files\"

    ''' <summary>
    ''' Set only as the last step of loadMod, so a load that throws part way leaves it False and the
    ''' next call starts the whole load again.
    ''' </summary>
    Private bModLoaded As Boolean = False
    Private Shared OH As TObjectHolder
    ''' <summary>
    ''' Shared and never cleared here, so a repeated load appends the same two points again;
    ''' duplicates do not change deathTick's nearest-point search, but that search reads index 0 and
    ''' needs at least one entry.
    ''' </summary>
    Private Shared hospitalPoints As New List(Of Vector3)
    Private Shared NormalChar, Niko, Luis, Johnny As Model
    Private Shared playerGroup As Group
    ''' <summary>
    ''' The health deathTick restores on respawn; loadMod sets it to 200, the same value
    ''' newPlayerInfo gives each character.
    ''' </summary>
    Private playerMaxHealth As Integer

    Private bEnableSwitchSystem As Boolean
    Private hkShowMenu As Keys
    Private xHKShowCharSelection As XboxButton
    Private hkAbility As Keys
    Private xHKAbility As XboxButton
    Private hkWeaponWheel As Keys
    Private xHKWeaponWheel As XboxButton
    Private hkWeaponVariant As Keys
    Private xHKWeaponVariant As XboxButton
    Private myControl As TPadReader

    ' Filled by controlTick once a frame.
    Private bAbilityKeyPressed, bAbilityKeyWasDown As Boolean
    Private bWeaponWheelKeyDown As Boolean
    Private bWeaponVariantKeyPressed, bWeaponVariantKeyWasDown As Boolean

    ' Per-frame state of general_tick.
    Private bMoveForwardDown, bMoveBackwardDown, bMoveLeftDown, bMoveRightDown As Boolean
    Private bAiming As Boolean
    Private lastHealth As Integer
    Private timePlayerStopped, timeHealPlayer, timer1Second, timer200ms As DateTime
    Private heliMinZ As Double
    Private playerWasInHeliPlane As Boolean
    Private timeSinceLastShot As DateTime
    Private bAvoidHelmet As Boolean
    Private timeAvoidHelmet As Integer
    Private timeSinceInVeh As DateTime
    Private bCancelPlayerCarEntrance As Boolean
    Private bCancelPlayerTask As Boolean
    Private bTempCarActions As Boolean
    Private timeTempCarActions As DateTime
    Private timeKeepDrawScreenFill As DateTime
    Private bScreenFill As Boolean
    Private fragScreenEffectShade As Integer
    Private customCam As Camera
    Private mouseMoveX, mouseMoveY As Double
    Private timeWaitCheckMouseMove As DateTime

    Private bResetTimecycleMod As Boolean

    Private soundLoop As SomeNativeCalls.NIBSoundLoop
    Private soundLoopWSel As SomeNativeCalls.NIBSoundLoop

    ''' <summary>
    ''' Interval = 10 asks for a Tick about every 10 ms; drawing is handled separately through
    ''' PerFrameDrawing.
    ''' </summary>
    Public Sub New()
        Interval = 10
        AddHandler Tick, AddressOf general_tick
        AddHandler PerFrameDrawing, AddressOf GraphicsEventHandler
        AddHandler ConsoleCommand, AddressOf console_CMD
    End Sub

    ''' <summary>
    ''' Runs every tick and returns at once once loaded. A failure throws to general_tick, which
    ''' cleans up and tries once more.
    ''' </summary>
    Private Sub loadMod()
        If bModLoaded Then Return

        ' The coefficients must be computed by tick() before anything below scales by them; until
        ' then getWidthCoef and getHeightCoef both return 1.0.
        myNatives = New SomeNativeCalls
        myNatives.tick()
        TRandom = New Random
        randomCarModelList = New List(Of Model)
        DisplayMessage = New TDisplayMsg
        OH = New TObjectHolder
        myControl = New TPadReader

        NormalChar = New Model("player")
        Niko = New Model("niko")
        Luis = New Model("luis")
        Johnny = New Model("johnny")
        NikoInfo = newPlayerInfo("Niko", Niko)
        LuisInfo = newPlayerInfo("Luis", Luis)
        JohnnyInfo = newPlayerInfo("Johnny", Johnny)
        addSpawnPoint(NikoInfo, New Vector3(300, 200, 0), 90, False, False)
        addSpawnPoint(NikoInfo, New Vector3(320, 260, 0), 180, True, False)
        addSpawnPoint(LuisInfo, New Vector3(-300, 250, 0), 0, False, False)
        addSpawnPoint(LuisInfo, New Vector3(-340, 200, 0), 270, True, True)
        addSpawnPoint(JohnnyInfo, New Vector3(0, -320, 0), 45, False, False)
        addSpawnPoint(JohnnyInfo, New Vector3(60, -360, 0), 90, True, False)

        hospitalPoints.Add(New Vector3(150, 150, 0))
        hospitalPoints.Add(New Vector3(-150, -150, 0))

        playerMaxHealth = 200
        bIsNiko = isNiko()
        bIsLuis = isLuis()
        bIsJohnny = isJohnny()
        Dim tInfo As TPlayerInfo
        For Each tInfo In New TPlayerInfo() {NikoInfo, LuisInfo, JohnnyInfo}
            If (tInfo Is NikoInfo AndAlso bIsNiko) OrElse (tInfo Is LuisInfo AndAlso bIsLuis) OrElse (tInfo Is JohnnyInfo AndAlso bIsJohnny) Then
                actualInfo = tInfo
            Else
                tInfo.fakePed = createPedAux(tInfo.mModel, tInfo.spawnPoint(0).pos)
                tInfo.fakePed.Heading = tInfo.spawnPoint(0).heading
                attachCharBlip(tInfo)
            End If
        Next

        bEnableSwitchSystem = True
        bEnableSounds = True
        bEnableDirectPunchAttack = True
        bSpecAbilitiesEnabled = True
        bUseTextures = True
        bDrawMapBorders = True
        bDrawHealthBar = True
        bDrawArmorBar = True
        bDrawEspecialAbilityBar = True
        bSquaredMap = False
        hkShowMenu = Keys.Z
        xHKShowCharSelection = XboxButton.Back
        hkAbility = Keys.CapsLock
        xHKAbility = XboxButton.RightStick
        hkWeaponWheel = Keys.Tab
        xHKWeaponWheel = XboxButton.LB
        hkWeaponVariant = Keys.Q
        xHKWeaponVariant = XboxButton.RB

        ' Reference point (190, 905) and size 200 x 200 scaled by the coefficients; at 1920 x 1080
        ' the position becomes about (217, 931) and the size about 229 x 206.
        radarPosition = New Vector3(190 * myNatives.getWidthCoef(), 905 * myNatives.getHeightCoef(), 0)
        radarSize = New Vector2(200 * myNatives.getWidthCoef(), 200 * myNatives.getHeightCoef())
        screenCenterPos = New Vector3(Game.Resolution.Width / 2, Game.Resolution.Height / 2, 0)
        texturesCenterX = Game.Resolution.Width / 2
        texturesCenterY = Game.Resolution.Height / 2
        ' Font size scales with height only, so at 1050 pixels high it stays 24 and at 1080 it
        ' becomes about 24.7.
        tmpFont = New GTA.Font(24 * myNatives.getHeightCoef())

        animSetCombatNormal = New AnimationSet("melee_unarmed_base")
        animSetCombatRun = New AnimationSet("move_player")
        animSetCombat = New AnimationSet("melee_unarmed_streetfight")
        animSetCombat2 = New AnimationSet("melee_unarmed_base")
        sAnimCombat = "uppercut_r"
        sAnimCombat2 = "ground_attack_0"

        ' Any missing file makes File.ReadAllBytes throw here, which aborts loadMod before
        ' bModLoaded is set.
        txtWasted = loadTexture("wasted.png")
        txtBusted = loadTexture("busted.png")
        NikoSel = loadTexture("niko_sel.png")
        LuisSel = loadTexture("luis_sel.png")
        JohnnySel = loadTexture("johnny_sel.png")
        MPSel = loadTexture("mp_sel.png")
        actual_Niko = loadTexture("actual_niko.png")
        actual_Luis = loadTexture("actual_luis.png")
        actual_Johnny = loadTexture("actual_johnny.png")
        actual_mp = loadTexture("actual_mp.png")
        txtArrow = loadTexture("weapon icons\arrow.png")
        txtBackGround_actual = loadTexture("weapon icons\circle_actual.png")
        txtBackGround_Sel = loadTexture("weapon icons\circle_sel.png")
        bDrawTextures = True

        ' Menus and the weapon wheel are built after the coefficients and textures above exist.
        createMenus()
        loadWeaponWheel()

        soundWSelClick = New SomeNativeCalls.NIBSoundPlayer(sFilesPath & "sounds\wheel_click.wav")
        ' The lambdas capture Me and read the flag each time they are invoked, not its value at
        ' construction.
        soundLoop = New SomeNativeCalls.NIBSoundLoop(sFilesPath & "sounds\menu_loop.wav", Function() bWasMenuON)
        soundLoopWSel = New SomeNativeCalls.NIBSoundLoop(sFilesPath & "sounds\wheel_loop.wav", Function() bShowWeaponsWheel)

        bModLoaded = True
    End Sub

    Private Function newPlayerInfo(ByVal name As String, ByVal mModel As Model) As TPlayerInfo
        Dim info As New TPlayerInfo
        info.charName = name
        info.mModel = mModel
        info.health = 200
        Return info
    End Function

    ''' <summary>
    ''' walk_to_pavement is always the opposite of inVehicle, and the vehicle starts at the ped's
    ''' own position and heading. For example, Luis's second point is in a vehicle with veh_speed 10
    ''' and bCopChasing True, while his first has veh_speed 0 and walks to the pavement.
    ''' </summary>
    Private Sub addSpawnPoint(ByVal info As TPlayerInfo, ByVal pos As Vector3, ByVal heading As Double, ByVal inVehicle As Boolean, ByVal copChasing As Boolean)
        Dim sp As New TSpawnPoint
        sp.pos = pos
        sp.heading = heading
        sp.in_vehicle = inVehicle
        sp.walk_to_pavement = Not inVehicle
        sp.veh_pos = pos
        sp.veh_heading = heading
        sp.veh_speed = If(inVehicle, 10, 0)
        sp.bCopChasing = copChasing
        info.spawnPoint.Add(sp)
    End Sub

    ''' <summary>
    ''' The character's blip on his ped, in his colour (Niko 13, Luis 8, Johnny 11), hidden.
    ''' </summary>
    Private Shared Sub attachCharBlip(ByVal tInfo As TPlayerInfo)
        tInfo.b = tInfo.fakePed.AttachBlip
        tInfo.b.Name = tInfo.charName
        ' Niko gets 13, Luis 8, and any other info object falls through to 11.
        tInfo.b.Color = CType(If(tInfo Is NikoInfo, 13, If(tInfo Is LuisInfo, 8, 11)), BlipColor)
        tInfo.b.Scale = 0.9F
        tInfo.b.Display = BlipDisplay.Hidden
    End Sub

    Private Shared Function loadTexture(ByVal sFile As String) As Texture
        Return New Texture(File.ReadAllBytes(sFilesPath & sFile))
    End Function

    ''' <summary>
    ''' Shared, so it works from any class, but it needs DisplayMessage, which loadMod creates.
    ''' </summary>
    Public Shared Sub msg(ByVal text As String, ByVal time As Integer)
        DisplayMessage.Display(text, time)
    End Sub

    ''' <summary>
    ''' The player is a character when he has that character's model, or the episode's own
    ''' model in that character's episode (0 Niko, 1 Johnny, 2 Luis).
    ''' </summary>
    Private Shared Function isChar(ByVal mModel As Model, ByVal episode As GameEpisode) As Boolean
        ' For example, in the TBOGT episode the model "player" counts as Luis, while the model
        ' "niko" counts as Niko in any episode.
        Return Game.LocalPlayer.Model.Hash = mModel.Hash OrElse (Game.CurrentEpisode = episode AndAlso Game.LocalPlayer.Model.Hash = NormalChar.Hash)
    End Function

    Private Shared Function isNiko() As Boolean
        Return isChar(Niko, GameEpisode.GTAIV)
    End Function

    Private Shared Function isLuis() As Boolean
        Return isChar(Luis, GameEpisode.TBOGT)
    End Function

    Private Shared Function isJohnny() As Boolean
        Return isChar(Johnny, GameEpisode.TLAD)
    End Function

    ''' <summary>
    ''' Whoever sits on the seat is taken out first, then the ped is warped in. bClearTasks also
    ''' clears the ped's own tasks before the warp.
    ''' </summary>
    Private Shared Sub secureWarpToVehicle(ByVal p As Ped, ByVal veh As Vehicle, ByVal seat As VehicleSeat, ByVal bClearTasks As Boolean)
        Dim seated As Ped = veh.GetPedOnSeat(seat)
        ' The seated ped is removed only if it is someone else, so warping a ped onto the seat he
        ' already holds does not throw him out first.
        If Exists(seated) AndAlso seated <> p Then seated.Task.LeaveVehicleImmediately(veh)
        If bClearTasks Then p.Task.ClearAllImmediately()
        p.Task.WarpIntoVehicle(veh, seat)
    End Sub

    ''' <summary>
    ''' Reads the keys and buttons of the ability and the weapon wheel; the ability and variant
    ''' keys count once per press.
    ''' </summary>
    Private Sub controlTick()
        Dim bDown As Boolean
        bDown = Game.isKeyPressed(hkAbility) OrElse myControl.isButtonDown(xHKAbility, 0)
        ' Edge detection: with the key held for three frames, Pressed is True on the first frame
        ' only, because WasDown already holds True on the next two.
        bAbilityKeyPressed = bDown AndAlso Not bAbilityKeyWasDown
        bAbilityKeyWasDown = bDown
        ' The wheel key is read as a level, True every frame it is held, unlike the two keys
        ' above.
        bWeaponWheelKeyDown = Game.isKeyPressed(hkWeaponWheel) OrElse myControl.isButtonDown(xHKWeaponWheel, 0)
        bDown = Game.isKeyPressed(hkWeaponVariant) OrElse myControl.isButtonDown(xHKWeaponVariant, 0)
        bWeaponVariantKeyPressed = bDown AndAlso Not bWeaponVariantKeyWasDown
        bWeaponVariantKeyWasDown = bDown
    End Sub

    Private Class TPadReader
        Public Function isButtonDown(ByVal button As Integer, ByVal padIndex As Integer) As Boolean
            ' The button number is cast directly to GameKey, so the enum values above must be game
            ' control numbers for the lookup to hit the right control.
            Return Game.isGameKeyPressed(CType(button, GameKey))
        End Function
    End Class

    ''' <summary>
    ''' Parks peds out of the way: frozen and invisible until released.
    ''' </summary>
    Private Class TObjectHolder
        Public peds As New List(Of Ped)

        Public Sub holdPed(ByVal p As Ped)
            p.FreezePosition = True
            p.Visible = False
            ' The Contains check keeps each ped listed once, so a single releasePed (List.Remove
            ' drops only the first match) fully unlists it.
            If Not peds.Contains(p) Then peds.Add(p)
        End Sub

        Public Sub releasePed(ByVal p As Ped, ByVal unfreeze As Boolean, ByVal show As Boolean)
            ' Removing a ped that is not held does nothing; unfreeze and show are separate so a
            ' caller can release a ped that stays frozen or stays invisible.
            peds.Remove(p)
            If unfreeze Then p.FreezePosition = False
            If show Then p.Visible = True
        End Sub
    End Class

    Partial Private Class SomeNativeCalls
        Private widthCoef As Double = 1.0
        Private heightCoef As Double = 1.0

        ''' <summary>
        ''' The drawing code lays out a 1680 x 1050 screen; the coefficients scale it to the
        ''' real resolution.
        ''' </summary>
        Public Sub tick()
            ' VB "/" divides as floating point, so at 1920 x 1080 this gives widthCoef ≈ 1.143 and
            ' heightCoef ≈ 1.029.
            widthCoef = Game.Resolution.Width / 1680
            heightCoef = Game.Resolution.Height / 1050
        End Sub

        Public Function getWidthCoef() As Double
            Return widthCoef
        End Function

        Public Function getHeightCoef() As Double
            Return heightCoef
        End Function

        Public Function game_camera() As Camera
            Return Game.CurrentCamera
        End Function

        Public Function getPedSeat(ByVal p As Ped) As VehicleSeat
            If Exists(p) AndAlso Exists(p.CurrentVehicle) Then
                ' Returns the first seat from Driver upward that holds p; VehicleSeat.None covers
                ' a missing ped, a ped on foot, or no matching seat.
                For s As Integer = VehicleSeat.Driver To p.CurrentVehicle.PassengerSeats - 1
                    If p.CurrentVehicle.GetPedOnSeat(s) = p Then Return s
                Next
            End If
            Return VehicleSeat.None
        End Function

        Public Function getWantedLevel() As Integer
            Dim ptr As New Pointer(GetType(Integer))
            ' The native writes the level into the pointer, which is then read back.
            [Function].Call("STORE_WANTED_LEVEL", Game.LocalPlayer, ptr)
            Return ptr.Value
        End Function

        Public Sub changeWantedLevel(ByVal level As Integer, ByVal applyNow As Boolean)
            ' Only ever raises the level: at level 2, asking for 1 does nothing while asking for 3
            ' alters it; applyNow makes the change take effect at once.
            If getWantedLevel() < level Then
                [Function].Call("ALTER_WANTED_LEVEL", Game.LocalPlayer, level)
                If applyNow Then [Function].Call("APPLY_WANTED_LEVEL_CHANGE_NOW", Game.LocalPlayer)
            End If
        End Sub

        Public Sub NoLongerNeededSafely(ByVal p As Ped)
            ' Any exception from NoLongerNeeded is discarded, so callers continue regardless.
            Try
                p.NoLongerNeeded()
            Catch
            End Try
        End Sub

        Public Shared Function getGroundPos(ByVal pos As Vector3, ByVal bBelow As Boolean) As Vector3
            ' bBelow picks the next ground below pos; otherwise the ground closest to pos is
            ' taken.
            Return World.GetGroundPosition(pos, If(bBelow, GroundType.NextBelowCurrent, GroundType.Closest))
        End Function

        ''' <summary>
        ''' The nearest street point; throws when there is none within radius.
        ''' </summary>
        Public Shared Function getStreetPos(ByVal pos As Vector3, ByVal radius As Double) As Vector3
            Dim x As New Pointer(GetType(Single)), y As New Pointer(GetType(Single)), z As New Pointer(GetType(Single))
            ' Throws in two cases with the same message: the native finds no car node, or the node
            ' found is farther than radius from pos.
            If Not [Function].Call(Of Boolean)("GET_CLOSEST_CAR_NODE", pos.X, pos.Y, pos.Z, x, y, z) Then Throw New Exception("No street near " & pos.ToString)
            Dim result As New Vector3(x.Value, y.Value, z.Value)
            If result.DistanceTo(pos) > radius Then Throw New Exception("No street near " & pos.ToString)
            Return result
        End Function

        ''' <summary>
        ''' The nearest pavement point, or pos itself when there is none.
        ''' </summary>
        Public Shared Function getPavementPos(ByVal pos As Vector3, ByVal radius As Double) As Vector3
            Dim x As New Pointer(GetType(Single)), y As New Pointer(GetType(Single)), z As New Pointer(GetType(Single))
            If [Function].Call(Of Boolean)("GET_SAFE_POSITION_FOR_CHAR", pos.X, pos.Y, pos.Z, False, x, y, z) Then
                Dim result As New Vector3(x.Value, y.Value, z.Value)
                ' A point found beyond radius is discarded; returning pos unchanged means callers
                ' cannot tell "no pavement" from a pavement point at pos itself.
                If result.DistanceTo(pos) <= radius Then Return result
            End If
            Return pos
        End Function

        Public Shared Sub waitEx(ByVal time As Integer)
            Dim n As DateTime = Now
            ' Measures wall-clock time and yields in 5 ms steps, so the game keeps running while
            ' this script waits at least time milliseconds.
            Do While Now.Subtract(n).TotalMilliseconds < time
                Game.WaitInCurrentScript(5)
            Loop
        End Sub

        Public Shared Sub playSoundFromPed(ByVal name As String, ByVal p As Ped, ByVal id As Integer)
            ' The native takes the sound id first, then the name, then the ped, the reverse of
            ' this method's parameter order.
            [Function].Call("PLAY_SOUND_FROM_PED", id, name, p)
        End Sub

        Public Shared Function getMouseMovementPixel() As Vector2
            Dim x As New Pointer(GetType(Integer)), y As New Pointer(GetType(Integer))
            ' The native fills both integer pointers, which become the X and Y of the result.
            [Function].Call("GET_MOUSE_INPUT", x, y)
            Return New Vector2(x.Value, y.Value)
        End Function

        Public Shared Sub debugMsg(ByVal text As String, ByVal time As Integer)
            ' Routes through msg, so debug text replaces whatever message DisplayMessage is
            ' showing and restarts its timer.
            msg(text, time)
        End Sub
    End Class

End Class
