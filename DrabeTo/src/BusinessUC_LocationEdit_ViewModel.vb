' Edits a location record for a view: SetDataObject, reached through the IBusinessObjectUC
' interface, puts a fresh AxLocation in place and starts loading its picture in the background.
' Two conditional commands let the user pick or remove that picture. Their enabled checks read the
' location and the loaded bitmap, so they change as SetDataObject, SetImage and RemoveImage
' replace those fields and raise notifications.
Imports System.ComponentModel
Imports DataStorageLibrary
Imports System.ComponentModel.Design
Imports System.IO
Imports Microsoft.Win32
Imports System.Security
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Public Class BusinessUC_LocationEdit_ViewModel
    Inherits ObservableObject
    Implements IBusinessObjectUC

    Private _locedit As AxLocation
    ''' <summary>
    ''' Set only by SetImage after loading finishes and cleared by RemoveImage.
    ''' </summary>
    Private pic As BitmapImage

#Region "Public ReadOnly Properties"
    Public ReadOnly Property LocEdit As AxLocation
        Get
            Return _locedit
        End Get
    End Property

    Public ReadOnly Property MyPicture As BitmapImage
        Get
            Return pic
        End Get
    End Property
#End Region

#Region "Commands"

    Private ReadOnly myAddImage As ConditionalCommand
    Private ReadOnly myDeleteImage As ConditionalCommand

    Public ReadOnly Property SelectImageCommand As ICommand
        Get
            Return myAddImage
        End Get
    End Property

    Public ReadOnly Property DeleteImageCommand As ICommand
        Get
            Return myDeleteImage
        End Get
    End Property
#Region "Check"

    Public ReadOnly Property SelectImageEnabled As Boolean
        Get

            If Not LocEdit Is Nothing Then Return True

            Return False
        End Get
    End Property

    Public ReadOnly Property DeleteImageEnabled As Boolean
        Get

            ' Removal needs both a location and a loaded picture, so it stays disabled while a
            ' load is still running.
            If Not LocEdit Is Nothing And Not MyPicture Is Nothing Then Return True

            Return False
        End Get
    End Property
#End Region

#End Region

#Region "New"
    Public Sub New()
        myAddImage = New ConditionalCommand(Sub() SelectImage(), Function() SelectImageEnabled, Me, gStrings.Cmd_ChangePicture_ToolTip)
        myDeleteImage = New ConditionalCommand(Sub() RemoveImage(), Function() DeleteImageEnabled, Me, gStrings.Cmd_DeletePicture_ToolTip)
    End Sub
#End Region

#Region "SetDataOject"
    ''' <summary>
    ''' Nothing means a new, empty location. Otherwise the input must convert to AxLocation, and its
    ''' values are copied into a new instance, so edits act on that instance rather than on the
    ''' passed object.
    ''' </summary>
    Friend Sub SetDataObject(Input As ISavable) 'Have to use Interface , avoiding IVMSetDataObject 
        If Input Is Nothing Then
            'New Object
            _locedit = New AxLocation
        Else
            'Copy One
            Dim input1 As AxLocation = Input
            _locedit = New AxLocation

            LocEdit.Copy(input1)
        End If

        SetImage(LocEdit.PicturePath)


        'Notify that source property changed
        NotifyPropertyChanged(gStrings.LocationProp_Name_PropertyName)
        NotifyPropertyChanged(gStrings.Cmd_ChangePicture_ToolTip)
        NotifyPropertyChanged(gStrings.Cmd_DeletePicture_ToolTip)

    End Sub

    Private Sub IBusinessObjectUC_SetDataObject(p0 As ISavable) Implements IBusinessObjectUC.SetDataObject
        SetDataObject(p0)
    End Sub

    ''' <summary>
    ''' Async Sub: callers return at once, while the bitmap loads on a thread pool task and is
    ''' assigned only when it completes.
    ''' </summary>
    Private Async Sub SetImage(Path As String)
        Dim img = Await Task.Run(Function() FileFolderUtilities.LoadBitmapImage(Path))
        pic = img 'Appare dopo, ma non crea problemi
        NotifyPropertyChanged(gStrings.Cmd_RemovePicture_ToolTip)
        NotifyPropertyChanged(gStrings.Cmd_DeletePicture_ToolTip)

    End Sub

#End Region

    Private Sub SelectImage()
        'Select Image From File Browser
        Dim ImagePath As String
        ImagePath = FileFolderUtilities.SelectImagePath()
        ' In VB a Nothing string compares equal to String.Empty, so both results leave the
        ' location and picture unchanged.
        If ImagePath <> String.Empty Then
            LocEdit.PicturePath = ImagePath
            SetImage(LocEdit.PicturePath)       'Show Image
        End If


    End Sub

    Private Sub RemoveImage()
        ' Cleared at once, so DeleteImageEnabled turns false immediately.
        pic = Nothing

        LocEdit.PicturePath = Nothing
        NotifyPropertyChanged(gStrings.Cmd_RemovePicture_ToolTip)
        NotifyPropertyChanged(gStrings.Cmd_ChangePicture_ToolTip)
        NotifyPropertyChanged(gStrings.Cmd_DeletePicture_ToolTip)
    End Sub

End Class
