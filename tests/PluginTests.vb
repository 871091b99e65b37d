''' <summary>
''' Checks when the plugin's tick starts a grab. Grabs sets LastUpdate, calls OnTick and counts any
''' change to LastUpdate as a grab. Settings is shared, so each construction sets AutoUpdate,
''' EveryHour, an interval of 6 and IsGrabbing, then starts the plugin, while other fields keep what
''' earlier tests left. In hourly mode, a last update 5 hours old must not grab, but one 7 hours old
''' must. In daily mode, an unchecked weekday or a last update already today blocks the grab. No
''' grab is expected during SkyGrabber's own grab or with AutoUpdate off.
''' </summary>
Public Class PluginTests
    Dim Plugin As New Sky_NZGrabber

    Public Sub New()
        Settings.AutoUpdate = True
        Settings.EveryHour = True
        Settings.UpdateInterval = 6
        Settings.IsGrabbing = True
        Plugin.Start(Nothing)
    End Sub

    Function Grabs(ByVal lastUpdate As Date) As Boolean
        Settings.LastUpdate = lastUpdate
        Plugin.OnTick()
        Return Settings.LastUpdate <> lastUpdate
    End Function

    <Fact> Public Sub HourlyGrabsAfterTheInterval()
        Assert.False(Grabs(Now.AddHours(-5)))
        Assert.True(Grabs(Now.AddHours(-7)))
        Assert.False(Settings.IsGrabbing)
        Plugin.Stop()
        Settings.LastUpdate = Date.MinValue
        Plugin.GetType().GetMethod("timer_Elapsed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Plugin, {Nothing, Nothing})
    End Sub

    <Fact> Public Sub DailyGrabsOnACheckedDayOnce()
        Settings.EveryHour = False
        Settings.UpdateTime = Now
        Dim day = GetType(Settings).GetField(Now.DayOfWeek.ToString().Remove(3))
        day.SetValue(Nothing, False)
        Assert.False(Grabs(Today.AddDays(-1)))
        day.SetValue(Nothing, True)
        Assert.False(Grabs(Today))
        Assert.True(Grabs(Today.AddDays(-1)))
    End Sub

    <Fact> Public Sub NoGrabWhileBusyOrOff()
        Dim grabber As New SkyGrabber, skipped = False
        AddHandler grabber.OnMessage, Sub() skipped = Not Grabs(Date.MinValue)
        grabber.Grab()
        Assert.True(skipped)
        Settings.AutoUpdate = False
        Assert.False(Grabs(Date.MinValue))
    End Sub

    <Fact> Public Sub SetupShowsAndSaves()
        Dim section = Plugin.Setup
        section.OnSectionActivated()
        Dim autoUpdate As CheckBox = section.Controls(0).Controls(0)
        Assert.True(autoUpdate.Checked)
        autoUpdate.Checked = False
        section.OnSectionDeActivated()
        Assert.Contains("AutoUpdate=False", IO.File.ReadAllLines("SkyNZ.ini"))
    End Sub
End Class
