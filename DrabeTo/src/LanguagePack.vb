''' <summary>
''' Default names and the unit texts the live data charts compare with the units a gas analyser
''' reports (SensorsLibrary writes them the same way, e.g. "mbar").
''' </summary>
Public NotInheritable Class LanguagePack

    Public Shared Function NewItem() As String
        Return "New chart"
    End Function

    Public Shared Function NewValue() As String
        Return "Value"
    End Function

    Public Shared ReadOnly Property TemperatureUnitDegreeCelsius As String = "°C"
    Public Shared ReadOnly Property PressureUnitBar As String = "bar"
    Public Shared ReadOnly Property PressureUnitKiloPascal As String = "kPa"
    Public Shared ReadOnly Property PressureUnitMilliBar As String = "mbar"

End Class
