' Tuning a DVB-S card and decoding its tables into the server's database is not here.
Public Class SkyGrabber
    Public Event OnMessage(ByVal Text As String, ByVal UpdateLast As Boolean)

    Public Sub Grab()
        Settings.IsGrabbing = True
        Settings.Save()
        RaiseEvent OnMessage("Grab started", False)
        RaiseEvent OnMessage("Grab ended", False)
        Settings.LastUpdate = Now
        Settings.IsGrabbing = False
        Settings.Save()
    End Sub
End Class
