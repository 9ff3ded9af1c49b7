' Helper types for the V_Style script. TPlayerInfo snapshots the ten drawable and texture
' component variations and nine prop slots of p, and can write them back later, so getClothesInfo
' must run before restoreClothesInfo. TDisplayMsg holds one message that Display arms and Tick
' draws each frame until its time budget runs out. TSpawnPoint is a plain record, and TWeaponIcons
' keeps an ordered weapon list whose cyclic index remembers the last entry that had ammo. The My
' namespaces add a cached ResourceManager and a shared settings instance.
Imports GTA, GTA.Native, System.Drawing, System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Windows.Forms


Partial Public Class V_Style
    Inherits Script

    Partial Private Class TPlayerInfo
        ''' <summary>
        ''' Stores the drawable and texture variation of components 0 to 9 of p into matching
        ''' pl_mvarN and pl_tvarN fields, then calls GET_CHAR_PROP_INDEX with prop(i) for each prop
        ''' slot.
        ''' </summary>
        Public Sub getClothesInfo()

            pl_mvar0 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 0)
            pl_mvar1 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 1)
            pl_mvar2 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 2)
            pl_mvar3 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 3)
            pl_mvar4 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 4)
            pl_mvar5 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 5)
            pl_mvar6 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 6)
            pl_mvar7 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 7)
            pl_mvar8 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 8)
            pl_mvar9 = [Function].Call(Of Int32)("GET_CHAR_DRAWABLE_VARIATION", p, 9)

            pl_tvar0 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 0)
            pl_tvar1 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 1)
            pl_tvar2 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 2)
            pl_tvar3 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 3)
            pl_tvar4 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 4)
            pl_tvar5 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 5)
            pl_tvar6 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 6)
            pl_tvar7 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 7)
            pl_tvar8 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 8)
            pl_tvar9 = [Function].Call(Of Int32)("GET_CHAR_TEXTURE_VARIATION", p, 9)


            ' The loop runs 0 To 8 inclusive, nine slots, so prop needs at least nine elements.
            Dim i As Int16
            For i = 0 To 8
                [Function].Call("GET_CHAR_PROP_INDEX", p, i, prop(i))
            Next


        End Sub
        ''' <summary>
        ''' Writes each stored drawable back with the texture taken from the same component, keeping
        ''' pairs aligned. If getClothesInfo has not run yet, the fields still hold their initial
        ''' values and those are applied instead.
        ''' </summary>
        Public Sub restoreClothesInfo()

            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 0, pl_mvar0, pl_tvar0)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 1, pl_mvar1, pl_tvar1)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 2, pl_mvar2, pl_tvar2)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 3, pl_mvar3, pl_tvar3)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 4, pl_mvar4, pl_tvar4)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 5, pl_mvar5, pl_tvar5)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 6, pl_mvar6, pl_tvar6)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 7, pl_mvar7, pl_tvar7)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 8, pl_mvar8, pl_tvar8)
            [Function].Call("SET_CHAR_COMPONENT_VARIATION", p, 9, pl_mvar9, pl_tvar9)

            Dim i As Int16
            For i = 0 To 8
                [Function].Call("SET_CHAR_PROP_INDEX", p, i, prop(i))
            Next


        End Sub

    End Class
    ''' <summary>
    ''' Shows one message at a time. A new Display call replaces the previous message and restarts
    ''' its timer.
    ''' </summary>
    Private Class TDisplayMsg

        Private sMsg As String = ""
        Private time As Double = 3000
        Private timeCount As Double = 0
        Private bDisplay As Boolean = False

        Private x As Short

        ''' <summary>
        ''' Four spaces are appended to the message, but the visibility test and the centring both
        ''' use the trimmed length. A message that is empty or only whitespace therefore leaves
        ''' bDisplay False, and nothing is drawn.
        ''' </summary>
        Public Sub Display(ByVal sMessage As String, Optional ByVal display_time As Double = 3000)

            Me.bDisplay = False

            Me.time = display_time
            Me.timeCount = 0

            Me.sMsg = sMessage + "    "

            Me.bDisplay = Me.sMsg.Trim.Length > 0

            ' Centres the text around 840 at roughly 10 pixels per character. For example, "Hello"
            ' has trimmed length 5, so 5 / 2 * 10 = 25 and x = 815.
            Me.x = 840 - (Me.sMsg.Trim.Length / 2 * 10)


        End Sub
        ''' <summary>
        ''' Meant to be called once per frame. Each call adds 20 to timeCount, so the default 3000
        ''' gives 150 drawn frames. After that nothing is drawn, but bDisplay stays True until the
        ''' next Display call.
        ''' </summary>
        Public Sub Tick(ByVal e As GraphicsEventArgs)

            If Me.bDisplay = True AndAlso Me.sMsg.Length > 0 Then

                If Me.timeCount < Me.time Then

                    Me.timeCount += 20

                    ' x is scaled by myNatives.getHeightCoef, while the vertical position stays
                    ' fixed at 950.
                    V_Style.drawTextWithEffect(e, Me.sMsg, Me.x * myNatives.getHeightCoef, 950)


                End If

            End If

        End Sub

    End Class

    ''' <summary>
    ''' Data record for one spawn point. By default it walks to the pavement, is not in a vehicle,
    ''' has zero vehicle speed and no cop chase.
    ''' </summary>
    Private Class TSpawnPoint

        Public pos As Vector3
        Public heading As Double
        Public walk_to_pavement As Boolean = True
        Public in_vehicle As Boolean = False
        Public veh_speed As Double = 0
        Public veh_pos As Vector3
        Public veh_heading As Double
        Public veh As Vehicle = Nothing
        Public bCopChasing As Boolean = False
        Public copChasingPos As Vector3

    End Class

    ''''''''''''''''''''''''''''''''''''''''''''

    Private Class TWeaponIcons

        Public txtBackGround As Texture
        Public bParachute As Boolean = False
        Public position As Vector3, position_aux As Vector3 = Vector3.Zero
        Public heading As Double, heading_aux As Double = -1
        Public min_diff As Int16 = 20
        Public backg_rotation As Double = 0
        Public bActualGunType As Boolean = False
        ''' <summary>
        ''' List order is wheel order, and actualTypeIndex indexes into it.
        ''' </summary>
        Public weaponType As New List(Of TWeaponType)
        Public actualTypeIndex As Short = 0
        ''' <summary>
        ''' Last index whose weapon had ammo. initiateWheel returns the selection to it.
        ''' </summary>
        Private actualTypeIndexBack As Short = 0

        Public positionAmmo As Vector3

        Private tmpWeaponType As TWeaponType

        ''' <summary>
        ''' The constructor reads the icon file right away, so File.ReadAllBytes throws at
        ''' construction if the file is missing.
        ''' </summary>
        Public Class TWeaponType

            Public type As Int32
            Public name As String
            Public txt As Texture
            Public ammoInClip As Short = 0
            Public ammo As Short = 0

            Public bShowAmmo As Boolean = True
            Public bShowAmmoInClip As Boolean = True

            Sub New(ByVal pType As Int32, ByVal pName As String, ByVal pFile As String)
                Me.type = pType
                Me.name = pName
                Me.txt = New Texture(File.ReadAllBytes(pFile))
            End Sub

        End Class

        ''' <summary>
        ''' Advances the selection with wraparound. With three weapons the index goes 0, 1, 2, then
        ''' back to 0. The index is recorded in actualTypeIndexBack only when that weapon's
        ''' ammoInClip plus ammo is above zero, so empty weapons can be passed over without becoming
        ''' the remembered choice.
        ''' </summary>
        Public Sub increaseWeaponIndex()

            Me.actualTypeIndex += 1
            If Me.actualTypeIndex > Me.weaponType.Count - 1 Then Me.actualTypeIndex = 0
            If Me.actualTypeIndex >= 0 Then
                If Me.weaponType(Me.actualTypeIndex).ammoInClip + Me.weaponType(Me.actualTypeIndex).ammo > 0 Then
                    Me.actualTypeIndexBack = Me.actualTypeIndex
                End If
            End If

        End Sub
        ''' <summary>
        ''' Resets the selection to the last weapon seen with ammo, so the wheel opens there rather
        ''' than on an empty entry left by increaseWeaponIndex.
        ''' </summary>
        Public Sub initiateWheel()

            If Me.actualTypeIndexBack <> Me.actualTypeIndex Then
                Me.actualTypeIndex = Me.actualTypeIndexBack
            End If

        End Sub

        ''' <summary>
        ''' Appends a weapon at the end of the wheel. ShowAmmo and ShowAmmoInClip choose which
        ''' counts are shown for it.
        ''' </summary>
        Public Sub addWeapon(ByVal weaponInt As Integer, ByVal sName As String, ByVal sFile As String, Optional ByVal ShowAmmo As Boolean = True, Optional ByVal ShowAmmoInClip As Boolean = True)

            Me.tmpWeaponType = New TWeaponType(weaponInt, sName, sFile)
            Me.tmpWeaponType.bShowAmmo = ShowAmmo
            Me.tmpWeaponType.bShowAmmoInClip = ShowAmmoInClip
            Me.weaponType.Add(Me.tmpWeaponType)

        End Sub

        ''' <summary>
        ''' Loads the background circle from sFilesPath and scales pos by the width and height
        ''' coefficients. It then stores the scaled position's offset from the screen centre in
        ''' position_aux and turns that direction into a heading. For example, a scaled position of
        ''' (840, 360) on a 1280x720 screen gives position_aux = (200, 0).
        ''' </summary>
        Public Sub New(ByVal pos As Vector3)

            Me.txtBackGround = New Texture(System.IO.File.ReadAllBytes(sFilesPath & "weapon icons\circle_v2.png"))

            pos.X = pos.X * myNatives.getWidthCoef
            pos.Y = pos.Y * myNatives.getHeightCoef

            Me.position = pos

            Me.position_aux.X = pos.X - Game.Resolution.Width / 2
            Me.position_aux.Y = pos.Y - Game.Resolution.Height / 2

            Me.heading = Helper.DirectionToHeading(Vector3.Normalize(Me.position_aux - Vector3.Zero))

            ' heading_aux stays -1 unless heading is below -170, in which case it holds the
            ' positive mirror. For example, -175 becomes 175.
            If Me.heading < -170 Then Me.heading_aux = Me.heading * -1


        End Sub

    End Class

End Class

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the resources stored under the base name "Resources" in this
    ''' assembly.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary> Returns the cached ResourceManager instance used by this class. </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is created on first access and the cached instance is returned after
                ' that.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary> Overrides the current thread's CurrentUICulture property for all resource lookups using this strongly typed resource class. </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' Stays Nothing until set. ResourceManager lookups given a Nothing culture use the
                ' current UI culture.
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One shared instance is created once and wrapped by ApplicationSettingsBase.Synchronized,
        ''' so access from several threads goes through a synchronized wrapper.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        ''' <summary>
        ''' My.Settings always returns that same shared MySettings.Default instance.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
