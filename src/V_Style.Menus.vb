Imports GTA
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class V_Style
    Inherits Script

    ''' <summary>
    ''' The main menu ("mcs") opens the other two. The interaction items always name the two
    ''' characters the player is not at that moment.
    ''' </summary>
    Private Sub createMenus()
        mMenu = New Menuz("V Style")
        mMenuInteraction = New Menuz("Interaction")
        mMenuOptions = New Menuz("Options")

        ' Each item hides the main menu before showing its target, because every shown menu polls
        ' the keyboard on its own and would react to the same key otherwise.
        mMenu.addItem(Function() "Interaction", Sub()
                                                     mMenu.Hide()
                                                     mMenuInteraction.Show()
                                                 End Sub)
        mMenu.addItem(Function() "Options", Sub()
                                                mMenu.Hide()
                                                mMenuOptions.Show()
                                            End Sub)

        ' The loop adds eight items, four per other character, grouped by character.
        For k As Integer = 0 To 1
            ' The index is copied into a fresh variable so each lambda keeps its own 0 or 1.
            ' Captions and actions call otherChar only when they run, so they follow a character
            ' switch.
            Dim i As Integer = k
            mMenuInteraction.addItem(Function() otherChar(i).charName & ": follow me", Sub() otherChar(i).setTaskFollow(Player.Character))
            ' The three ride items differ only in which of the three flags is True, matching the
            ' vehicle in the caption.
            mMenuInteraction.addItem(Function() otherChar(i).charName & ": pick me up by car", Sub() otherChar(i).setTaskRide(False, True, False, Player.Character))
            mMenuInteraction.addItem(Function() otherChar(i).charName & ": pick me up by bike", Sub() otherChar(i).setTaskRide(False, False, True, Player.Character))
            mMenuInteraction.addItem(Function() otherChar(i).charName & ": pick me up by helicopter", Sub() otherChar(i).setTaskRide(True, False, False, Player.Character))
        Next

        ' Captions are functions, so the ON/OFF text is rebuilt each frame from the current flag.
        ' Each action only inverts its flag.
        mMenuOptions.addItem(Function() "Character switch: " & onOff(bEnableSwitchSystem), Sub() bEnableSwitchSystem = Not bEnableSwitchSystem)
        mMenuOptions.addItem(Function() "Sounds: " & onOff(bEnableSounds), Sub() bEnableSounds = Not bEnableSounds)
        mMenuOptions.addItem(Function() "Direct punch: " & onOff(bEnableDirectPunchAttack), Sub() bEnableDirectPunchAttack = Not bEnableDirectPunchAttack)
        mMenuOptions.addItem(Function() "Special abilities: " & onOff(bSpecAbilitiesEnabled), Sub() bSpecAbilitiesEnabled = Not bSpecAbilitiesEnabled)
        mMenuOptions.addItem(Function() "Textures: " & onOff(bUseTextures), Sub() bUseTextures = Not bUseTextures)
        mMenuOptions.addItem(Function() "Squared map: " & onOff(bSquaredMap), Sub() bSquaredMap = Not bSquaredMap)
        mMenuOptions.addItem(Function() "Map borders: " & onOff(bDrawMapBorders), Sub() bDrawMapBorders = Not bDrawMapBorders)
        mMenuOptions.addItem(Function() "Health bar: " & onOff(bDrawHealthBar), Sub() bDrawHealthBar = Not bDrawHealthBar)
        mMenuOptions.addItem(Function() "Armor bar: " & onOff(bDrawArmorBar), Sub() bDrawArmorBar = Not bDrawArmorBar)
        mMenuOptions.addItem(Function() "Ability bar: " & onOff(bDrawEspecialAbilityBar), Sub() bDrawEspecialAbilityBar = Not bDrawEspecialAbilityBar)
    End Sub

    Private Shared Function onOff(ByVal b As Boolean) As String
        Return If(b, "ON", "OFF")
    End Function

    ''' <summary>
    ''' The index-th (0 or 1) of Niko, Luis and Johnny that the player is not.
    ''' </summary>
    Private Function otherChar(ByVal index As Integer) As TPlayerInfo
        ' The comparison is by reference. For example, while playing Luis the list is {Niko,
        ' Johnny}, so index 1 gives Johnny. If actualInfo matches none of the three, the list
        ' holds all three.
        Dim others As New List(Of TPlayerInfo)
        For Each tInfo As TPlayerInfo In New TPlayerInfo() {NikoInfo, LuisInfo, JohnnyInfo}
            If tInfo IsNot actualInfo Then others.Add(tInfo)
        Next
        Return others(index)
    End Function

    ''' <summary>
    ''' A titled list of items, each a caption and an action. While shown, the arrow keys move the
    ''' selection, Enter runs the item and Backspace hides the menu; each press counts once.
    ''' </summary>
    Private Class Menuz
        Private sTitle As String
        ''' <summary>
        ''' Captions and actions are parallel lists that share indices, and addItem keeps them in
        ''' step.
        ''' </summary>
        Private captions As New List(Of Func(Of String))
        Private actions As New List(Of Action)
        Private selIndex As Integer = 0
        Private bShown As Boolean = False
        ''' <summary>
        ''' This holds the key seen on the previous poll, or None, and drives the edge detection in
        ''' main_tick.
        ''' </summary>
        Private keyWasDown As Keys = Keys.None

        Public Sub New(ByVal title As String)
            sTitle = title
        End Sub

        Public Sub addItem(ByVal caption As Func(Of String), ByVal action As Action)
            captions.Add(caption)
            actions.Add(action)
        End Sub

        ''' <summary>
        ''' A key already held when the menu opens does not count as a press.
        ''' </summary>
        Public Sub Show()
            bShown = True
            ' The current key is stored so that the Enter still held from the opening item is not
            ' read as a new press.
            keyWasDown = keyDown()
        End Sub

        Public Sub Hide()
            bShown = False
        End Sub

        Private Function keyDown() As Keys
            ' Only the first held key in this order is reported, so Up wins when Up and Down are
            ' both held.
            For Each k As Keys In New Keys() {Keys.Up, Keys.Down, Keys.Return, Keys.Back}
                If Game.isKeyPressed(k) Then Return k
            Next
            Return Keys.None
        End Function

        Public Sub main_tick()
            If Not bShown Then Return
            Dim k As Keys = keyDown()
            ' A held key returns the same value every poll and is ignored. Releasing it records
            ' None, which lets the next press count.
            If k = keyWasDown Then Return
            keyWasDown = k
            If k = Keys.Up Then
                ' The selection wraps at both ends. With ten options, Up from 0 goes to 9, and
                ' Down from 9 gives 10 Mod 10 = 0.
                selIndex = If(selIndex = 0, captions.Count - 1, selIndex - 1)
            ElseIf k = Keys.Down Then
                selIndex = (selIndex + 1) Mod captions.Count
            ElseIf k = Keys.Return Then
                ' keyWasDown is updated before the action runs, and the action may hide this menu
                ' and show another.
                actions(selIndex)()
            ElseIf k = Keys.Back Then
                Hide()
            End If
        End Sub

        Public Sub Tick(ByVal g As GTA.Graphics)
            If Not bShown Then Return
            ' Coordinates are in a reference space scaled by the screen coefficients. The title
            ' sits at y 150 and the items start at 190, 30 apart, so item 2 sits at 250.
            g.DrawText(sTitle, 100 * myNatives.getWidthCoef(), 150 * myNatives.getHeightCoef(), Color.White)
            For i As Integer = 0 To captions.Count - 1
                g.DrawText(If(i = selIndex, "> ", "  ") & captions(i)(), 100 * myNatives.getWidthCoef(), (190 + i * 30) * myNatives.getHeightCoef(), If(i = selIndex, Color.Yellow, Color.White))
            Next
        End Sub
    End Class

End Class
