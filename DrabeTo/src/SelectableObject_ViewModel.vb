' Holds two observable view models. The first is a base whose IsSelected raises a change notice
' only when the value really changes. The second is the top bar's model, whose InfoText and
' RecordingDevices setters also announce the derived InfoBtnEnabled and Recording, so bound views
' refresh both.
Imports DataStorageLibrary

Public MustInherit Class SelectableObject_ViewModel
    Inherits ObservableObject

    Public Property IsSelected As Boolean
        Get
            Return _selected
        End Get
        Set(value As Boolean)
            If _selected <> value Then
                _selected = value
                NotifyPropertyChanged(NameOf(IsSelected))
            End If
        End Set
    End Property
    Private _selected As Boolean

    Public Sub New()
    End Sub
End Class


Public Class TopMenu_ViewModel
    Inherits ObservableObject

#Region "Properties"

    Public Property InfoText As String
        Get
            Return _infoText
        End Get
        Set(value As String)
            _infoText = value
            NotifyPropertyChanged(NameOf(InfoText))
            ' InfoBtnEnabled has no setter and depends only on InfoText, so it must be announced
            ' here or bindings keep the old state.
            NotifyPropertyChanged(NameOf(InfoBtnEnabled))
        End Set
    End Property
    Private _infoText As String


    Public ReadOnly Property InfoBtnEnabled As Boolean
        Get
            ' Whitespace-only text counts as empty, so "  " disables the button.
            If String.IsNullOrWhiteSpace(InfoText) Then Return False Else Return True
        End Get
    End Property

    Public Property RecordingDevices As Integer
        Get
            Return _recordDevices
        End Get
        Set(value As Integer)
            _recordDevices = value
            NotifyPropertyChanged(NameOf(RecordingDevices))
            NotifyPropertyChanged(NameOf(Recording))
        End Set
    End Property
    Private _recordDevices As Integer

    Public ReadOnly Property Recording As Boolean
        Get
            ' A count of 2 reads as recording; zero or a negative count reads as not recording.
            If RecordingDevices > 0 Then Return True Else Return False
        End Get
    End Property

#End Region


End Class
