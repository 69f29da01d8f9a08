Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports DecoLibrary
Imports VideoLibrary
Imports SensorsLibrary
Imports PlotLibrary
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Windows.Media
Imports LicenseLibrary

Public Class License_ViewModel
    Inherits SelectableObject_ViewModel


#Region "Properties"

    Private _license As LicenseLibrary.License
    Public ReadOnly Property License As LicenseLibrary.License
        Get
            Return _license
        End Get
    End Property


    Public ReadOnly Property Expiration As String
        Get
            Return StringUtilities.DateTS(License.ExpirationDate, LocalStrings.DateFormat)
        End Get
    End Property

    Public ReadOnly Property DaysLeft As String
        Get
            Return License.DaysLeft.ToString
        End Get
    End Property

    Public ReadOnly Property ActiveOptions As ObservableCollection(Of String)
        Get
            ' A new collection is built on every get. Edits to it are not kept, and bindings
            ' refresh only when ActiveOptions is notified.
            Dim OptionsList As ObservableCollection(Of String) = New ObservableCollection(Of String)
            For Each Opt As LicenseLibrary.LicenseOption In License.Options
                If Opt.OptionActive Then OptionsList.Add(Opt.Name)
            Next
            Return OptionsList
        End Get
    End Property

#End Region



    ''' <summary>
    ''' The license is not checked for Nothing. Expiration, DaysLeft and ActiveOptions all
    ''' dereference it.
    ''' </summary>
    Public Sub New(ByRef license As LicenseLibrary.License)

        _license = license

    End Sub

End Class


Public Class Depthmeter_ViewModel

    Inherits SelectableObject_ViewModel
    Implements ISensor_ViewModel

#Region "Fields"

    ''' <summary>
    ''' True while a duplicate, saturation or no-bell-out warning is latched by
    ''' ResetMessageAndWarning.
    ''' </summary>
    Dim _checkfinalblock As Boolean = False

#End Region


#Region "Properties"


    Private _depthmeter As SensorsLibrary.IDepthmeter
    Public ReadOnly Property DepthMeter As SensorsLibrary.IDepthmeter
        Get
            Return _depthmeter
        End Get
    End Property


    ''' <summary>
    ''' True only when a non-NaN surface reference exists.
    ''' </summary>
    Public ReadOnly Property ReferenceSet As Boolean
        Get
            If Not String.IsNullOrWhiteSpace(ReferenceReading) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsActive As Boolean
        Get
            If DepthMeter IsNot Nothing AndAlso DepthMeter.Status = DeviceStatus.Active Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property DeviceAddress As String Implements ISensor_ViewModel.DeviceAddress
        Get
            Return _deviceAddress
        End Get
        Set(value As String)
            'Function has to exist to implement from ISensor_ViewModel
        End Set
    End Property
    Private _deviceAddress As String

    Public Property DeviceName As String Implements ISensor_ViewModel.DeviceName
        Get
            If DepthMeter IsNot Nothing Then Return DepthMeter.DeviceName Else Return Nothing
        End Get
        Set(value As String)
            If DepthMeter IsNot Nothing Then
                DepthMeter.DeviceName = value
                NotifyPropertyChanged(NameOf(ISensor_ViewModel.DeviceName))
            End If
        End Set
    End Property

    Public ReadOnly Property Status As String Implements ISensor_ViewModel.Status
        Get
            If DepthMeter IsNot Nothing Then Return DepthMeter.Status.ToString Else Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Inactive or missing meters show the placeholder. An active meter with a NaN pressure
    ''' shows nothing.
    ''' </summary>
    Public ReadOnly Property Reading1 As String Implements ISensor_ViewModel.Reading1
        Get
            If DepthMeter IsNot Nothing AndAlso IsActive Then
                If Not Double.IsNaN(DepthMeter.Pressure) Then
                    Return StringUtilities.DoubleTS(DepthMeter.Pressure, 4)
                Else
                    Return Nothing
                End If
            Else
                Return LocalStrings.PlaceholderString
            End If
        End Get
    End Property
    Public ReadOnly Property Unit1 As String Implements ISensor_ViewModel.Unit1
        Get
            Return LocalStrings.UM_Pressure_Bar
        End Get
    End Property

    Public ReadOnly Property Reading2 As String Implements ISensor_ViewModel.Reading2
        Get
            If DepthMeter IsNot Nothing AndAlso IsActive Then
                If Not Double.IsNaN(DepthMeter.Temperature) Then
                    Return StringUtilities.DoubleTS(DepthMeter.Temperature, 4)
                Else
                    Return Nothing
                End If
            Else
                Return LocalStrings.PlaceholderString
            End If
        End Get
    End Property
    Public ReadOnly Property Unit2 As String Implements ISensor_ViewModel.Unit2
        Get
            Return LocalStrings.UM_Degrees_Celsius
        End Get
    End Property

    Public ReadOnly Property Differential As Boolean Implements ISensor_ViewModel.Differential
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Not gated on IsActive, so a stored reference is still shown while the meter is inactive.
    ''' </summary>
    Public ReadOnly Property ReferenceReading As String Implements ISensor_ViewModel.ReferenceReading
        Get
            If DepthMeter IsNot Nothing AndAlso Not Double.IsNaN(DepthMeter.SurfaceReference) Then
                Return StringUtilities.DoubleTS(DepthMeter.SurfaceReference, 4)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ReferenceReadingTimeStamp As String Implements ISensor_ViewModel.ReferenceReadingTimeStamp
        Get
            If DepthMeter IsNot Nothing Then
                Return StringUtilities.DateTimeTS(DepthMeter.SurfaceReferenceTimeStamp, True, LocalStrings.DateFormat, LocalStrings.TimeFormat, False)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Example: 3.5 - 1.0 = 2.5 bar. Nothing is shown if either value is NaN.
    ''' </summary>
    Public ReadOnly Property DifferentialReading As String Implements ISensor_ViewModel.DifferentialReading
        Get
            If DepthMeter IsNot Nothing AndAlso IsActive Then
                If Not Double.IsNaN(DepthMeter.SurfaceReference) AndAlso Not Double.IsNaN(DepthMeter.Pressure) Then
                    Return StringUtilities.DoubleTS(DepthMeter.Pressure - DepthMeter.SurfaceReference, 4)
                Else
                    Return Nothing
                End If
            Else
                Return LocalStrings.PlaceholderString
            End If
        End Get
    End Property

    Public ReadOnly Property ResultingData As String Implements ISensor_ViewModel.ResultingData
        Get
            If DepthMeter IsNot Nothing AndAlso IsActive Then
                If Not Double.IsNaN(DepthMeter.SurfaceReference) AndAlso Not Double.IsNaN(DepthMeter.Pressure) Then

                    ' Example: Pressure 3.5 bar and SurfaceReference 1.0 bar give 2.5 bar,
                    ' which is then scaled by the converter for the selected DepthUnit.
                    Dim ReadingInBar As Double = DepthMeter.Pressure - DepthMeter.SurfaceReference

                    Return StringUtilities.DoubleTS(ReadingInBar * DecoConversionUtilities.BarToDepthConverter(_depthUnit), 4)
                Else
                    Return Nothing
                End If
            Else
                Return LocalStrings.PlaceholderString
            End If
        End Get
    End Property


    Public ReadOnly Property ResultingDataUnit As String Implements ISensor_ViewModel.ResultingDataUnit
        Get
            Return LocalStrings.BeforeDepthUm + System.Enum.GetName(GetType(DepthUnit), _depthUnit) + LocalStrings.AfterDepthUm
        End Get
    End Property


    ''' <summary>
    ''' Forced False while inactive. ReferenceWarningMsg is not gated, so it may still hold
    ''' text.
    ''' </summary>
    Public ReadOnly Property ReferenceWarning As Boolean
        Get
            If DepthMeter IsNot Nothing AndAlso IsActive Then
                Return _referenceWarning
            Else
                Return False
            End If
        End Get
    End Property

    ''Keeps track of whether we should display a surface reference warning or not. Here, a new possible reference warning is determined only if the user modifies its reference in some way. If the value is only updated automatically, the app considers that the last value set by the user should remain
    'valid (provided that it is still possible - it cannot be set to TRUE just because the timestamp has gone over a day, a field variable is needed to hold the last user-provided timestamp value)
    Private _referenceWarning As Boolean

    Public ReadOnly Property ReferenceWarningMsg As String
        Get
            Return _refWarningMsg
        End Get
    End Property
    ''Reference warning message, determined only if the user updates the reference value
    Private _refWarningMsg As String


    ''' <summary>
    ''' ResultingData and its unit both depend on the unit, so they are re-raised with it.
    ''' </summary>
    Public Property DepthUnit As DepthUnit
        Get
            Return _depthUnit
        End Get
        Set(value As DepthUnit)
            _depthUnit = value
            NotifyPropertyChanged(NameOf(DepthUnit))
            NotifyPropertyChanged(NameOf(ResultingData))
            NotifyPropertyChanged(NameOf(ResultingDataUnit))
        End Set
    End Property
    Private _depthUnit As DepthUnit


#End Region


#Region "Commands"

    Public ReadOnly Property SetReferenceCommand() As ICommand Implements ISensor_ViewModel.SetReferenceCommand
        Get
            Return _setReferenceCommand
        End Get
    End Property
    ''' <summary>
    ''' The predicate allows SetReference only while the meter is active.
    ''' </summary>
    Private ReadOnly _setReferenceCommand As ConditionalCommand = New ConditionalCommand(AddressOf SetReference,
                                                      Function(b As Object) Me.IsActive = True,
                                                      Me,
                                                      NameOf(IsActive)
    )

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Nothing is rejected here. Use the blank-name constructor for an entry with no device.
    ''' </summary>
    Public Sub New(ByRef depthmeter As SensorsLibrary.IDepthmeter)
        If depthmeter Is Nothing Then Throw New Exception()
        _depthmeter = depthmeter
        ' The address is captured once. The DeviceAddress setter discards its value.
        _deviceAddress = depthmeter.Address.ToString()

        ' The initial warning is computed from the meter's current reference before any event
        ' can arrive.
        ResetMessageAndWarning(False)
        _depthUnit = LocalStrings.DefaultDepthUnit

        ' The meter holds delegates to this instance until ClearEvents removes them with the
        ' same method addresses.
        AddHandler depthmeter.NewReading, AddressOf NewReading_EventHandler
        AddHandler depthmeter.NewReference, AddressOf NewReference_EventHandler
        AddHandler depthmeter.NewStatus, AddressOf NewStatus_EventHandler

    End Sub

    'Blank entry for new devices
    Public Sub New(blankname As String)
        ' DepthMeter stays Nothing and no handlers are attached, so readings show placeholders
        ' and the warning is False.
        _deviceAddress = blankname
        _depthUnit = LocalStrings.DefaultDepthUnit
    End Sub

#End Region


#Region "Methods"

    Friend Function SetReference(Optional b As String = "") As Boolean
        If DepthMeter Is Nothing Then
            Return False
        Else
            Dim vm As New WndSetDmReference_ViewModel(DepthMeter)
            Call New WndSetDmReference_View(vm).ShowDialog()
            ' The handler ignores its arguments, so Nothing is accepted. It re-notifies the
            ' reference fields and recomputes the warning as a non-assign-all call, so a
            ' latched warning is left unchanged.
            NewReference_EventHandler(Nothing, Nothing)
            Return True
        End If
    End Function


    Private Sub NewReading_EventHandler(sender As Object, e As EventArgs)

        NotifyPropertyChanged(NameOf(Reading1))
        NotifyPropertyChanged(NameOf(Reading2))

        NotifyPropertyChanged(NameOf(DifferentialReading))
        NotifyPropertyChanged(NameOf(ResultingData))
        NotifyPropertyChanged(NameOf(ResultingDataUnit))

    End Sub

    Private Sub NewReference_EventHandler(sender As Object, e As EventArgs)

        ' Saved with the sensor list whether typed in or taken from a reading.
        SensorModule.SM_UpdateDepthmeter(DepthMeter)
        NotifyPropertyChanged(NameOf(ReferenceReading))
        NotifyPropertyChanged(NameOf(ReferenceReadingTimeStamp))
        NotifyPropertyChanged(NameOf(ReferenceSet))

        ' This runs after the reference fields are notified, so the recomputed warning sees
        ' the new SurfaceReference and timestamp.
        ResetMessageAndWarning()
    End Sub

    Private Sub NewStatus_EventHandler(sender As Object, e As EventArgs)

        NotifyPropertyChanged(NameOf(IsActive))
        NotifyPropertyChanged(NameOf(Status))
        ' ReferenceWarning depends on IsActive, so a status change must re-raise it.
        NotifyPropertyChanged(NameOf(ReferenceWarning))
        ' The readings show the placeholder while inactive.
        NewReading_EventHandler(sender, e)
    End Sub


    Friend Sub ClearEvents()
        If DepthMeter IsNot Nothing Then
            RemoveHandler DepthMeter.NewReading, AddressOf NewReading_EventHandler
            RemoveHandler DepthMeter.NewReference, AddressOf NewReference_EventHandler
            RemoveHandler DepthMeter.NewStatus, AddressOf NewStatus_EventHandler
        End If
    End Sub

    Friend Sub ResetMessageAndWarning(Optional isAssignAllSection As Boolean = False,
                                      Optional saturates As Boolean = False,
                                      Optional noBellout As Boolean = False,
                                      Optional duplicateAssignation As Boolean = False)

        ' A blank entry has no meter. The warning is cleared and notified, and nothing else is
        ' read.
        If DepthMeter Is Nothing Then
            _referenceWarning = False
            _refWarningMsg = String.Empty
            NotifyPropertyChanged(NameOf(ReferenceWarning))
            NotifyPropertyChanged(NameOf(ReferenceWarningMsg))
            Exit Sub
        End If

        'Enters the first time always, then only enters if duplicate was found the first time
        If _checkfinalblock = True And isAssignAllSection = False Then Exit Sub

        'Make sure all cases are covered (condition in final else statement throws warning for unreachable code if all conditions are covered, keep just one false condition variable so it knows possible values are covered)
        'Does not account for situation when checking whether whole section has already been generated (in which case values of the rest in the final case (dt and ts) should not be considered - therefore this should be performed first
        Dim IsFinalTimeStampSet As Boolean
        Dim FinalTimeDifference As TimeSpan

        ' An unset Date compares equal to Nothing, that is Date.MinValue. Subtracting that
        ' from Now would give a span of centuries, so it is treated as "no reference" instead.
        If DepthMeter.SurfaceReferenceTimeStamp = Nothing Then
            IsFinalTimeStampSet = False
            ' This is TimeSpan.Zero, and it is only read in branches reached when
            ' IsFinalTimeStampSet is True.
            FinalTimeDifference = Nothing
        Else
            IsFinalTimeStampSet = True
            FinalTimeDifference = Now.Subtract(DepthMeter.SurfaceReferenceTimeStamp)
        End If

        ' Branch order sets priority. A duplicate assignment beats a missing or stale
        ' reference, while saturation and no-bell-out are reported only when the reference
        ' exists and is fresher than ReferenceWarningValue minutes.
        If isAssignAllSection AndAlso duplicateAssignation Then
            'This is a hack to avoid changing the above condition (which works well) while still providing an appropriate message
            _refWarningMsg = LocalStrings.Strings.Sensors_Label_DuplicateAssignation
            _referenceWarning = True

            ' Set only here and by the saturation and bell-out branches below, this latches
            ' the warning. Later calls that are not whole-section assignments exit early,
            ' before any timestamp check, until a whole-section call reaches the final Else
            ' and clears it.
            _checkfinalblock = True
        ElseIf Not IsFinalTimeStampSet Or Double.IsNaN(DepthMeter.SurfaceReference) Then
            _refWarningMsg = LocalStrings.Strings.Sensors_Label_SurfaceReferenceNull
            _referenceWarning = True
        ElseIf FinalTimeDifference.TotalHours >= 24 Then
            _refWarningMsg = LocalStrings.Strings.Sensors_Label_SurfaceReferenceDays
            _referenceWarning = True
        ElseIf FinalTimeDifference.TotalHours < 24 And FinalTimeDifference.TotalMinutes >= LocalStrings.ReferenceWarningValue Then
            _refWarningMsg = String.Format(LocalStrings.Strings.Sensors_Label_SurfaceReferenceHours, FinalTimeDifference.TotalHours.ToString(LocalStrings.DefaultUIDoublePrecision))
            _referenceWarning = True
        ElseIf isAssignAllSection AndAlso saturates Then
            _refWarningMsg = LocalStrings.Strings.Sensors_Label_SurfaceReferenceSaturationInvalid
            _referenceWarning = True

            _checkfinalblock = True
        ElseIf isAssignAllSection AndAlso noBellout Then
            _refWarningMsg = LocalStrings.Strings.Sensors_Label_SurfaceReferenceNoBellOut
            _referenceWarning = True

            _checkfinalblock = True
        Else
            _refWarningMsg = LocalStrings.None
            _referenceWarning = False

            _checkfinalblock = False
        End If

        NotifyPropertyChanged(NameOf(ReferenceWarning))
        NotifyPropertyChanged(NameOf(ReferenceWarningMsg))

    End Sub


#End Region

End Class


Public Class DiveStep_ViewModel

    Inherits ObservableObject


#Region "Fields"

    'Related backend objects
    Private _mlvl As MultiLevel
    Private _currentdivestep As DecoStep


    'IsReached and customreachedvalue
    Private _usecustomreachedvalue As Boolean = False
    ''' <summary>
    ''' Nothing for a Date is Date.MinValue. MinValue is the "not set" marker for Reached and
    ''' Left throughout this class.
    ''' </summary>
    Private _customreachedvalue As Date = Nothing

    Private _usecustomleftvalue As Boolean = False
    Private _customleftvalue As Date = Nothing


#Region "ColorBrush_Value"

    'DATACONTEXTS use this property to obtain the correct status color, since it cannot use value converters - convenient to do it here to avoid creating that many converters

    Private _colorbrush As SolidColorBrush = New SolidColorBrush(LocalStrings.SecondaryDarkColor)

#End Region

#End Region


#Region "Properties"

    'Corresponds to BOTH multilevel and DecoStep inputs

    'Definition properties
    Public ReadOnly Property StepName As String
    Public ReadOnly Property Gas As String
    Public ReadOnly Property PlannedDepth As Double
    Public ReadOnly Property PlannedTime As Double

    'Note - The time in bank and adjusted time values can only be calculated from within a dive plan or profile environment. THEY CANNOT be obtained from a full divestep object!!!
    Public ReadOnly Property TimeInBank As Double 'This value is updated and it is initiated at 0 when loading a dive step
    Public ReadOnly Property AdjustedTime As Double
        Get
            Return PlannedTime + TimeInBank
        End Get
    End Property

    'Time properties
    Public ReadOnly Property Reached As Date
        Get
            ' Precedence: custom value, then multilevel, then DecoStep. MinValue is returned
            ' when none is available.
            If _usecustomreachedvalue = True Then
                Return _customreachedvalue
            Else
                If IsMultiLevel Then
                    Return _mlvl.Reached
                ElseIf _currentdivestep IsNot Nothing Then
                    Return _currentdivestep.Reached
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property


    Public ReadOnly Property Left As Date
        Get
            If _usecustomleftvalue = True Then
                Return _customleftvalue
            Else
                If IsMultiLevel Then
                    Return _mlvl.Left
                ElseIf _currentdivestep IsNot Nothing Then
                    Return _currentdivestep.Left
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Private ReadOnly Property IsMultiLevel As Boolean
        Get
            If _mlvl Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property ReachedStr As String
        Get
            Return StringUtilities.TimeTS(Reached, True, LocalStrings.TimeFormat)
        End Get
    End Property

    Public ReadOnly Property LeftStr As String
        Get
            Return StringUtilities.TimeTS(Left, True, LocalStrings.TimeFormat)
        End Get
    End Property

    Public ReadOnly Property ShowGas As Boolean
        Get
            ' Only Gas is lower-cased, so the realtime match is case-insensitive only if
            ' Deco_Gas_Realtime is itself lower-case.
            If String.IsNullOrWhiteSpace(Gas) OrElse Gas.ToLower = LocalStrings.Deco_Gas_Realtime Then Return False Else Return True
        End Get
    End Property

    Public ReadOnly Property ElapsedTime As Double

    Public ReadOnly Property RemainingTime As Double

    Public ReadOnly Property RemainingTimeWarning As Boolean

    'Status
    Public ReadOnly Property Status_Upcoming As Boolean
        Get
            ' The three status flags are mutually exclusive. An unset Reached is Upcoming even
            ' if Left is set.
            If Reached = Nothing Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property Status_Active As Boolean
        Get
            If Reached <> Nothing And Left = Nothing Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property Status_Completed As Boolean
        Get
            If Reached <> Nothing And Left <> Nothing Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property ShowTimeInBankAndAdjustedTime As Boolean
        Get
            ' Time in bank applies only to multilevel steps that have been reached.
            If IsMultiLevel And Reached <> Nothing Then Return True Else Return False
        End Get
    End Property


    Public Property ColorBrush As SolidColorBrush
        Get
            Return _colorbrush
        End Get
        'Might not need this but just in case
        Set(value As SolidColorBrush)
            _colorbrush = value
            NotifyPropertyChanged(NameOf(ColorBrush))
        End Set
    End Property


#End Region


#Region "Constructor"

    ''' <summary>
    ''' Both custom flags are on with MinValue values, so the step starts Upcoming until
    ''' SetCustomReachedLeft supplies times.
    ''' </summary>
    Public Sub New(stepname As String, planneddepth As Double, plannedtime As Double)
        _usecustomreachedvalue = True
        _usecustomleftvalue = True
        _StepName = stepname
        _PlannedDepth = planneddepth
        _PlannedTime = plannedtime
        _TimeInBank = 0

        Update()
    End Sub

    ''' <summary>
    ''' Each value is used only if its custom flag is set. The multilevel constructor never sets
    ''' the left flag, so a custom left is ignored there.
    ''' </summary>
    Friend Sub SetCustomReachedLeft(reached As Date, left As Date)
        _customreachedvalue = reached
        _customleftvalue = left

        Update()
    End Sub

    'GUI runs a process continuously of removing routine steps Or multilevel steps that come before a step whose reached val is not equal to Date.MinValue
    'GUI stops running this process If the first step that comes across has a reached value different than Date.MinValue
    Public Sub New(mlvl As MultiLevel, remaining As Double, usecustomreachedvalue As Boolean, Optional customreachedval As Date = Nothing)

        _mlvl = mlvl
        StepName = mlvl.Name
        PlannedDepth = mlvl.Depth
        PlannedTime = mlvl.TargetTime
        ' Example: PlannedTime 10 and remaining 3 give AdjustedTime 13.
        TimeInBank = remaining


        _usecustomreachedvalue = usecustomreachedvalue
        _customreachedvalue = customreachedval

        Update()
    End Sub


    'The arguments could be null and it should still be possible to create this step in order to retain its values when data changes
    Public Sub New(dstep As DecoStep)
        _currentdivestep = dstep
        StepName = dstep.Name
        Gas = dstep.Gas
        PlannedDepth = dstep.Depth
        PlannedTime = dstep.TotalTime
        TimeInBank = 0

        Update()
    End Sub


    ''' <summary>
    ''' Values are computed against Now at the time of the call, so elapsed and remaining time
    ''' advance only when this is called again.
    ''' </summary>
    Friend Sub Update() 'This is exposed because when using the add custom step dialog, this method needs to be called after the custom left value is set

        'If step has not been reached yet
        If Reached = Nothing Then

            ' NaN marks "not applicable" until the step is reached.
            _ElapsedTime = Double.NaN
            _RemainingTime = Double.NaN
            _RemainingTimeWarning = False

            'if Reached Is Not null, but Left Is
        ElseIf Left = Nothing Then

            ' Example: with AdjustedTime 13 and the step reached 14 minutes ago, remaining is
            ' -1. It is clamped to 0 and flagged. A remaining time of 0.5 is flagged but kept.
            _ElapsedTime = Now.Subtract(Reached).TotalMinutes
            _RemainingTime = Me.AdjustedTime - Me.ElapsedTime

            'Add a warning for convenience when generating briefing info
            If Me.RemainingTime < 1 Then
                If Me.RemainingTime < 0 Then _RemainingTime = 0
                _RemainingTimeWarning = True
            Else
                _RemainingTimeWarning = False
            End If

            'if both reached And Left are not null Then
        Else

            ' A Left earlier than Reached gives 0 instead of a negative duration.
            If Me.Left >= Me.Reached Then
                _ElapsedTime = Me.Left.Subtract(Me.Reached).TotalMinutes
            Else
                _ElapsedTime = 0
            End If
            _RemainingTime = Double.NaN
            _RemainingTimeWarning = False
        End If

        NotifyPropertyChanged(NameOf(StepName))
        NotifyPropertyChanged(NameOf(Gas))
        NotifyPropertyChanged(NameOf(PlannedDepth))
        NotifyPropertyChanged(NameOf(PlannedTime))
        NotifyPropertyChanged(NameOf(AdjustedTime))
        NotifyPropertyChanged(NameOf(Reached))
        NotifyPropertyChanged(NameOf(Left))
        NotifyPropertyChanged(NameOf(ReachedStr))
        NotifyPropertyChanged(NameOf(LeftStr))
        NotifyPropertyChanged(NameOf(ElapsedTime))
        NotifyPropertyChanged(NameOf(RemainingTime))
        NotifyPropertyChanged(NameOf(RemainingTimeWarning))
        NotifyPropertyChanged(NameOf(Status_Upcoming))
        NotifyPropertyChanged(NameOf(Status_Active))
        NotifyPropertyChanged(NameOf(Status_Completed))
        NotifyPropertyChanged(NameOf(ShowTimeInBankAndAdjustedTime))
    End Sub


#End Region


End Class
