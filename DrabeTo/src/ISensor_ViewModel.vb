Imports System.Windows.Input

''' <summary>
''' Readings and units are exposed as display strings; only DeviceName and DeviceAddress can be set.
''' </summary>
Public Interface ISensor_ViewModel
    Property DeviceName As String
    Property DeviceAddress As String
    ReadOnly Property Reading1 As String
    ReadOnly Property Unit1 As String
    ReadOnly Property Reading2 As String
    ReadOnly Property Unit2 As String
    ReadOnly Property Status As String

    ''' <summary>
    ''' Reference and differential members only apply when Differential is True.
    ''' </summary>
    ReadOnly Property Differential As Boolean
    ReadOnly Property ReferenceReading As String
    ''' <summary>
    ''' Time stamp at which the differential reference reading was set with format mm/dd HH:mm:ss
    ''' </summary>
    ReadOnly Property ReferenceReadingTimeStamp As String
    ReadOnly Property DifferentialReading As String
    ReadOnly Property ResultingData As String
    ReadOnly Property ResultingDataUnit As String
    ''' <summary>
    ''' An ICommand from System.Windows.Input so a WPF control can bind to it.
    ''' </summary>
    ReadOnly Property SetReferenceCommand As ICommand
End Interface
