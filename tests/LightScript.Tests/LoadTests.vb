Imports System.Windows.Forms
Imports GTA
Imports Xunit

''' <summary>
''' Loads all scripts through Start and checks their five class names in sorted order, then checks
''' that the T key sets the clock to 22:30, leaves daytime unlocked and shows one message.
''' </summary>
Public Class LoadTests
    <Fact>
    Public Sub AllFiveScriptsLoadAndTheEveningKeySetsTheClock()
        Dim names = Scripts.Start().Select(Function(s) s.GetType().Name).OrderBy(Function(n) n)

        Press(Keys.T)

        Assert.Equal({"FlashlightBodyGuards", "FlashlightPlayer", "LasersightPlayer", "PlayerSetup", "SwatLights"}, names)
        Assert.Equal({22, 30}, {ScriptHost.Hour, ScriptHost.Minute})
        Assert.False(ScriptHost.DayTimeLocked)
        Assert.Equal({"Time Changed To 22:30"}, ScriptHost.Screen)
    End Sub
End Class
