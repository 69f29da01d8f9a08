' Wraps a dive's comment and bailout lists in observable collections of view models for binding.
' The constructor wraps every entry of the dive's DiveComments and BailoutValues in a view model;
' the last two constructor arguments mark it as a comment or a bailout entry. The add commands
' create one new entry and append it both to the view-model collection and to the dive's own list,
' so the two stay in the same order. The page lifecycle methods do nothing.
Imports DataStorageLibrary


Public Class DiveSubPage_Comments_ViewModel
    Inherits ObservableObject
    Implements ISubPage

    Private ReadOnly mDive As AxDive

    ''' <summary>
    ''' Starts from the constructor's lock argument; the setter raises change notification so bound
    ''' views pick up new values.
    ''' </summary>
    Private mDescriptionLocked As Boolean = False

    Public ReadOnly Property Dive As AxDive
        Get
            Return Me.mDive
        End Get
    End Property
    ''' <summary>
    ''' Filled once in the constructor and never rebuilt from the dive, so changes must go through
    ''' the add commands to stay in step with Dive.DiveComments.
    ''' </summary>
    Public ReadOnly Property DiveCommentVMs As ObjectModel.ObservableCollection(Of TimeStampedString_ViewModel)
    Public ReadOnly Property BailoutVMs As ObjectModel.ObservableCollection(Of TimeStampedString_ViewModel)
    Public Property DescriptionLocked As Boolean
        Get
            Return Me.mDescriptionLocked
        End Get
        Set(value As Boolean)
            Me.mDescriptionLocked = value
            NotifyPropertyChanged(NameOf(DescriptionLocked))
        End Set
    End Property

    Public Sub New(ByVal d As AxDive, ByVal lock As Boolean)
        Me.mDescriptionLocked = lock

        Me.mDive = d
        Me.DiveCommentVMs = New ObjectModel.ObservableCollection(Of TimeStampedString_ViewModel)
        ' Entries are wrapped in list order, so index i here matches index i in the dive's list.
        For Each c As TimeStampedString In Me.Dive.DiveComments
            Me.DiveCommentVMs.Add(New TimeStampedString_ViewModel(c, Me, True, False))
        Next
        Me.BailoutVMs = New ObjectModel.ObservableCollection(Of TimeStampedString_ViewModel)
        For Each b As TimeStampedString In Me.Dive.BailoutValues
            Me.BailoutVMs.Add(New TimeStampedString_ViewModel(b, Me, False, True))
        Next
    End Sub
    Public ReadOnly Property AddDiveCommentCommand As Windows.Input.ICommand = New SimpleCommand(AddressOf AddDiveCommentExec)
    Public ReadOnly Property AddBailoutCommand As Windows.Input.ICommand = New SimpleCommand(AddressOf AddBailoutExec)

    ''' <summary>
    ''' Adds the view model first and then the raw entry, keeping both collections the same length.
    ''' </summary>
    Private Sub AddDiveCommentExec(ByVal obj As Object)
        Dim newStr = New TimeStampedString()
        Me.DiveCommentVMs.Add(New TimeStampedString_ViewModel(newStr, Me, True, False))
        Me.Dive.DiveComments.Add(newStr)
    End Sub
    Private Sub AddBailoutExec(ByVal obj As Object)
        ' A new bailout starts with empty text and the bailout pressure unit currently set in the
        ' system settings.
        Dim newStr = New TimeStampedString(My.Resources.String_Empty, DDMSystem.GetInstance.BailoutPressureUnit.ToString())
        Me.BailoutVMs.Add(New TimeStampedString_ViewModel(newStr, Me, False, True))
        Me.Dive.BailoutValues.Add(newStr)
    End Sub

    Friend Sub UpdatePage() Implements ISubPage.UpdatePage
    End Sub
    Friend Sub ClosePage() Implements ISubPage.ClosePage
    End Sub
    Friend Sub CloseSubPage(Optional keepalive As Boolean = False) Implements ISubPage.CloseSubPage
    End Sub

End Class
