Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the script in the stand-in host, and reads or sets its private state by name.
''' </summary>
Public Module TestSupport
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>A fresh world (episode as given) and a script that has loaded on its first frame.</summary>
    Public Function StartScript(Optional episode As Integer = 0) As V_Style
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Host.Reset()
        Game.CurrentEpisode = episode
        Dim s As New V_Style()
        Host.Frame(s)
        Return s
    End Function

    Public Sub Frames(s As V_Style, n As Integer)
        For i As Integer = 1 To n
            Host.Frame(s)
        Next
    End Sub

    Public Function GetF(obj As Object, name As String) As Object
        Dim t As Type = If(TypeOf obj Is Type, CType(obj, Type), obj.GetType())
        Return t.GetField(name, Flags).GetValue(If(TypeOf obj Is Type, Nothing, obj))
    End Function

    Public Sub SetF(obj As Object, name As String, value As Object)
        Dim t As Type = If(TypeOf obj Is Type, CType(obj, Type), obj.GetType())
        t.GetField(name, Flags).SetValue(If(TypeOf obj Is Type, Nothing, obj), value)
    End Sub

    Public Function CallM(obj As Object, name As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(name, Flags).Invoke(obj, args)
    End Function

    ''' <summary>A character's TPlayerInfo: "NikoInfo", "LuisInfo" or "JohnnyInfo".</summary>
    Public Function Info(name As String) As Object
        Return GetF(GetType(V_Style), name)
    End Function

    Public Function Player() As Ped
        Return Game.LocalPlayer.Character
    End Function

    Public Function Drew(text As String) As Boolean
        Return Host.LastDraws.Any(Function(l) l.Contains(text))
    End Function

    Public Function Called(native As String) As Integer
        Return Host.Natives.Where(Function(n) n.StartsWith(native & "(")).Count()
    End Function
End Module

Public Module KeyPresses
    ''' <summary>One press of a key: held over one frame, released over the next.</summary>
    Public Sub Press(s As V_Style, key As String, Optional times As Integer = 1)
        For i As Integer = 1 To times
            Host.Hold(key)
            Host.Frame(s)
            Host.Release(key)
            Host.Frame(s)
        Next
    End Sub
End Module
