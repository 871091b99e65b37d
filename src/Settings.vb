' Shared, so the tick sees what the grabber sets; kept in SkyNZ.ini.
Public Class Settings
    Public Shared AutoUpdate, EveryHour, IsGrabbing, Mon, Tue, Wed, Thu, Fri, Sat, Sun As Boolean
    Public Shared UpdateInterval As Integer
    Public Shared UpdateTime, LastUpdate As Date

    ''' <summary>
    ''' Runs once, before any field is first used, and fills fields from SkyNZ.ini in the current
    ''' directory. Each line must be Name=value, naming a public shared field with an
    ''' invariant-culture value; any other line makes the lookup or the conversion throw.
    ''' </summary>
    Shared Sub New()
        If Not IO.File.Exists("SkyNZ.ini") Then Return
        For Each line In IO.File.ReadAllLines("SkyNZ.ini")
            Dim pair = line.Split("="c), field = GetType(Settings).GetField(pair(0))
            field.SetValue(Nothing, Convert.ChangeType(pair(1), field.FieldType, Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub

    Public Shared Sub Save()
        ' Writes every public field, IsGrabbing and LastUpdate included, in the Name=value form
        ' that the shared constructor reads back.
        IO.File.WriteAllLines("SkyNZ.ini", From field In GetType(Settings).GetFields() Select
            field.Name & "=" & Convert.ToString(field.GetValue(Nothing), Globalization.CultureInfo.InvariantCulture))
    End Sub
End Class
