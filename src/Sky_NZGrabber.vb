' Runs as a TV server plugin that decides when to start a channel and EPG grab. Start creates the
' grabber, the settings and a ten-second timer. Each Elapsed event locks the instance and, while
' settings still exist, calls OnTick, which checks the schedule and may call Grab. Stop takes the
' same lock, halts the timer and clears both fields. Grabber messages are written to the server
' log unless flagged UpdateLast.
Imports System
Imports System.Timers
Imports TvControl
Imports TvEngine
Imports TvLibrary.Log
Imports TvEngine.Events
Imports SetupTv

Public Class Sky_NZGrabber

    Implements TvEngine.ITvServerPlugin


    Dim settings As Settings
    WithEvents skygrabber As SkyGrabber
    WithEvents timer As Timer

    Public Sub OnTick()
        ' Skips the whole check while a grab is running, so slow grabs are not started again by
        ' later ticks.
        If settings.IsGrabbing Then Return
        If settings.AutoUpdate Then
            If settings.EveryHour Then
                ' Interval mode grabs once UpdateInterval hours have passed since LastUpdate; with
                ' LastUpdate 08:00 and an interval of 6, the first tick after 14:00 calls Grab.
                If settings.LastUpdate.AddHours(settings.UpdateInterval) < Now Then
                    skygrabber.Grab()
                End If
            Else
                ' Scheduled mode matches an eleven-minute window starting at UpdateTime, only when
                ' LastUpdate is not already today; UpdateTime 03:20 matches 03:20 through 03:30.
                If Now.Hour = settings.UpdateTime.Hour AndAlso settings.LastUpdate.Date <> Now.Date AndAlso Now.Minute >= settings.UpdateTime.Minute AndAlso Now.Minute <= settings.UpdateTime.Minute + 10 Then
                    ' Today's weekday flag alone decides whether the matched window grabs.
                    Select Case Now.DayOfWeek
                        Case DayOfWeek.Monday
                            If settings.Mon Then skygrabber.Grab()
                        Case DayOfWeek.Tuesday
                            If settings.Tue Then skygrabber.Grab()
                        Case DayOfWeek.Wednesday
                            If settings.Wed Then skygrabber.Grab()
                        Case DayOfWeek.Thursday
                            If settings.Thu Then skygrabber.Grab()
                        Case DayOfWeek.Friday
                            If settings.Fri Then skygrabber.Grab()
                        Case DayOfWeek.Saturday
                            If settings.Sat Then skygrabber.Grab()
                        Case DayOfWeek.Sunday
                            If settings.Sun Then skygrabber.Grab()
                    End Select
                End If
            End If
        End If
    End Sub

#Region "ITvServerPlugin Members"

    Public ReadOnly Property [Author]() As String Implements ITvServerPlugin.Author
        Get
            Return "SelsaTo modified by Beltetra"
        End Get
    End Property

    Public ReadOnly Property MasterOnly() As Boolean Implements ITvServerPlugin.MasterOnly
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property [Name]() As String Implements ITvServerPlugin.Name
        Get
            Return "Sky NZ Channel and EPG Grabber"
        End Get
    End Property

    Public ReadOnly Property [Setup]() As SectionSettings Implements ITvServerPlugin.Setup
        Get
            Return New Setup
        End Get
    End Property

    Public Sub Start(ByVal controller As IController) Implements ITvServerPlugin.Start
        skygrabber = New SkyGrabber
        settings = New Settings
        ' Cleared at start so OnTick's first check does not skip grabbing.
        settings.IsGrabbing = False
        timer = New Timer
        ' Interval is in milliseconds; ten seconds is far shorter than the scheduled window, so
        ' the window is not missed.
        timer.Interval = 10000 'Wait 10 Seconds
        timer.Start()
    End Sub

    Public Sub [Stop]() Implements ITvServerPlugin.Stop
        ' Under the tick's lock, so no running or queued tick reads the cleared fields.
        SyncLock Me
            timer.Stop()
            settings = Nothing
            skygrabber = Nothing
        End SyncLock
    End Sub

    Public ReadOnly Property [Version]() As String Implements ITvServerPlugin.Version
        Get
            Return "1.6.0.1"
        End Get
    End Property

#End Region

    'Events
    Private Sub skygrabber_OnMessage(ByVal Text As String, ByVal UpdateLast As Boolean) Handles skygrabber.OnMessage
        ' Messages with UpdateLast True are dropped rather than logged.
        If UpdateLast = False Then Log.Write("Sky Plugin : " & Text)
    End Sub

    Private Sub timer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles timer.Elapsed
        ' System.Timers raises Elapsed on pool threads, so without this shared lock ticks could
        ' overlap each other or Stop.
        SyncLock Me
            ' A tick that gets the lock after Stop finds settings Nothing and does nothing.
            If settings IsNot Nothing Then OnTick()
        End SyncLock
    End Sub

End Class
