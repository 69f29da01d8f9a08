''' <summary>
''' Entry point of DrabeTo.exe: creates the WPF application and runs it. The start sequence itself
''' runs in App's Startup handler.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Dim app As New App
        app.InitializeComponent()
        app.Run()
    End Sub

End Module
