Imports System.Diagnostics
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Input

''' <summary>
''' The time stamp put on a snapshot: its text (the snapshot time in the settings' formats), its
''' place in percent of the picture and its font size (settings SnapshotOverlayX/Y/FontSize).
''' Apply writes it into the picture and keeps place and size as the new settings.
''' </summary>
Public Class WndVideoSnapshotTextEdit_ViewModel
    Inherits ObservableObject

    Private ReadOnly _applyCommand As New SimpleCommand(Sub(p) Apply())

    Public Sub New(imagePath As String, image As Windows.Media.ImageSource, taken As Date)
        _ImagePath = imagePath
        _Image = image
        Text = taken.ToString(aDB.DateFormat & " " & aDB.TimeFormat)
        X = aDB.SnapshotOverlayX
        Y = aDB.SnapshotOverlayY
        FontSize = aDB.SnapshotOverlayFontSize
    End Sub

    Public ReadOnly Property ImagePath As String
    Public ReadOnly Property Image As Windows.Media.ImageSource
    Public Property Text As String
    Public Property X As Integer
    Public Property Y As Integer
    Public Property FontSize As Integer
    Public ReadOnly Property Applied As Boolean

    Public ReadOnly Property ApplyCommand As ICommand
        Get
            Return _applyCommand
        End Get
    End Property

    Private Sub Apply()
        WriteText(ImagePath, Text, X, Y, FontSize)
        aDB.SnapshotOverlayX = X
        aDB.SnapshotOverlayY = Y
        aDB.SnapshotOverlayFontSize = FontSize
        _Applied = True
        NotifyPropertyChanged(NameOf(Applied))
    End Sub

End Class

''' <summary>
''' Writing the time stamp into a snapshot file.
''' </summary>
Friend Module SnapshotText

    ''' <summary>
    ''' Draws text into the picture at x and y percent of its width and height (its top left corner
    ''' there, kept inside the picture) with a font of fontSize pixels, and saves it in its format.
    ''' </summary>
    Friend Sub WriteText(path As String, text As String, x As Integer, y As Integer, fontSize As Integer)
        Dim bmp As Bitmap
        Dim format As Imaging.ImageFormat
        Using original As New Bitmap(path)
            bmp = New Bitmap(original)
            format = original.RawFormat
        End Using
        Using bmp
            Using g = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericSansSerif, fontSize, GraphicsUnit.Pixel)
                Dim size = g.MeasureString(text, font)
                Dim left = Math.Max(0F, Math.Min(bmp.Width * x / 100.0F, bmp.Width - size.Width))
                Dim top = Math.Max(0F, Math.Min(bmp.Height * y / 100.0F, bmp.Height - size.Height))
                g.DrawString(text, font, Brushes.White, left, top)
            End Using
            bmp.Save(path, format)
        End Using
    End Sub

End Module

''' <summary>
''' Opens a snapshot in Paint inside the paint window: the program runs in the window's panel and
''' the window closes when it exits.
''' </summary>
Public Class WndVideoSnapshotPaint_ViewModel
    Inherits ObservableObject

    Public Sub New(imagePath As String)
        _ImagePath = imagePath
    End Sub

    Public ReadOnly Property ImagePath As String

    Public Sub ShowDialog()
        Dim wnd As New WndVideoSnapshotPaint_View(Me)
        AddHandler wnd.Loaded, Sub() StartPaint(wnd)
        wnd.ShowDialog()
    End Sub

    Private Sub StartPaint(wnd As WndVideoSnapshotPaint_View)
        wnd.PaintProc.StartInfo = New ProcessStartInfo("mspaint.exe", """" & ImagePath & """")
        wnd.PaintProc.EnableRaisingEvents = True
        wnd.PaintProc.Start()
        wnd.PaintProc.WaitForInputIdle()
        SetParent(wnd.PaintProc.MainWindowHandle, wnd.PaintPanel.Handle)
        ShowWindow(wnd.PaintProc.MainWindowHandle, SW_MAXIMIZE)
    End Sub

    Private Const SW_MAXIMIZE As Integer = 3

    <DllImport("user32.dll")>
    Private Shared Function SetParent(child As IntPtr, parent As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Shared Function ShowWindow(hwnd As IntPtr, command As Integer) As Boolean
    End Function

End Class
