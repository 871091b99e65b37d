' Stands in for the TV Server and its setup program, which are not here.
Namespace TvEngine
    Public Interface ITvServerPlugin
        ReadOnly Property Author As String
        ReadOnly Property MasterOnly As Boolean
        ReadOnly Property Name As String
        ReadOnly Property Setup As SetupTv.SectionSettings
        ReadOnly Property Version As String
        Sub Start(ByVal controller As TvControl.IController)
        Sub [Stop]()
    End Interface
End Namespace

Namespace TvControl
    Public Interface IController
    End Interface
End Namespace

Namespace TvLibrary.Log
    Public Module Log
        Public Sub Write(ByVal text As String)
            Console.WriteLine(Now & " " & text)
        End Sub
    End Module
End Namespace

Namespace SetupTv
    Public Class SectionSettings
        Inherits UserControl

        Public Overridable Sub OnSectionActivated()
        End Sub

        Public Overridable Sub OnSectionDeActivated()
        End Sub
    End Class
End Namespace

Module TvServer
    Sub Main(ByVal args As String())
        Dim plugins As New List(Of TvEngine.ITvServerPlugin)
        For Each file In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            For Each type In Reflection.Assembly.LoadFrom(file).GetExportedTypes()
                If type.GetInterface("ITvServerPlugin") IsNot Nothing Then plugins.Add(Activator.CreateInstance(type))
            Next
        Next
        For Each plugin In plugins
            TvLibrary.Log.Log.Write(plugin.Name & " " & plugin.Version & " by " & plugin.Author)
            If args.Contains("setup") Then
                Dim section = plugin.Setup, window As New Form With {.Text = plugin.Name}
                section.Dock = DockStyle.Fill
                window.Controls.Add(section)
                AddHandler window.FormClosing, Sub() section.OnSectionDeActivated()
                section.OnSectionActivated()
                Application.Run(window)
            Else
                ' The TV Server hands each plugin its controller, but this stub starts every
                ' plugin with Nothing.
                plugin.Start(Nothing)
            End If
        Next
        If args.Contains("setup") Then Return
        Console.ReadLine()
        plugins.ForEach(Sub(plugin) plugin.Stop())
    End Sub
End Module
