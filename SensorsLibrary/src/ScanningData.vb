Imports System.ComponentModel

''' <summary>
''' Progress of SM_ScanForSensors_Async, for the pages to bind to. Scanning and ScanProgress are
''' the bindable faces of the _Local values the scan sets.
''' </summary>
Public Class ScanningData
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _scanning_local As Boolean
    Private _scanprogress_local As Double

    Public ReadOnly Property Scanning As Boolean
        Get
            Return _scanning_local
        End Get
    End Property

    Public Property Scanning_Local As Boolean
        Get
            Return _scanning_local
        End Get
        Set(value As Boolean)
            _scanning_local = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Scanning)))
        End Set
    End Property

    ''' <summary>
    ''' 0 to 100.
    ''' </summary>
    Public ReadOnly Property ScanProgress As Double
        Get
            Return Math.Min(100, _scanprogress_local)
        End Get
    End Property

    Public Property ScanProgress_Local As Double
        Get
            Return _scanprogress_local
        End Get
        Set(value As Double)
            _scanprogress_local = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ScanProgress)))
        End Set
    End Property

    ''' <summary>
    ''' Progress added by each probed address.
    ''' </summary>
    Public Property StepSize As Double
End Class
