' Stand-in for the game's .NET script host API (namespace GTA): a plain flat in-memory world so that the script can run here. Not the game.
Namespace GTA
    Namespace Native

        ''' <summary>An out-argument for a native; Value starts as the type's default.</summary>
        Public Class Pointer
            Private ReadOnly mType As Type
            Public Property Value As Object
            Public Sub New(type As Type)
                mType = type
                If type.IsValueType Then Value = Activator.CreateInstance(type)
            End Sub
            Friend Sub Fill(v As Object)
                Value = Convert.ChangeType(v, mType, CultureInfo.InvariantCulture)
            End Sub
        End Class

        ''' <summary>
        ''' Game natives by name (case-insensitive). Every call is logged to Host.Natives; the few below act on
        ''' the stand-in world, all others are only logged.
        ''' </summary>
        Public Class [Function]
            Public Shared Sub [Call](name As String, ParamArray args As Object())
                Run(name, args)
            End Sub
            Public Shared Function [Call](Of T)(name As String, ParamArray args As Object()) As T
                Return CType(Run(name, args), T)
            End Function
            Private Shared Function Run(name As String, args As Object()) As Object
                Host.Natives.Add(name & "(" & String.Join(", ", args.Select(AddressOf Show)) & ")")
                Dim pl As Player = Game.LocalPlayer
                Select Case name.ToUpperInvariant()
                    Case "IS_VEH_DRIVEABLE"
                        Dim v As Vehicle = args(0)
                        Return v IsNot Nothing AndAlso v.Exists AndAlso v.Health > 0 AndAlso v.EngineHealth > 0
                    Case "GET_CHAR_DRAWABLE_VARIATION"
                        Return DirectCast(args(0), Ped).Drawable(I(args(1)))
                    Case "GET_CHAR_TEXTURE_VARIATION"
                        Return DirectCast(args(0), Ped).TextureVar(I(args(1)))
                    Case "SET_CHAR_COMPONENT_VARIATION"
                        DirectCast(args(0), Ped).Drawable(I(args(1))) = I(args(2))
                        DirectCast(args(0), Ped).TextureVar(I(args(1))) = I(args(3))
                    Case "GET_CHAR_PROP_INDEX"
                        DirectCast(args(2), Pointer).Fill(DirectCast(args(0), Ped).Prop(I(args(1))))
                    Case "SET_CHAR_PROP_INDEX"
                        DirectCast(args(0), Ped).Prop(I(args(1))) = I(args(2))
                    Case "DAMAGE_CHAR"
                        DirectCast(args(0), Ped).Health -= I(args(1))
                    Case "STORE_WANTED_LEVEL"
                        DirectCast(args(1), Pointer).Fill(pl.WantedLevel)
                    Case "ALTER_WANTED_LEVEL"
                        pl.PendingWanted = I(args(1))
                    Case "ALTER_WANTED_LEVEL_NO_DROP"
                        pl.PendingWanted = Math.Max(pl.WantedLevel, I(args(1)))
                    Case "APPLY_WANTED_LEVEL_CHANGE_NOW"
                        pl.WantedLevel = pl.PendingWanted
                    Case "CLEAR_WANTED_LEVEL"
                        pl.WantedLevel = 0
                        pl.PendingWanted = 0
                    Case "CHANGE_PLAYER_MODEL"
                        ' A new character of that model where the old one stood; the old one leaves the world.
                        Dim old As Ped = pl.Character
                        Dim np As New Ped(ToModel(args(1)), old.Position, 200)
                        np.Heading = old.Heading
                        old.Delete()
                        World.Peds.Add(np)
                        pl.mCharacter = np
                    Case "GET_MOUSE_INPUT"
                        DirectCast(args(0), Pointer).Fill(Host.MouseDX)
                        DirectCast(args(1), Pointer).Fill(Host.MouseDY)
                    Case "IS_PLAYER_BEING_ARRESTED"
                        Return Host.Arrested
                    ' Always True here, unlike the game, which reports whether the animation set
                    ' has been loaded yet.
                    Case "HAVE_ANIMS_LOADED"
                        Return True
                    Case "SET_CHAR_ANIM_SPEED"
                        DirectCast(args(0), Ped).Animation.SetSpeed(CStr(args(1)), CStr(args(2)), CSng(args(3)))
                    ' The game searches for the nearest road node; here the given x and y come
                    ' back with height 0.
                    Case "GET_CLOSEST_CAR_NODE"
                        FillGround(args, 0, 3)
                        Return True
                    Case "GET_SAFE_POSITION_FOR_CHAR"
                        ' The game looks for a safe spot near the given point; here the same x and
                        ' y come back at height 0.
                        FillGround(args, 0, 4)
                        Return True
                    ' The game returns a pickup handle; here the out-value is the number of
                    ' pickups recorded so far.
                    Case "CREATE_PICKUP_ROTATE"
                        Host.Pickups.Add(ToModel(args(0)).Name & " at " & New Vector3(args(3), args(4), args(5)).ToString())
                        DirectCast(args(9), Pointer).Fill(Host.Pickups.Count)
                    Case "FLASH_BLIP"
                        DirectCast(args(0), Blip).Flashing = CBool(args(1))
                End Select
                Return Nothing
            End Function
            ''' <summary>Fills the three pointers from args(ptrAt) with the ground point under args(xAt), args(xAt + 1).</summary>
            Private Shared Sub FillGround(args As Object(), xAt As Integer, ptrAt As Integer)
                DirectCast(args(ptrAt), Pointer).Fill(args(xAt))
                DirectCast(args(ptrAt + 1), Pointer).Fill(args(xAt + 1))
                DirectCast(args(ptrAt + 2), Pointer).Fill(0)
            End Sub
            Private Shared Function I(o As Object) As Integer
                If TypeOf o Is Pointer Then o = DirectCast(o, Pointer).Value
                Return CInt(o)
            End Function
            Private Shared Function ToModel(o As Object) As Model
                If TypeOf o Is Model Then Return DirectCast(o, Model)
                If TypeOf o Is String Then Return New Model(CStr(o))
                Return New Model(CInt(o))
            End Function
            ''' <summary>An argument as logged: peds and vehicles by model name.</summary>
            Private Shared Function Show(o As Object) As String
                If o Is Nothing Then Return "Nothing"
                If TypeOf o Is Ped Then Return DirectCast(o, Ped).Model.Name
                If TypeOf o Is Vehicle Then Return DirectCast(o, Vehicle).Model.Name
                If TypeOf o Is Model Then Return DirectCast(o, Model).Name
                If TypeOf o Is Pointer Then Return "&" & Show(DirectCast(o, Pointer).Value)
                If TypeOf o Is String Then Return """" & CStr(o) & """"
                If TypeOf o Is Single OrElse TypeOf o Is Double Then Return Host.Num(CDbl(o))
                If TypeOf o Is IFormattable Then Return DirectCast(o, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
                If TypeOf o Is Boolean Then Return o.ToString()
                Return o.GetType().Name
            End Function
        End Class

    End Namespace
End Namespace
