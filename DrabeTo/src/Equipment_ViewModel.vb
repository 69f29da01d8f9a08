' Wraps sensor hubs and planning templates as selectable view-model items, copying the port name
' or reference name once at construction for display.
Imports SensorsLibrary
Imports DecoLibrary

Public Class SensorHub_ViewModel
    Inherits SelectableObject_ViewModel

    Public ReadOnly Property PortName As String
    Private m_sensorHub As SensorHub
    Public ReadOnly Property SensorHub As SensorHub
        Get
            Return Me.m_sensorHub
        End Get
    End Property

    Public ReadOnly Property IsActive As Boolean
        Get
            ' Evaluates to False when no hub is attached or when the hub's nullable IsActive has
            ' no value.
            Return Me.SensorHub?.IsActive.GetValueOrDefault()
        End Get
    End Property

#Region "Constructors and core"

    Public Sub New(ByRef sensorhub As SensorHub)
        If sensorhub Is Nothing Then Throw New Exception

        Me.m_sensorHub = sensorhub
        Me._PortName = sensorhub.PortName
    End Sub

    ''' <summary>
    ''' Leaves the hub Nothing, so IsActive reports False.
    ''' </summary>
    Public Sub New(ByVal blankname As String)
        Me._PortName = blankname
    End Sub

#End Region


#Region "Public methods"


    Friend Sub Initialize()
    End Sub

#End Region

End Class

Public Class DivePreset_ViewModel
    Inherits SelectableObject_ViewModel

    Public ReadOnly Property Planning As PlanningTemplate
    Public ReadOnly Property RefName As String

#Region "Constructors and core"

    Public Sub New(ByRef template As PlanningTemplate)
        Me._Planning = template
        ' A Nothing template fails here, and later RefName changes on the template are not
        ' reflected.
        Me._RefName = template.RefName
    End Sub

#End Region

End Class
