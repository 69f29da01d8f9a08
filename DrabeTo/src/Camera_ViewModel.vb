Imports System.Windows.Input
Imports VideoLibrary

''' <summary>
''' A camera of the video module as the video pages show it. Camera is Nothing for the blank
''' entry of the slot lists. A page that shows the camera's picture holds a selection on it
''' (SetSelection, or Incorporate for the camera selector); the preview runs while one is held.
''' </summary>
Public Class Camera_ViewModel
    Inherits SelectableObject_ViewModel

    Private ReadOnly _holders As New List(Of Object)
    Private ReadOnly _snapshotCommand As New SimpleCommand(Sub(p) TakeSnapshot())
    Private ReadOnly _fullScreenCommand As New SimpleCommand(Sub(p) ShowFullScreen())

    Public Sub New(cam As Camera)
        _Camera = cam
    End Sub

    Public ReadOnly Property Camera As Camera

    Public ReadOnly Property SerialNumber As String
        Get
            If Camera Is Nothing Then Return String.Empty
            Return Camera.SerialNumber
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            If Camera Is Nothing Then Return A.AppState.GetAPP_Settings.Strings.Video_Label_BlankCamera
            Return Camera.DeviceName
        End Get
    End Property

    ''' <summary>
    ''' True while a page shows this camera's picture.
    ''' </summary>
    Public ReadOnly Property StreamPreview As Boolean
        Get
            Return _holders.Count > 0
        End Get
    End Property

    Public ReadOnly Property StreamButtonToolTip As String
        Get
            If StreamPreview Then Return A.AppState.GetAPP_Settings.Strings.Video_Label_CurrentlyDisplayed
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' The page owner shows this camera; the first holder starts the preview.
    ''' </summary>
    Public Sub SetSelection(owner As Object)
        If _holders.Contains(owner) Then Exit Sub
        _holders.Add(owner)
        If _holders.Count = 1 AndAlso Camera IsNot Nothing Then Camera.StartPreview()
        NotifyPropertyChanged(NameOf(StreamPreview))
    End Sub

    ''' <summary>
    ''' The page owner no longer shows this camera; the last holder stops the preview.
    ''' </summary>
    Public Sub ReleaseSelection(owner As Object)
        If Not _holders.Remove(owner) Then Exit Sub
        If _holders.Count = 0 AndAlso Camera IsNot Nothing Then Camera.StopPreview()
        NotifyPropertyChanged(NameOf(StreamPreview))
    End Sub

    Public ReadOnly Property SnapshotCommand As ICommand
        Get
            Return _snapshotCommand
        End Get
    End Property

    ''' <summary>
    ''' Takes a picture into the image folder of the open project, lets the user put the time stamp
    ''' on it and opens it in Paint.
    ''' </summary>
    Private Sub TakeSnapshot()
        If Camera Is Nothing Then Exit Sub
        Dim taken As Date = Date.Now
        Dim project = A.AppState.GetProject()?.MyProject
        Dim folder As String = If(project Is Nothing, IO.Path.GetTempPath(), project.Path & project.Name & Globals.ImageFolderSuffix)
        IO.Directory.CreateDirectory(folder)
        Dim path As String = IO.Path.Combine(folder, taken.ToString("yyyy-MM-ddTHH-mm-ss") & "-" & Name & ".bmp")
        Dim image = Camera.TakeSnapshot(path)
        If Not IO.File.Exists(path) Then Exit Sub

        Dim textVM As New WndVideoSnapshotTextEdit_ViewModel(path, image, taken)
        Dim textWnd As New WndVideoSnapshotTextEdit_View(textVM)
        AddHandler textVM.PropertyChanged, Sub(sender, e) textWnd.Close()
        textWnd.ShowDialog()
        If textVM.Applied Then
            Dim paintVM As New WndVideoSnapshotPaint_ViewModel(path)
            paintVM.ShowDialog()
        End If
    End Sub

    Public ReadOnly Property FullScreenCommand As ICommand
        Get
            Return _fullScreenCommand
        End Get
    End Property

    ''' <summary>
    ''' Shows the preview in the full-screen window, in the camera's picture ratio, until it closes.
    ''' </summary>
    Private Sub ShowFullScreen()
        If Camera Is Nothing Then Exit Sub
        Dim wnd As New WndVideoFullScreen(Camera.Settings.Ratio)
        AddHandler wnd.Shown, Sub() Camera.RedrawPreview(wnd.VideoPanel1.Handle, wnd.VideoPanel1.ClientRectangle)
        AddHandler wnd.VideoPanel1.Click, Sub() wnd.Close()
        wnd.ShowDialog()
        NotifyPropertyChanged(NameOf(StreamPreview))
    End Sub

    Public Sub Incorporate()
        IsSelected = True
        SetSelection(Me)
    End Sub

    Public Sub Unincorporate()
        IsSelected = False
        ReleaseSelection(Me)
    End Sub

End Class
