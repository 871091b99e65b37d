''' <summary>
''' Shows Settings as a setup section: one check box for each listed Boolean, plus a number box for
''' the interval and a time picker. Each box's text is the exact name of the Settings field it
''' mirrors. Activation reads those fields by reflection, and deactivation writes them back and then
''' saves SkyNZ.ini, so a box without a matching field fails on its lookup.
''' </summary>
Public Class Setup
    Inherits SetupTv.SectionSettings

    Dim Panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
    Dim UpdateInterval As New NumericUpDown
    Dim UpdateTime As New DateTimePicker With {.Format = DateTimePickerFormat.Time, .ShowUpDown = True}

    Public Sub New()
        For Each setting In {"AutoUpdate", "EveryHour", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun"}
            Panel.Controls.Add(New CheckBox With {.Text = setting})
        Next
        Panel.Controls.AddRange({UpdateInterval, UpdateTime})
        Controls.Add(Panel)
    End Sub

    Public Overrides Sub OnSectionActivated()
        For Each box In Panel.Controls.OfType(Of CheckBox)()
            box.Checked = GetType(Settings).GetField(box.Text).GetValue(Nothing)
        Next
        UpdateInterval.Value = Settings.UpdateInterval
        ' Only the time of day counts, and the picker takes no year before 1753.
        UpdateTime.Value = Today + Settings.UpdateTime.TimeOfDay
    End Sub

    Public Overrides Sub OnSectionDeActivated()
        For Each box In Panel.Controls.OfType(Of CheckBox)()
            GetType(Settings).GetField(box.Text).SetValue(Nothing, box.Checked)
        Next
        ' Its text, as Mono's Value misses a typed number.
        Settings.UpdateInterval = UpdateInterval.Text
        Settings.UpdateTime = UpdateTime.Value
        Settings.Save()
    End Sub
End Class
