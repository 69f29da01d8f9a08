' Lets the user browse, add, rename and delete planning templates and edit the selected one
' through a nested planning view model. UpdatePage rebuilds the local list with the system default
' planning first, followed by the system's stored templates, and selects the first entry. Each
' selection change closes the previous nested view model and builds a new one for the new
' selection. Add and delete change both the system template list and the local list, so the two
' hold the same objects.
Imports DecoLibrary

Public Class OptionSubPage_Planning_ViewModel
    Inherits ObservableObject
    Implements ISubPage

    Private mSelectedPlanning As PlanningTemplate

    Private mAddPlanningCommand As New SimpleCommand(AddressOf AddPlanningExec)
    Private mDeletePlanningCommand As New ConditionalCommand(AddressOf DeletePlanningExec, Function() DeletePlanningEnabled, Me, NameOf(DeletePlanningEnabled))
    ''' <summary>
    ''' Rename reuses the delete condition, so the default planning cannot be renamed, and nothing
    ''' can be renamed while only one template is listed.
    ''' </summary>
    Private mRenamePlanningCommand As New ConditionalCommand(AddressOf RenamePlanningExec, Function() DeletePlanningEnabled, Me, NameOf(DeletePlanningEnabled))

    Private ReadOnly mPlanningTemplates As New ObjectModel.ObservableCollection(Of PlanningTemplate)

    ''' <summary>
    ''' Recreated on every selection change; Nothing while no planning is selected.
    ''' </summary>
    Private mDivePlanningVM As DiveSubPage_DivePlanning_ViewModel

#Region "Properties"
    Public ReadOnly Property PlanningTemplates As ObjectModel.ObservableCollection(Of PlanningTemplate)
        Get
            Return Me.mPlanningTemplates
        End Get
    End Property
    Public Property SelectedPlanning As PlanningTemplate
        Get
            Return Me.mSelectedPlanning
        End Get
        Set(value As PlanningTemplate)
            Me.mSelectedPlanning = value
            NotifyPropertyChanged(NameOf(SelectedPlanning))
            NotifyPropertyChanged(NameOf(DefaultSelected))
            NotifyPropertyChanged(NameOf(DeletePlanningEnabled))

            ' The old nested view model is closed before it is dropped so its cleanup runs; a new
            ' one is built only for a non-Nothing selection.
            If Me.DivePlanningVM IsNot Nothing Then
                Me.DivePlanningVM.ClosePage()
                Me.mDivePlanningVM = Nothing
            End If
            If (Not mSelectedPlanning Is Nothing) Then
                Me.mDivePlanningVM = New DiveSubPage_DivePlanning_ViewModel(mSelectedPlanning, False, True)
            End If
            NotifyPropertyChanged(NameOf(DivePlanningVM))
        End Set
    End Property
    Public ReadOnly Property DivePlanningVM As DiveSubPage_DivePlanning_ViewModel
        Get
            Return Me.mDivePlanningVM
        End Get
    End Property
    ''' <summary>
    ''' Stores nothing locally; it reads and writes the system setting PlanningOverwriteWithLast
    ''' directly.
    ''' </summary>
    Public Property LastIsDefault As Boolean
        Get
            Return DDMSystem.GetInstance.PlanningOverwriteWithLast
        End Get
        Set(value As Boolean)
            DDMSystem.GetInstance.PlanningOverwriteWithLast = value
            NotifyPropertyChanged(NameOf(LastIsDefault))
        End Set
    End Property
    Public ReadOnly Property DefaultSelected As Boolean
        Get
            ' Compares by reference, so a separate object with the same content as the default
            ' planning does not count as default.
            If (Not Me.SelectedPlanning Is Nothing) AndAlso Me.SelectedPlanning Is DDMSystem.GetInstance.DefaultPlanning Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fills the list and selects index 0, which is the default planning.
    ''' </summary>
    Public Sub New()
        Me.UpdatePage()
    End Sub

    Public ReadOnly Property AddPlanningCommand As Windows.Input.ICommand
        Get
            Return Me.mAddPlanningCommand
        End Get
    End Property
    Public ReadOnly Property DeletePlanningCommand As Windows.Input.ICommand
        Get
            Return Me.mDeletePlanningCommand
        End Get
    End Property
    Public ReadOnly Property RenamePlanningCommand As Windows.Input.ICommand
        Get
            Return Me.mRenamePlanningCommand
        End Get
    End Property

    Public ReadOnly Property DeletePlanningEnabled As Boolean
        Get
            ' Example: with only the default planning listed, the check for the default returns
            ' False before the count of 1 is even tested.
            If Me.SelectedPlanning Is Nothing Then Return False
            If Me.SelectedPlanning Is DDMSystem.GetInstance.DefaultPlanning Then Return False
            If Me.PlanningTemplates.Count <= 1 Then Return False

            Return True
        End Get
    End Property
#End Region

#Region "Command"
    Private Sub AddPlanningExec()
        'show wnd to change name
        Dim nameSelectionWnd = New Wnd_UserInput(My.Resources.DDM_Str_ChangeNamePlanning, My.Resources.String_Empty, DDMApp.MainWindow)
        ' ShowDialog blocks until the input window closes; Result and OutputText are read only
        ' afterwards.
        nameSelectionWnd.ShowDialog()

        ' Cancel, or an empty or whitespace-only name, leaves every list unchanged.
        If nameSelectionWnd.Result = MbResult.Apply AndAlso Not String.IsNullOrWhiteSpace(nameSelectionWnd.OutputText) Then

            'create a new planning and add it to the data
            Dim newPlanning As New PlanningTemplate(Me.SelectedPlanning, Nothing, Nothing)
            ' The template built on the line above takes the current selection as its first
            ' constructor argument; only its name comes from the dialog.
            newPlanning.RefName = nameSelectionWnd.OutputText
            ' The same object goes into both lists; assigning SelectedPlanning afterwards builds a
            ' nested view model for it.
            DDMSystem.GetInstance.PlanningTemplates.Add(newPlanning)
            Me.PlanningTemplates.Add(newPlanning)

            'update gui
            Me.SelectedPlanning = newPlanning
        End If
    End Sub
    Private Sub RenamePlanningExec()
        Dim nameSelectionWnd = New Wnd_UserInput(My.Resources.DDM_Str_ChangeNameProject, Me.SelectedPlanning.RefName, DDMApp.MainWindow)
        nameSelectionWnd.ShowDialog()

        If nameSelectionWnd.Result = MbResult.Apply AndAlso Not String.IsNullOrWhiteSpace(nameSelectionWnd.OutputText) Then
            ' The template object is renamed in place; no list is rebuilt.
            Me.SelectedPlanning.RefName = nameSelectionWnd.OutputText
        End If
    End Sub
    Private Sub DeletePlanningExec()
        ' The confirmation text is the planning name placed between two resource fragments.
        Dim msg = My.Resources.Info_Massage_Dialog_1 & Me.SelectedPlanning.RefName & My.Resources.Info_Massage_Dialog_2
        Dim msgBox = New Wnd_MsgBox(msg, MbButtons.YesNo, DDMApp.MainWindow)
        msgBox.ShowDialog()

        If msgBox.Result = MbResult.Yes Then
            ' Before deletion the list held more than one entry, so at least one remains after
            ' removal and index 0 below exists.
            DDMSystem.GetInstance.PlanningTemplates.Remove(Me.SelectedPlanning)
            Me.PlanningTemplates.Remove(Me.SelectedPlanning)
            NotifyPropertyChanged("DiveCount")
            ' Index 0 holds the default planning, which UpdatePage puts first and which can never
            ' be deleted.
            Me.SelectedPlanning = Me.PlanningTemplates(0)
        End If
    End Sub
#End Region

#Region "Planning/Loading"

    Friend Sub UpdatePage() Implements ISubPage.UpdatePage
        ' Rebuilt from scratch on each call, so calling it again does not duplicate entries.
        Me.PlanningTemplates.Clear()
        Me.PlanningTemplates.Add(DDMSystem.GetInstance.DefaultPlanning)
        For Each p In DDMSystem.GetInstance.PlanningTemplates
            Me.PlanningTemplates.Add(p)
        Next
        ' Selecting index 0 closes any existing nested view model and creates a fresh one for the
        ' default planning.
        Me.SelectedPlanning = Me.PlanningTemplates(0)
    End Sub
    ''' <summary>
    ''' Does nothing when no nested view model exists.
    ''' </summary>
    Friend Sub ClosePage() Implements ISubPage.ClosePage
        If Me.DivePlanningVM IsNot Nothing Then
            Me.DivePlanningVM.ClosePage()
            Me.mDivePlanningVM = Nothing
        End If
    End Sub
    ''' <summary>
    ''' keepalive is ignored; closing the sub page does the same as closing the page.
    ''' </summary>
    Friend Sub CloseSubPage(Optional keepalive As Boolean = False) Implements ISubPage.CloseSubPage
        ClosePage()
    End Sub

#End Region

End Class
