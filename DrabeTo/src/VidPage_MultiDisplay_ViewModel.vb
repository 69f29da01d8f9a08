Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports VideoLibrary

''' <summary>
''' Page model of the multi view: the cameras of the four slots (settings MultiSerial1..4) shown
''' together in the layout MultiShape. FullscreenMulti hides the menu tabs.
''' </summary>
Public Class VidPage_MultiDisplay_ViewModel
    Inherits AxPageVM

    ''' <summary>
    ''' Kept only in this object, unlike Shape, which lives in the settings.
    ''' </summary>
    Private _fullscreenMulti As Boolean
    ''' <summary>
    ''' The command parameter must be a VideoQuadDisplay; CType fails for other values.
    ''' </summary>
    Private ReadOnly _shapeCommand As New SimpleCommand(Sub(p) Shape = CType(p, VideoQuadDisplay))
    ''' <summary>
    ''' Toggles through the property so the page and the parent menu are notified.
    ''' </summary>
    Private ReadOnly _fullscreenCommand As New SimpleCommand(Sub(p) FullscreenMulti = Not FullscreenMulti)

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Public Overrides ReadOnly Property PageName As String
        Get
            Return aDB.Strings.Video_MultiView_Pagename
        End Get
    End Property

    ''' <summary>
    ''' The slots in order 1 to 4; an empty slot holds Nothing.
    ''' </summary>
    Public ReadOnly Property Videos As New ObservableCollection(Of Camera_ViewModel)

    Public Property Shape As VideoQuadDisplay
        Get
            Return aDB.MultiShape
        End Get
        Set(value As VideoQuadDisplay)
            aDB.MultiShape = value
            NotifyPropertyChanged(NameOf(Shape))
        End Set
    End Property

    Public Property FullscreenMulti As Boolean
        Get
            Return _fullscreenMulti
        End Get
        Set(value As Boolean)
            _fullscreenMulti = value
            NotifyPropertyChanged(NameOf(FullscreenMulti))
            ' The parent menu reads FullscreenMulti through HideTabs, so it must re-evaluate its
            ' tabs.
            If parentmenu IsNot Nothing Then parentmenu.NotifyPropertyChanged(NameOf(parentmenu.HideTabs))
        End Set
    End Property

    Public ReadOnly Property ShapeCommand As ICommand
        Get
            Return _shapeCommand
        End Get
    End Property

    Public ReadOnly Property FullscreenCommand As ICommand
        Get
            Return _fullscreenCommand
        End Get
    End Property

    Private Sub CameraList_Changed(sender As Object, e As EventArgs)
        UpdatePage()
    End Sub

    Friend Overrides Sub UpdatePage()
        ' Removing before adding keeps a single subscription when UpdatePage runs repeatedly.
        RemoveHandler CameraListChanged, AddressOf CameraList_Changed
        AddHandler CameraListChanged, AddressOf CameraList_Changed
        ' Releases the cameras selected by the previous run, so Videos is rebuilt from scratch.
        ReleaseVideos()
        For Each serial In {aDB.MultiSerial1, aDB.MultiSerial2, aDB.MultiSerial3, aDB.MultiSerial4}
            ' In Visual Basic an empty serial equals Nothing, so an unset slot, like an unknown
            ' serial, gives no camera.
            Dim cam = aCameras.FirstOrDefault(Function(c) serial <> Nothing AndAlso c.SerialNumber = serial)
            If cam IsNot Nothing Then cam.SetSelection(Me)
            ' Nothing is added too, so Videos always has four entries with slot 1 first.
            Videos.Add(cam)
        Next
        NotifyPropertyChanged(NameOf(Shape))
    End Sub

    ''' <summary>
    ''' keepalive is not used; after this call, camera list changes no longer refill the slots.
    ''' </summary>
    Friend Overrides Sub ClosePage(Optional keepalive As Boolean = False)
        ReleaseVideos()
        RemoveHandler CameraListChanged, AddressOf CameraList_Changed
    End Sub

    Private Sub ReleaseVideos()
        ' Empty slots hold Nothing and are skipped; each camera selected in UpdatePage is
        ' released.
        For Each cam In Videos.Where(Function(c) c IsNot Nothing)
            cam.ReleaseSelection(Me)
        Next
        Videos.Clear()
    End Sub

End Class
