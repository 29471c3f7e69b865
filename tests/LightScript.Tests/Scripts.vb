Imports System.IO
Imports System.Windows.Forms
Imports GTA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the scripts as the game does: a new stand-in world, LightScript.ini beside LightScript.dll,
''' and every script loaded through the host's loader.
''' </summary>
Friend Module Scripts
    Friend Function Start(Optional settings As String = "") As List(Of Script)
        ScriptHost.NewWorld()
        Dim dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LightScript.dll")
        File.WriteAllText(Path.ChangeExtension(dll, ".ini"), "[SETTINGS]" & vbLf & settings)
        Return ScriptHost.Load(dll)
    End Function

    ''' <summary>A key press as the Host makes it: the bound handlers, then one tick.</summary>
    Friend Sub Press(key As Keys)
        ScriptHost.Press(key)
        ScriptHost.Tick()
    End Sub

    Friend Function Lights(model As String) As [Object]()
        Return World.GetAllObjects(model)
    End Function
End Module
