Imports System.Windows

''' <summary>
''' The WPF application. MainMenu is the main window of the program.
''' </summary>
Partial Public Class App
    Inherits Application

    Public Shared ReadOnly Property MainMenu As Window
        Get
            If Current Is Nothing Then Return Nothing
            Return Current.MainWindow
        End Get
    End Property

End Class
